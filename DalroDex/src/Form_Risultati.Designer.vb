<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Class Form_Risultati
  Inherits System.Windows.Forms.Form

  'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
  <System.Diagnostics.DebuggerNonUserCode()> _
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
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Risultati))
    Me.Canvas1 = New Geostru.xDirectCad.Canvas()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.TreeView1 = New System.Windows.Forms.TreeView()
    Me.Panel2 = New System.Windows.Forms.Panel()
    Me.InfoBox = New System.Windows.Forms.Label()
    Me.PictureBox_Legenda = New System.Windows.Forms.PictureBox()
    Me.TableLayoutPanel1.SuspendLayout()
    Me.Panel2.SuspendLayout()
    CType(Me.PictureBox_Legenda, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Canvas1
    '
    Me.Canvas1.AllowMouseFunct = True
    Me.Canvas1.AngleDistance = CType(resources.GetObject("Canvas1.AngleDistance"), Single)
    Me.Canvas1.BackColor = System.Drawing.Color.White
    Me.Canvas1.Cursor = System.Windows.Forms.Cursors.Cross
    Me.Canvas1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Canvas1.DrawColor = System.Drawing.Color.Black
    Me.Canvas1.DrawSmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None
    Me.Canvas1.DrawStyle = Geostru.xDirectCad.Canvas.StyleDraw.Line
    Me.Canvas1.ForeColor = System.Drawing.Color.Black
    Me.Canvas1.GuideLines = False
    Me.Canvas1.License = resources.GetString("Canvas1.License")
    Me.Canvas1.Location = New System.Drawing.Point(0, 0)
    Me.Canvas1.Margin = New System.Windows.Forms.Padding(5, 3, 5, 3)
    Me.Canvas1.Name = "Canvas1"
    Me.Canvas1.Size = New System.Drawing.Size(857, 587)
    Me.Canvas1.TabIndex = 1
    Me.Canvas1.Trial = False
    Me.Canvas1.ZoomRWindow = False
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.ColumnCount = 3
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 233.0!))
    Me.TableLayoutPanel1.Controls.Add(Me.TreeView1, 2, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 1, 0)
    Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
    Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 1
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(1096, 593)
    Me.TableLayoutPanel1.TabIndex = 3
    '
    'TreeView1
    '
    Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TreeView1.HideSelection = False
    Me.TreeView1.Location = New System.Drawing.Point(867, 3)
    Me.TreeView1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
    Me.TreeView1.Name = "TreeView1"
    Me.TreeView1.Size = New System.Drawing.Size(225, 587)
    Me.TreeView1.TabIndex = 3
    '
    'Panel2
    '
    Me.Panel2.Controls.Add(Me.InfoBox)
    Me.Panel2.Controls.Add(Me.PictureBox_Legenda)
    Me.Panel2.Controls.Add(Me.Canvas1)
    Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel2.Location = New System.Drawing.Point(3, 3)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(857, 587)
    Me.Panel2.TabIndex = 4
    '
    'InfoBox
    '
    Me.InfoBox.AutoSize = True
    Me.InfoBox.BackColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(87, Byte), Integer), CType(CType(154, Byte), Integer))
    Me.InfoBox.ForeColor = System.Drawing.Color.White
    Me.InfoBox.Location = New System.Drawing.Point(10, 6)
    Me.InfoBox.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
    Me.InfoBox.MaximumSize = New System.Drawing.Size(300, 0)
    Me.InfoBox.MinimumSize = New System.Drawing.Size(150, 0)
    Me.InfoBox.Name = "InfoBox"
    Me.InfoBox.Padding = New System.Windows.Forms.Padding(5)
    Me.InfoBox.Size = New System.Drawing.Size(150, 25)
    Me.InfoBox.TabIndex = 4
    Me.InfoBox.Text = "0,0  m"
    '
    'PictureBox_Legenda
    '
    Me.PictureBox_Legenda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.PictureBox_Legenda.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.PictureBox_Legenda.Location = New System.Drawing.Point(734, 9)
    Me.PictureBox_Legenda.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
    Me.PictureBox_Legenda.Name = "PictureBox_Legenda"
    Me.PictureBox_Legenda.Size = New System.Drawing.Size(115, 320)
    Me.PictureBox_Legenda.TabIndex = 3
    Me.PictureBox_Legenda.TabStop = False
    '
    'Form_Risultati
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1096, 593)
    Me.Controls.Add(Me.TableLayoutPanel1)
    Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
    Me.Name = "Form_Risultati"
    Me.Tag = "Risultati"
    Me.Text = "Risultati"
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.Panel2.ResumeLayout(False)
    Me.Panel2.PerformLayout()
    CType(Me.PictureBox_Legenda, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Canvas1 As Geostru.xDirectCad.Canvas
  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents PictureBox_Legenda As System.Windows.Forms.PictureBox
  Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
  Friend WithEvents Panel2 As System.Windows.Forms.Panel
  Friend WithEvents InfoBox As System.Windows.Forms.Label

End Class
