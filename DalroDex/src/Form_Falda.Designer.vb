<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Class Form_Falda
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
        Me.B_Cancel = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.CB_FaseB = New System.Windows.Forms.ComboBox()
        Me.CB_FaseA = New System.Windows.Forms.ComboBox()
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'B_Cancel
        '
        Me.B_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Cancel.Location = New System.Drawing.Point(146, 70)
        Me.B_Cancel.Name = "B_Cancel"
        Me.B_Cancel.Size = New System.Drawing.Size(100, 23)
        Me.B_Cancel.TabIndex = 28
        Me.B_Cancel.Tag = "26"
        Me.B_Cancel.Text = "Annulla"
        Me.B_Cancel.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(12, 15)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(69, 13)
        Me.Label16.TabIndex = 26
        Me.Label16.Tag = "453"
        Me.Label16.Text = "Fase iniziale:"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(12, 42)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(62, 13)
        Me.Label17.TabIndex = 27
        Me.Label17.Tag = "476"
        Me.Label17.Text = "Fase finale:"
        '
        'CB_FaseB
        '
        Me.CB_FaseB.FormattingEnabled = True
        Me.CB_FaseB.Location = New System.Drawing.Point(96, 39)
        Me.CB_FaseB.Name = "CB_FaseB"
        Me.CB_FaseB.Size = New System.Drawing.Size(150, 21)
        Me.CB_FaseB.TabIndex = 25
        '
        'CB_FaseA
        '
        Me.CB_FaseA.FormattingEnabled = True
        Me.CB_FaseA.Location = New System.Drawing.Point(96, 12)
        Me.CB_FaseA.Name = "CB_FaseA"
        Me.CB_FaseA.Size = New System.Drawing.Size(150, 21)
        Me.CB_FaseA.TabIndex = 24
        '
        'B_Ok
        '
        Me.B_Ok.Location = New System.Drawing.Point(40, 70)
        Me.B_Ok.Name = "B_Ok"
        Me.B_Ok.Size = New System.Drawing.Size(100, 23)
        Me.B_Ok.TabIndex = 23
        Me.B_Ok.Tag = "995"
        Me.B_Ok.Text = "OK"
        Me.B_Ok.UseVisualStyleBackColor = True
        '
        'Form_Falda
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(259, 104)
        Me.Controls.Add(Me.B_Cancel)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.CB_FaseB)
        Me.Controls.Add(Me.CB_FaseA)
        Me.Controls.Add(Me.B_Ok)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Falda"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "628"
        Me.Text = "Dati Falda"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents B_Cancel As Button
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents CB_FaseB As ComboBox
    Friend WithEvents CB_FaseA As ComboBox
    Friend WithEvents B_Ok As Button
End Class
