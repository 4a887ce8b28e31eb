<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form_ControlliAnalisiRSL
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_ControlliAnalisiRSL))
        Me.fg = New C1.Win.FlexGrid.C1FlexGrid()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.B_CorreggiErrori = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.B_Cancel = New System.Windows.Forms.Button()
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.L_NonRisolvibili = New System.Windows.Forms.Label()
        Me.L_Suggerimenti = New System.Windows.Forms.Label()
        Me.L_Risolvibili = New System.Windows.Forms.Label()
        Me.ImageInfo = New System.Windows.Forms.PictureBox()
        Me.CB_Suggerimenti = New System.Windows.Forms.CheckBox()
        Me.ImageError = New System.Windows.Forms.PictureBox()
        Me.CB_ErroriNonRisolvibili = New System.Windows.Forms.CheckBox()
        Me.ImageWarning = New System.Windows.Forms.PictureBox()
        Me.CB_ErroriRisolvibili = New System.Windows.Forms.CheckBox()
        Me.Label500 = New System.Windows.Forms.Label()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.ImageInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageError, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fg
        '
        Me.fg.BackColor = System.Drawing.Color.White
        Me.fg.ColumnInfo = resources.GetString("fg.ColumnInfo")
        Me.fg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.fg.Location = New System.Drawing.Point(3, 130)
        Me.fg.Name = "fg"
        Me.fg.Size = New System.Drawing.Size(440, 153)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 0
        Me.C1ThemeController1.SetTheme(Me.fg, "(default)")
        Me.fg.Tree.LineColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        '
        'B_CorreggiErrori
        '
        Me.B_CorreggiErrori.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.B_CorreggiErrori.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_CorreggiErrori.Location = New System.Drawing.Point(97, 319)
        Me.B_CorreggiErrori.Name = "B_CorreggiErrori"
        Me.B_CorreggiErrori.Size = New System.Drawing.Size(252, 23)
        Me.B_CorreggiErrori.TabIndex = 50
        Me.B_CorreggiErrori.Tag = "1652"
        Me.B_CorreggiErrori.Text = "Correggi 0 Errori"
        Me.C1ThemeController1.SetTheme(Me.B_CorreggiErrori, "(default)")
        Me.B_CorreggiErrori.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.fg, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label500, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.B_CorreggiErrori, 0, 4)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 12)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 7
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(446, 425)
        Me.TableLayoutPanel1.TabIndex = 51
        Me.C1ThemeController1.SetTheme(Me.TableLayoutPanel1, "(default)")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(439, 45)
        Me.Label1.TabIndex = 53
        Me.Label1.Tag = "1840"
        Me.Label1.Text = resources.GetString("Label1.Text")
        Me.C1ThemeController1.SetTheme(Me.Label1, "(default)")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 286)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(439, 30)
        Me.Label2.TabIndex = 51
        Me.Label2.Tag = "1653"
        Me.Label2.Text = "Alcuni errori non sono risolvibili automaticamente e richiedono che il problema s" &
    "ia risolto manualmente."
        Me.C1ThemeController1.SetTheme(Me.Label2, "(default)")
        '
        'FlowLayoutPanel1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.FlowLayoutPanel1, 2)
        Me.FlowLayoutPanel1.Controls.Add(Me.B_Cancel)
        Me.FlowLayoutPanel1.Controls.Add(Me.B_Ok)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 393)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(440, 29)
        Me.FlowLayoutPanel1.TabIndex = 52
        Me.C1ThemeController1.SetTheme(Me.FlowLayoutPanel1, "(default)")
        '
        'B_Cancel
        '
        Me.B_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Cancel.Location = New System.Drawing.Point(337, 3)
        Me.B_Cancel.Name = "B_Cancel"
        Me.B_Cancel.Size = New System.Drawing.Size(100, 23)
        Me.B_Cancel.TabIndex = 47
        Me.B_Cancel.Tag = "1672"
        Me.B_Cancel.Text = "Annulla"
        Me.C1ThemeController1.SetTheme(Me.B_Cancel, "(default)")
        Me.B_Cancel.UseVisualStyleBackColor = True
        '
        'B_Ok
        '
        Me.B_Ok.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Ok.Location = New System.Drawing.Point(231, 3)
        Me.B_Ok.Name = "B_Ok"
        Me.B_Ok.Size = New System.Drawing.Size(100, 23)
        Me.B_Ok.TabIndex = 46
        Me.B_Ok.Tag = "1673"
        Me.B_Ok.Text = "Fine"
        Me.B_Ok.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.L_NonRisolvibili)
        Me.Panel1.Controls.Add(Me.L_Suggerimenti)
        Me.Panel1.Controls.Add(Me.L_Risolvibili)
        Me.Panel1.Controls.Add(Me.ImageInfo)
        Me.Panel1.Controls.Add(Me.CB_Suggerimenti)
        Me.Panel1.Controls.Add(Me.ImageError)
        Me.Panel1.Controls.Add(Me.CB_ErroriNonRisolvibili)
        Me.Panel1.Controls.Add(Me.ImageWarning)
        Me.Panel1.Controls.Add(Me.CB_ErroriRisolvibili)
        Me.Panel1.Location = New System.Drawing.Point(3, 48)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(440, 76)
        Me.Panel1.TabIndex = 54
        Me.C1ThemeController1.SetTheme(Me.Panel1, "(default)")
        '
        'L_NonRisolvibili
        '
        Me.L_NonRisolvibili.AutoSize = True
        Me.L_NonRisolvibili.Location = New System.Drawing.Point(410, 31)
        Me.L_NonRisolvibili.Name = "L_NonRisolvibili"
        Me.L_NonRisolvibili.Size = New System.Drawing.Size(21, 15)
        Me.L_NonRisolvibili.TabIndex = 57
        Me.L_NonRisolvibili.Text = "n/a"
        Me.C1ThemeController1.SetTheme(Me.L_NonRisolvibili, "(default)")
        '
        'L_Suggerimenti
        '
        Me.L_Suggerimenti.AutoSize = True
        Me.L_Suggerimenti.Location = New System.Drawing.Point(410, 55)
        Me.L_Suggerimenti.Name = "L_Suggerimenti"
        Me.L_Suggerimenti.Size = New System.Drawing.Size(21, 15)
        Me.L_Suggerimenti.TabIndex = 56
        Me.L_Suggerimenti.Text = "n/a"
        Me.C1ThemeController1.SetTheme(Me.L_Suggerimenti, "(default)")
        '
        'L_Risolvibili
        '
        Me.L_Risolvibili.AutoSize = True
        Me.L_Risolvibili.Location = New System.Drawing.Point(410, 6)
        Me.L_Risolvibili.Name = "L_Risolvibili"
        Me.L_Risolvibili.Size = New System.Drawing.Size(21, 15)
        Me.L_Risolvibili.TabIndex = 55
        Me.L_Risolvibili.Text = "n/a"
        Me.C1ThemeController1.SetTheme(Me.L_Risolvibili, "(default)")
        '
        'ImageInfo
        '
        Me.ImageInfo.Image = CType(resources.GetObject("ImageInfo.Image"), System.Drawing.Image)
        Me.ImageInfo.Location = New System.Drawing.Point(387, 55)
        Me.ImageInfo.Name = "ImageInfo"
        Me.ImageInfo.Size = New System.Drawing.Size(17, 17)
        Me.ImageInfo.TabIndex = 54
        Me.ImageInfo.TabStop = False
        '
        'CB_Suggerimenti
        '
        Me.CB_Suggerimenti.AutoSize = True
        Me.CB_Suggerimenti.Checked = True
        Me.CB_Suggerimenti.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CB_Suggerimenti.Location = New System.Drawing.Point(3, 53)
        Me.CB_Suggerimenti.Name = "CB_Suggerimenti"
        Me.CB_Suggerimenti.Size = New System.Drawing.Size(136, 19)
        Me.CB_Suggerimenti.TabIndex = 2
        Me.CB_Suggerimenti.Tag = "1780"
        Me.CB_Suggerimenti.Text = "Mostra Suggerimenti"
        Me.C1ThemeController1.SetTheme(Me.CB_Suggerimenti, "(default)")
        Me.CB_Suggerimenti.UseVisualStyleBackColor = True
        '
        'ImageError
        '
        Me.ImageError.Image = CType(resources.GetObject("ImageError.Image"), System.Drawing.Image)
        Me.ImageError.Location = New System.Drawing.Point(387, 30)
        Me.ImageError.Name = "ImageError"
        Me.ImageError.Size = New System.Drawing.Size(17, 17)
        Me.ImageError.TabIndex = 53
        Me.ImageError.TabStop = False
        '
        'CB_ErroriNonRisolvibili
        '
        Me.CB_ErroriNonRisolvibili.AutoSize = True
        Me.CB_ErroriNonRisolvibili.Checked = True
        Me.CB_ErroriNonRisolvibili.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CB_ErroriNonRisolvibili.Location = New System.Drawing.Point(3, 28)
        Me.CB_ErroriNonRisolvibili.Name = "CB_ErroriNonRisolvibili"
        Me.CB_ErroriNonRisolvibili.Size = New System.Drawing.Size(300, 19)
        Me.CB_ErroriNonRisolvibili.TabIndex = 1
        Me.CB_ErroriNonRisolvibili.Tag = "1721"
        Me.CB_ErroriNonRisolvibili.Text = "Non è possibile correggere automaticamente gli errori"
        Me.C1ThemeController1.SetTheme(Me.CB_ErroriNonRisolvibili, "(default)")
        Me.CB_ErroriNonRisolvibili.UseVisualStyleBackColor = True
        '
        'ImageWarning
        '
        Me.ImageWarning.Image = CType(resources.GetObject("ImageWarning.Image"), System.Drawing.Image)
        Me.ImageWarning.Location = New System.Drawing.Point(387, 5)
        Me.ImageWarning.Name = "ImageWarning"
        Me.ImageWarning.Size = New System.Drawing.Size(17, 17)
        Me.ImageWarning.TabIndex = 52
        Me.ImageWarning.TabStop = False
        '
        'CB_ErroriRisolvibili
        '
        Me.CB_ErroriRisolvibili.AutoSize = True
        Me.CB_ErroriRisolvibili.Checked = True
        Me.CB_ErroriRisolvibili.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CB_ErroriRisolvibili.Location = New System.Drawing.Point(3, 3)
        Me.CB_ErroriRisolvibili.Name = "CB_ErroriRisolvibili"
        Me.CB_ErroriRisolvibili.Size = New System.Drawing.Size(328, 19)
        Me.CB_ErroriRisolvibili.TabIndex = 0
        Me.CB_ErroriRisolvibili.Tag = "1780"
        Me.CB_ErroriRisolvibili.Text = "Possibile correggere automaticamente i seguenti problemi:"
        Me.C1ThemeController1.SetTheme(Me.CB_ErroriRisolvibili, "(default)")
        Me.CB_ErroriRisolvibili.UseVisualStyleBackColor = True
        '
        'Label500
        '
        Me.Label500.AutoSize = True
        Me.Label500.Location = New System.Drawing.Point(3, 345)
        Me.Label500.Name = "Label500"
        Me.Label500.Size = New System.Drawing.Size(436, 45)
        Me.Label500.TabIndex = 55
        Me.Label500.Tag = "1021"
        Me.Label500.Text = "Attenzione: questa funzione è ancora in testing, pertanto questi automatismi vann" &
    "o considerati euristici."
        Me.C1ThemeController1.SetTheme(Me.Label500, "(default)")
        '
        'Form_ControlliAnalisiRSL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(467, 447)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_ControlliAnalisiRSL"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "1816"
        Me.Text = "Controlli Analisi Sismica RSL"
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.ImageInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageError, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents fg As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents B_CorreggiErrori As Button
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents B_Cancel As Button
    Friend WithEvents B_Ok As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents ImageWarning As PictureBox
    Friend WithEvents ImageError As PictureBox
    Friend WithEvents ImageInfo As PictureBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents CB_Suggerimenti As CheckBox
    Friend WithEvents CB_ErroriNonRisolvibili As CheckBox
    Friend WithEvents CB_ErroriRisolvibili As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label500 As Label
    Friend WithEvents L_NonRisolvibili As Label
    Friend WithEvents L_Suggerimenti As Label
    Friend WithEvents L_Risolvibili As Label
End Class
