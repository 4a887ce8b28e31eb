<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Class Form_Disegno
  Inherits System.Windows.Forms.Form

  'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing Then
        If components IsNot Nothing Then components.Dispose()
        ' The selection-type dialog lives as long as the drawing tab, so it goes with it.
        form_SceltaSelezione.Dispose()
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
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.Canvas1 = New Geostru.xDirectCad.Canvas()
    Me.TutorialArea1 = New TutorialArea()
    Me.Canvas1.SuspendLayout()
    Me.SuspendLayout()
    '
    'Canvas1
    '
    Me.Canvas1.AllowMouseFunct = True
    Me.Canvas1.AngleDistance = "5"
    Me.Canvas1.BackColor = System.Drawing.Color.White
    Me.Canvas1.Controls.Add(Me.TutorialArea1)
    Me.Canvas1.Cursor = System.Windows.Forms.Cursors.Cross
    Me.Canvas1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Canvas1.DrawColor = System.Drawing.Color.Black
    Me.Canvas1.DrawSmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed
    Me.Canvas1.DrawStyle = 0
    Me.Canvas1.ForeColor = System.Drawing.Color.Black
    Me.Canvas1.GuideLines = False
    Me.Canvas1.License = "Geostru"
    Me.Canvas1.Location = New System.Drawing.Point(0, 0)
    Me.Canvas1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
    Me.Canvas1.Name = "Canvas1"
    Me.Canvas1.Size = New System.Drawing.Size(1096, 593)
    Me.Canvas1.TabIndex = 0
    Me.Canvas1.Trial = False
    Me.Canvas1.ZoomRWindow = False
    '
    'TutorialArea1
    '
    Me.TutorialArea1.Location = New System.Drawing.Point(12, 12)
    Me.TutorialArea1.Name = "TutorialArea1"
    Me.TutorialArea1.Size = New System.Drawing.Size(320, 28)
    Me.TutorialArea1.Stato = TutorialArea.Stati.INATTIVO
    Me.TutorialArea1.TabIndex = 1
    '
    'Form_Disegno
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1096, 593)
    Me.Controls.Add(Me.Canvas1)
    Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
    Me.Name = "Form_Disegno"
    Me.Tag = "Disegno"
    Me.Text = "Disegno"
    Me.Canvas1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Canvas1 As Geostru.xDirectCad.Canvas
  Friend WithEvents TutorialArea1 As TutorialArea

End Class
