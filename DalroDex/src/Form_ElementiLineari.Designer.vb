<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Class Form_ElementiLineari
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CB_Materiali = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.CB_FaseA = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CB_Tipologia = New System.Windows.Forms.ComboBox()
        Me.B_Cancel = New System.Windows.Forms.Button()
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Tag = "1992"
        Me.Label1.Text = "Materiale:"
        '
        'CB_Materiali
        '
        Me.CB_Materiali.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Materiali.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_Materiali.FormattingEnabled = True
        Me.CB_Materiali.Location = New System.Drawing.Point(124, 12)
        Me.CB_Materiali.Name = "CB_Materiali"
        Me.CB_Materiali.Size = New System.Drawing.Size(150, 21)
        Me.CB_Materiali.TabIndex = 22
        Me.CB_Materiali.Tag = "1992"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(14, 42)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(69, 13)
        Me.Label16.TabIndex = 25
        Me.Label16.Tag = "1685"
        Me.Label16.Text = "Fase iniziale:"
        '
        'CB_FaseA
        '
        Me.CB_FaseA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_FaseA.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_FaseA.FormattingEnabled = True
        Me.CB_FaseA.Location = New System.Drawing.Point(124, 39)
        Me.CB_FaseA.Name = "CB_FaseA"
        Me.CB_FaseA.Size = New System.Drawing.Size(150, 21)
        Me.CB_FaseA.TabIndex = 24
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 13)
        Me.Label2.TabIndex = 27
        Me.Label2.Tag = "1458"
        Me.Label2.Text = "Tipologia:"
        '
        'CB_Tipologia
        '
        Me.CB_Tipologia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Tipologia.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_Tipologia.FormattingEnabled = True
        Me.CB_Tipologia.Location = New System.Drawing.Point(124, 66)
        Me.CB_Tipologia.Name = "CB_Tipologia"
        Me.CB_Tipologia.Size = New System.Drawing.Size(150, 21)
        Me.CB_Tipologia.TabIndex = 26
        '
        'B_Cancel
        '
        Me.B_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Cancel.Location = New System.Drawing.Point(174, 93)
        Me.B_Cancel.Name = "B_Cancel"
        Me.B_Cancel.Size = New System.Drawing.Size(100, 23)
        Me.B_Cancel.TabIndex = 29
        Me.B_Cancel.Tag = "26"
        Me.B_Cancel.Text = "Annulla"
        Me.B_Cancel.UseVisualStyleBackColor = True
        '
        'B_Ok
        '
        Me.B_Ok.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Ok.Location = New System.Drawing.Point(68, 93)
        Me.B_Ok.Name = "B_Ok"
        Me.B_Ok.Size = New System.Drawing.Size(100, 23)
        Me.B_Ok.TabIndex = 28
        Me.B_Ok.Tag = "245"
        Me.B_Ok.Text = "OK"
        Me.B_Ok.UseVisualStyleBackColor = True
        '
        'Form_ElementiLineari
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(288, 130)
        Me.Controls.Add(Me.B_Cancel)
        Me.Controls.Add(Me.B_Ok)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CB_Tipologia)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.CB_FaseA)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CB_Materiali)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_ElementiLineari"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "772"
        Me.Text = "Elementi Trave"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents CB_Materiali As ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents CB_FaseA As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CB_Tipologia As ComboBox
    Friend WithEvents B_Cancel As Button
    Friend WithEvents B_Ok As Button
End Class
