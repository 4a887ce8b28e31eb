<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Class Form_ArchivioMateriali
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        TabControl1 = New TabControl()
        TP_Terreni = New TabPage()
        fgMateriali = New C1.Win.FlexGrid.C1FlexGrid()
        TP_Beam = New TabPage()
        fgBeam = New C1.Win.FlexGrid.C1FlexGrid()
        B_Aggiungi = New Button()
        B_Elimina = New Button()
        B_Curva = New Button()
        B_Ok = New Button()
        B_Annulla = New Button()
        TabControl1.SuspendLayout()
        TP_Terreni.SuspendLayout()
        CType(fgMateriali, System.ComponentModel.ISupportInitialize).BeginInit()
        TP_Beam.SuspendLayout()
        CType(fgBeam, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' TabControl1
        ' 
        TabControl1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        TabControl1.Controls.Add(TP_Terreni)
        TabControl1.Controls.Add(TP_Beam)
        TabControl1.Location = New Point(12, 12)
        TabControl1.Name = "TabControl1"
        TabControl1.SelectedIndex = 0
        TabControl1.Size = New Size(860, 400)
        TabControl1.TabIndex = 0
        ' 
        ' TP_Terreni
        ' 
        TP_Terreni.Controls.Add(fgMateriali)
        TP_Terreni.Location = New Point(4, 22)
        TP_Terreni.Name = "TP_Terreni"
        TP_Terreni.Size = New Size(852, 374)
        TP_Terreni.TabIndex = 0
        TP_Terreni.Tag = "1116"
        TP_Terreni.Text = "Terreni"
        TP_Terreni.UseVisualStyleBackColor = True
        ' 
        ' fgMateriali
        ' 
        fgMateriali.ColumnInfo = "23,1,0,0,0,60,Columns:"
        fgMateriali.Dock = DockStyle.Fill
        fgMateriali.Location = New Point(0, 0)
        fgMateriali.Name = "fgMateriali"
        fgMateriali.Size = New Size(852, 374)
        fgMateriali.TabIndex = 0
        ' 
        ' TP_Beam
        ' 
        TP_Beam.Controls.Add(fgBeam)
        TP_Beam.Location = New Point(4, 22)
        TP_Beam.Name = "TP_Beam"
        TP_Beam.Size = New Size(852, 374)
        TP_Beam.TabIndex = 1
        TP_Beam.Tag = "1117"
        TP_Beam.Text = "Elementi lineari"
        TP_Beam.UseVisualStyleBackColor = True
        ' 
        ' fgBeam
        ' 
        fgBeam.ColumnInfo = "12,1,0,0,0,70,Columns:"
        fgBeam.Dock = DockStyle.Fill
        fgBeam.Location = New Point(0, 0)
        fgBeam.Name = "fgBeam"
        fgBeam.Size = New Size(852, 374)
        fgBeam.TabIndex = 0
        ' 
        ' B_Aggiungi
        ' 
        B_Aggiungi.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        B_Aggiungi.Location = New Point(12, 420)
        B_Aggiungi.Name = "B_Aggiungi"
        B_Aggiungi.Size = New Size(100, 23)
        B_Aggiungi.TabIndex = 1
        B_Aggiungi.Text = "Aggiungi"
        B_Aggiungi.UseVisualStyleBackColor = True
        ' 
        ' B_Elimina
        ' 
        B_Elimina.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        B_Elimina.Location = New Point(118, 420)
        B_Elimina.Name = "B_Elimina"
        B_Elimina.Size = New Size(100, 23)
        B_Elimina.TabIndex = 2
        B_Elimina.Text = "Elimina"
        B_Elimina.UseVisualStyleBackColor = True
        ' 
        ' B_Curva
        ' 
        B_Curva.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        B_Curva.Location = New Point(236, 420)
        B_Curva.Name = "B_Curva"
        B_Curva.Size = New Size(150, 23)
        B_Curva.TabIndex = 3
        B_Curva.Tag = "341"
        B_Curva.Text = "Proprietà dinamiche"
        B_Curva.UseVisualStyleBackColor = True
        ' 
        ' B_Ok
        ' 
        B_Ok.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        B_Ok.Location = New Point(666, 420)
        B_Ok.Name = "B_Ok"
        B_Ok.Size = New Size(100, 23)
        B_Ok.TabIndex = 5
        B_Ok.Tag = "2005"
        B_Ok.Text = "Ok"
        B_Ok.UseVisualStyleBackColor = True
        ' 
        ' B_Annulla
        ' 
        B_Annulla.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        B_Annulla.DialogResult = DialogResult.Cancel
        B_Annulla.Location = New Point(772, 420)
        B_Annulla.Name = "B_Annulla"
        B_Annulla.Size = New Size(100, 23)
        B_Annulla.TabIndex = 6
        B_Annulla.Text = "Annulla"
        B_Annulla.UseVisualStyleBackColor = True
        ' 
        ' Form_ArchivioMateriali
        ' 
        AutoScaleDimensions = New SizeF(6.0F, 13.0F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = B_Annulla
        ClientSize = New Size(884, 455)
        Controls.Add(TabControl1)
        Controls.Add(B_Aggiungi)
        Controls.Add(B_Elimina)
        Controls.Add(B_Curva)
        Controls.Add(B_Ok)
        Controls.Add(B_Annulla)
        MinimizeBox = False
        MinimumSize = New Size(640, 300)
        Name = "Form_ArchivioMateriali"
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Archivio materiali"
        TabControl1.ResumeLayout(False)
        TP_Terreni.ResumeLayout(False)
        CType(fgMateriali, System.ComponentModel.ISupportInitialize).EndInit()
        TP_Beam.ResumeLayout(False)
        CType(fgBeam, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TP_Terreni As TabPage
    Friend WithEvents fgMateriali As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents TP_Beam As TabPage
    Friend WithEvents fgBeam As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents B_Aggiungi As Button
    Friend WithEvents B_Elimina As Button
    Friend WithEvents B_Curva As Button
    Friend WithEvents B_Ok As Button
    Friend WithEvents B_Annulla As Button
End Class
