<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Template
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents CmdAnnulla As System.Windows.Forms.Button
    Public WithEvents TextN As System.Windows.Forms.TextBox
    Public WithEvents TextH2 As System.Windows.Forms.TextBox
    Public WithEvents TextH4 As System.Windows.Forms.TextBox
    Public WithEvents TextSB3 As System.Windows.Forms.TextBox
    Public WithEvents TextSB2 As System.Windows.Forms.TextBox
    Public WithEvents TextSB1 As System.Windows.Forms.TextBox
    Public WithEvents TextH3 As System.Windows.Forms.TextBox
    Public WithEvents TextH1 As System.Windows.Forms.TextBox
    Public WithEvents TextS2 As System.Windows.Forms.TextBox
    Public WithEvents TextS1 As System.Windows.Forms.TextBox
    Public WithEvents CB_Tipologia As System.Windows.Forms.ComboBox
    Public WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents LabelH4 As System.Windows.Forms.Label
    Public WithEvents LabelSB3 As System.Windows.Forms.Label
    Public WithEvents LabelSB2 As System.Windows.Forms.Label
    Public WithEvents LabelSB1 As System.Windows.Forms.Label
    Public WithEvents LabelH3 As System.Windows.Forms.Label
    Public WithEvents LabelH2 As System.Windows.Forms.Label
    Public WithEvents LabelH1 As System.Windows.Forms.Label
    Public WithEvents LabelS2 As System.Windows.Forms.Label
    Public WithEvents LabelS1 As System.Windows.Forms.Label
    Public WithEvents Image1 As System.Windows.Forms.PictureBox
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    Public WithEvents Canvas1 As Geostru.xDirectCad.Canvas
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents CmdOk As System.Windows.Forms.Button
    Public WithEvents _ImageT_7 As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Template))
        Me.CmdAnnulla = New System.Windows.Forms.Button()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TextN = New System.Windows.Forms.TextBox()
        Me.TextH2 = New System.Windows.Forms.TextBox()
        Me.TextH4 = New System.Windows.Forms.TextBox()
        Me.TextSB3 = New System.Windows.Forms.TextBox()
        Me.TextSB2 = New System.Windows.Forms.TextBox()
        Me.TextSB1 = New System.Windows.Forms.TextBox()
        Me.TextH3 = New System.Windows.Forms.TextBox()
        Me.TextH1 = New System.Windows.Forms.TextBox()
        Me.TextS2 = New System.Windows.Forms.TextBox()
        Me.TextS1 = New System.Windows.Forms.TextBox()
        Me.CB_Tipologia = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelH4 = New System.Windows.Forms.Label()
        Me.LabelSB3 = New System.Windows.Forms.Label()
        Me.LabelSB2 = New System.Windows.Forms.Label()
        Me.LabelSB1 = New System.Windows.Forms.Label()
        Me.LabelH3 = New System.Windows.Forms.Label()
        Me.LabelH2 = New System.Windows.Forms.Label()
        Me.LabelH1 = New System.Windows.Forms.Label()
        Me.LabelS2 = New System.Windows.Forms.Label()
        Me.LabelS1 = New System.Windows.Forms.Label()
        Me.Image1 = New System.Windows.Forms.PictureBox()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.Canvas1 = New Geostru.xDirectCad.Canvas()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me._ImageT_7 = New System.Windows.Forms.PictureBox()
        Me.Frame3.SuspendLayout()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame2.SuspendLayout()
        CType(Me._ImageT_7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CmdAnnulla
        '
        Me.CmdAnnulla.BackColor = System.Drawing.SystemColors.Control
        Me.CmdAnnulla.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdAnnulla.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmdAnnulla.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.CmdAnnulla.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdAnnulla.Location = New System.Drawing.Point(636, 416)
        Me.CmdAnnulla.Name = "CmdAnnulla"
        Me.CmdAnnulla.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdAnnulla.Size = New System.Drawing.Size(100, 23)
        Me.CmdAnnulla.TabIndex = 10
        Me.CmdAnnulla.Tag = "3029"
        Me.CmdAnnulla.Text = "Annulla"
        Me.CmdAnnulla.UseVisualStyleBackColor = False
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.Label12)
        Me.Frame3.Controls.Add(Me.TextN)
        Me.Frame3.Controls.Add(Me.TextH2)
        Me.Frame3.Controls.Add(Me.TextH4)
        Me.Frame3.Controls.Add(Me.TextSB3)
        Me.Frame3.Controls.Add(Me.TextSB2)
        Me.Frame3.Controls.Add(Me.TextSB1)
        Me.Frame3.Controls.Add(Me.TextH3)
        Me.Frame3.Controls.Add(Me.TextH1)
        Me.Frame3.Controls.Add(Me.TextS2)
        Me.Frame3.Controls.Add(Me.TextS1)
        Me.Frame3.Controls.Add(Me.CB_Tipologia)
        Me.Frame3.Controls.Add(Me.Label11)
        Me.Frame3.Controls.Add(Me.Label10)
        Me.Frame3.Controls.Add(Me.Label6)
        Me.Frame3.Controls.Add(Me.Label9)
        Me.Frame3.Controls.Add(Me.Label8)
        Me.Frame3.Controls.Add(Me.Label7)
        Me.Frame3.Controls.Add(Me.Label5)
        Me.Frame3.Controls.Add(Me.Label4)
        Me.Frame3.Controls.Add(Me.Label3)
        Me.Frame3.Controls.Add(Me.Label2)
        Me.Frame3.Controls.Add(Me.Label1)
        Me.Frame3.Controls.Add(Me.LabelH4)
        Me.Frame3.Controls.Add(Me.LabelSB3)
        Me.Frame3.Controls.Add(Me.LabelSB2)
        Me.Frame3.Controls.Add(Me.LabelSB1)
        Me.Frame3.Controls.Add(Me.LabelH3)
        Me.Frame3.Controls.Add(Me.LabelH2)
        Me.Frame3.Controls.Add(Me.LabelH1)
        Me.Frame3.Controls.Add(Me.LabelS2)
        Me.Frame3.Controls.Add(Me.LabelS1)
        Me.Frame3.Controls.Add(Me.Image1)
        Me.Frame3.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(10, 7)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(301, 403)
        Me.Frame3.TabIndex = 14
        Me.Frame3.TabStop = False
        Me.Frame3.Tag = "3024"
        Me.Frame3.Text = "Section template"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.SystemColors.Control
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(13, 21)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(56, 13)
        Me.Label12.TabIndex = 37
        Me.Label12.Tag = "3203"
        Me.Label12.Text = "Template"
        '
        'TextN
        '
        Me.TextN.AcceptsReturn = True
        Me.TextN.BackColor = System.Drawing.SystemColors.Window
        Me.TextN.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextN.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextN.ForeColor = System.Drawing.Color.Black
        Me.TextN.Location = New System.Drawing.Point(215, 373)
        Me.TextN.MaxLength = 0
        Me.TextN.Name = "TextN"
        Me.TextN.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextN.Size = New System.Drawing.Size(41, 22)
        Me.TextN.TabIndex = 33
        Me.TextN.Text = "5"
        Me.TextN.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextH2
        '
        Me.TextH2.AcceptsReturn = True
        Me.TextH2.BackColor = System.Drawing.SystemColors.Window
        Me.TextH2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextH2.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextH2.ForeColor = System.Drawing.Color.Black
        Me.TextH2.Location = New System.Drawing.Point(215, 289)
        Me.TextH2.MaxLength = 0
        Me.TextH2.Name = "TextH2"
        Me.TextH2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextH2.Size = New System.Drawing.Size(41, 22)
        Me.TextH2.TabIndex = 7
        Me.TextH2.Text = "0"
        Me.TextH2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextH4
        '
        Me.TextH4.AcceptsReturn = True
        Me.TextH4.BackColor = System.Drawing.SystemColors.Window
        Me.TextH4.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextH4.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextH4.ForeColor = System.Drawing.Color.Black
        Me.TextH4.Location = New System.Drawing.Point(215, 345)
        Me.TextH4.MaxLength = 0
        Me.TextH4.Name = "TextH4"
        Me.TextH4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextH4.Size = New System.Drawing.Size(41, 22)
        Me.TextH4.TabIndex = 9
        Me.TextH4.Text = "1"
        Me.TextH4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextSB3
        '
        Me.TextSB3.AcceptsReturn = True
        Me.TextSB3.BackColor = System.Drawing.SystemColors.Window
        Me.TextSB3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSB3.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextSB3.ForeColor = System.Drawing.Color.Black
        Me.TextSB3.Location = New System.Drawing.Point(46, 373)
        Me.TextSB3.MaxLength = 0
        Me.TextSB3.Name = "TextSB3"
        Me.TextSB3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSB3.Size = New System.Drawing.Size(41, 22)
        Me.TextSB3.TabIndex = 5
        Me.TextSB3.Text = "1.5"
        Me.TextSB3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextSB2
        '
        Me.TextSB2.AcceptsReturn = True
        Me.TextSB2.BackColor = System.Drawing.SystemColors.Window
        Me.TextSB2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSB2.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextSB2.ForeColor = System.Drawing.Color.Black
        Me.TextSB2.Location = New System.Drawing.Point(46, 345)
        Me.TextSB2.MaxLength = 0
        Me.TextSB2.Name = "TextSB2"
        Me.TextSB2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSB2.Size = New System.Drawing.Size(41, 22)
        Me.TextSB2.TabIndex = 4
        Me.TextSB2.Text = "0"
        Me.TextSB2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextSB1
        '
        Me.TextSB1.AcceptsReturn = True
        Me.TextSB1.BackColor = System.Drawing.SystemColors.Window
        Me.TextSB1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSB1.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextSB1.ForeColor = System.Drawing.Color.Black
        Me.TextSB1.Location = New System.Drawing.Point(46, 317)
        Me.TextSB1.MaxLength = 0
        Me.TextSB1.Name = "TextSB1"
        Me.TextSB1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSB1.Size = New System.Drawing.Size(41, 22)
        Me.TextSB1.TabIndex = 3
        Me.TextSB1.Text = "0"
        Me.TextSB1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextH3
        '
        Me.TextH3.AcceptsReturn = True
        Me.TextH3.BackColor = System.Drawing.SystemColors.Window
        Me.TextH3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextH3.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextH3.ForeColor = System.Drawing.Color.Black
        Me.TextH3.Location = New System.Drawing.Point(215, 317)
        Me.TextH3.MaxLength = 0
        Me.TextH3.Name = "TextH3"
        Me.TextH3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextH3.Size = New System.Drawing.Size(41, 22)
        Me.TextH3.TabIndex = 8
        Me.TextH3.Text = "0.5"
        Me.TextH3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextH1
        '
        Me.TextH1.AcceptsReturn = True
        Me.TextH1.BackColor = System.Drawing.SystemColors.Window
        Me.TextH1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextH1.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextH1.ForeColor = System.Drawing.Color.Black
        Me.TextH1.Location = New System.Drawing.Point(215, 261)
        Me.TextH1.MaxLength = 0
        Me.TextH1.Name = "TextH1"
        Me.TextH1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextH1.Size = New System.Drawing.Size(41, 22)
        Me.TextH1.TabIndex = 6
        Me.TextH1.Text = "0.5"
        Me.TextH1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextS2
        '
        Me.TextS2.AcceptsReturn = True
        Me.TextS2.BackColor = System.Drawing.SystemColors.Window
        Me.TextS2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextS2.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextS2.ForeColor = System.Drawing.Color.Black
        Me.TextS2.Location = New System.Drawing.Point(46, 289)
        Me.TextS2.MaxLength = 0
        Me.TextS2.Name = "TextS2"
        Me.TextS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextS2.Size = New System.Drawing.Size(41, 22)
        Me.TextS2.TabIndex = 2
        Me.TextS2.Text = "1"
        Me.TextS2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextS1
        '
        Me.TextS1.AcceptsReturn = True
        Me.TextS1.BackColor = System.Drawing.SystemColors.Window
        Me.TextS1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextS1.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextS1.ForeColor = System.Drawing.Color.Black
        Me.TextS1.Location = New System.Drawing.Point(46, 261)
        Me.TextS1.MaxLength = 0
        Me.TextS1.Name = "TextS1"
        Me.TextS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextS1.Size = New System.Drawing.Size(41, 22)
        Me.TextS1.TabIndex = 1
        Me.TextS1.Text = "0.5"
        Me.TextS1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CB_Tipologia
        '
        Me.CB_Tipologia.BackColor = System.Drawing.SystemColors.Window
        Me.CB_Tipologia.Cursor = System.Windows.Forms.Cursors.Default
        Me.CB_Tipologia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Tipologia.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.CB_Tipologia.ForeColor = System.Drawing.Color.Black
        Me.CB_Tipologia.Location = New System.Drawing.Point(75, 18)
        Me.CB_Tipologia.Name = "CB_Tipologia"
        Me.CB_Tipologia.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CB_Tipologia.Size = New System.Drawing.Size(217, 21)
        Me.CB_Tipologia.TabIndex = 0
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.SystemColors.Control
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(180, 376)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(17, 13)
        Me.Label11.TabIndex = 35
        Me.Label11.Text = "=n"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(262, 376)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(17, 13)
        Me.Label10.TabIndex = 34
        Me.Label10.Text = "SB"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(262, 292)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(22, 13)
        Me.Label6.TabIndex = 32
        Me.Label6.Text = "=m"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(93, 376)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(22, 13)
        Me.Label9.TabIndex = 31
        Me.Label9.Text = "=m"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(262, 348)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(22, 13)
        Me.Label8.TabIndex = 30
        Me.Label8.Text = "=m"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(262, 320)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(22, 13)
        Me.Label7.TabIndex = 29
        Me.Label7.Text = "=m"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(262, 264)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(22, 13)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "=m"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(93, 348)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(22, 13)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "=m"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(93, 320)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(22, 13)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "=m"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(93, 292)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(22, 13)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "=m"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(93, 264)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(22, 13)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "=m"
        '
        'LabelH4
        '
        Me.LabelH4.AutoSize = True
        Me.LabelH4.BackColor = System.Drawing.SystemColors.Control
        Me.LabelH4.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelH4.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.LabelH4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelH4.Location = New System.Drawing.Point(180, 348)
        Me.LabelH4.Name = "LabelH4"
        Me.LabelH4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelH4.Size = New System.Drawing.Size(24, 13)
        Me.LabelH4.TabIndex = 23
        Me.LabelH4.Text = "H4 ="
        '
        'LabelSB3
        '
        Me.LabelSB3.AutoSize = True
        Me.LabelSB3.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSB3.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSB3.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.LabelSB3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSB3.Location = New System.Drawing.Point(7, 376)
        Me.LabelSB3.Name = "LabelSB3"
        Me.LabelSB3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSB3.Size = New System.Drawing.Size(28, 13)
        Me.LabelSB3.TabIndex = 22
        Me.LabelSB3.Text = "SB3 ="
        '
        'LabelSB2
        '
        Me.LabelSB2.AutoSize = True
        Me.LabelSB2.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSB2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSB2.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.LabelSB2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSB2.Location = New System.Drawing.Point(7, 348)
        Me.LabelSB2.Name = "LabelSB2"
        Me.LabelSB2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSB2.Size = New System.Drawing.Size(28, 13)
        Me.LabelSB2.TabIndex = 21
        Me.LabelSB2.Text = "SB2 ="
        '
        'LabelSB1
        '
        Me.LabelSB1.AutoSize = True
        Me.LabelSB1.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSB1.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSB1.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.LabelSB1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSB1.Location = New System.Drawing.Point(7, 320)
        Me.LabelSB1.Name = "LabelSB1"
        Me.LabelSB1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSB1.Size = New System.Drawing.Size(28, 13)
        Me.LabelSB1.TabIndex = 20
        Me.LabelSB1.Text = "SB1 ="
        '
        'LabelH3
        '
        Me.LabelH3.AutoSize = True
        Me.LabelH3.BackColor = System.Drawing.SystemColors.Control
        Me.LabelH3.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelH3.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.LabelH3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelH3.Location = New System.Drawing.Point(180, 320)
        Me.LabelH3.Name = "LabelH3"
        Me.LabelH3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelH3.Size = New System.Drawing.Size(24, 13)
        Me.LabelH3.TabIndex = 19
        Me.LabelH3.Text = "H3 ="
        '
        'LabelH2
        '
        Me.LabelH2.AutoSize = True
        Me.LabelH2.BackColor = System.Drawing.SystemColors.Control
        Me.LabelH2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelH2.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.LabelH2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelH2.Location = New System.Drawing.Point(180, 292)
        Me.LabelH2.Name = "LabelH2"
        Me.LabelH2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelH2.Size = New System.Drawing.Size(24, 13)
        Me.LabelH2.TabIndex = 18
        Me.LabelH2.Text = "H2 ="
        '
        'LabelH1
        '
        Me.LabelH1.AutoSize = True
        Me.LabelH1.BackColor = System.Drawing.SystemColors.Control
        Me.LabelH1.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelH1.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.LabelH1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelH1.Location = New System.Drawing.Point(180, 264)
        Me.LabelH1.Name = "LabelH1"
        Me.LabelH1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelH1.Size = New System.Drawing.Size(24, 13)
        Me.LabelH1.TabIndex = 17
        Me.LabelH1.Text = "H1 ="
        '
        'LabelS2
        '
        Me.LabelS2.AutoSize = True
        Me.LabelS2.BackColor = System.Drawing.SystemColors.Control
        Me.LabelS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelS2.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.LabelS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelS2.Location = New System.Drawing.Point(13, 292)
        Me.LabelS2.Name = "LabelS2"
        Me.LabelS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelS2.Size = New System.Drawing.Size(22, 13)
        Me.LabelS2.TabIndex = 16
        Me.LabelS2.Text = "S2 ="
        '
        'LabelS1
        '
        Me.LabelS1.AutoSize = True
        Me.LabelS1.BackColor = System.Drawing.SystemColors.Control
        Me.LabelS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelS1.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.LabelS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelS1.Location = New System.Drawing.Point(13, 264)
        Me.LabelS1.Name = "LabelS1"
        Me.LabelS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelS1.Size = New System.Drawing.Size(22, 13)
        Me.LabelS1.TabIndex = 15
        Me.LabelS1.Text = "S1 ="
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.White
        Me.Image1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Image1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Image1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.Location = New System.Drawing.Point(10, 48)
        Me.Image1.Name = "Image1"
        Me.Image1.Size = New System.Drawing.Size(280, 200)
        Me.Image1.TabIndex = 36
        Me.Image1.TabStop = False
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.Canvas1)
        Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(317, 7)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(419, 403)
        Me.Frame2.TabIndex = 11
        Me.Frame2.TabStop = False
        Me.Frame2.Tag = "3004"
        Me.Frame2.Text = "Section preview"
        '
        'Canvas1
        '
        Me.Canvas1.AllowMouseFunct = True
        Me.Canvas1.AngleDistance = "-35.26438968,0.03090836" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Canvas1.BackColor = System.Drawing.SystemColors.Window
        Me.Canvas1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Canvas1.DrawColor = System.Drawing.SystemColors.ControlText
        Me.Canvas1.DrawSmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
        Me.Canvas1.DrawStyle = Geostru.xDirectCad.xdcDrawStyle.Solid
        Me.Canvas1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Canvas1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Canvas1.GuideLines = False
        Me.Canvas1.License = "<LICENSE_KEY>"
        Me.Canvas1.Location = New System.Drawing.Point(8, 16)
        Me.Canvas1.Name = "Canvas1"
        Me.Canvas1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Canvas1.Size = New System.Drawing.Size(401, 379)
        Me.Canvas1.TabIndex = 13
        Me.Canvas1.Trial = False
        Me.Canvas1.ZoomRWindow = False
        '
        'CmdOk
        '
        Me.CmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmdOk.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.CmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOk.Location = New System.Drawing.Point(530, 416)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOk.Size = New System.Drawing.Size(100, 23)
        Me.CmdOk.TabIndex = 12
        Me.CmdOk.Tag = "3013"
        Me.CmdOk.Text = "Ok"
        Me.CmdOk.UseVisualStyleBackColor = False
        '
        '_ImageT_7
        '
        Me._ImageT_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._ImageT_7.Image = CType(resources.GetObject("_ImageT_7.Image"), System.Drawing.Image)
        Me._ImageT_7.Location = New System.Drawing.Point(15, 701)
        Me._ImageT_7.Name = "_ImageT_7"
        Me._ImageT_7.Size = New System.Drawing.Size(280, 208)
        Me._ImageT_7.TabIndex = 15
        Me._ImageT_7.TabStop = False
        '
        'Form_Template
        '
        Me.AcceptButton = Me.CmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CmdAnnulla
        Me.ClientSize = New System.Drawing.Size(747, 447)
        Me.Controls.Add(Me.CmdAnnulla)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.CmdOk)
        Me.Controls.Add(Me._ImageT_7)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 21)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Template"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "3024"
        Me.Text = "Section template"
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame2.ResumeLayout(False)
        CType(Me._ImageT_7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Label12 As System.Windows.Forms.Label
#End Region
End Class
