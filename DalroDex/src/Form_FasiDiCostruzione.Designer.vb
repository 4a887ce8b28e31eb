<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows")> _
Partial Class Form_FasiDiCostruzione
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_FasiDiCostruzione))
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.B_Annulla = New System.Windows.Forms.Button()
        Me.B_Remove = New System.Windows.Forms.Button()
        Me.B_Add = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.fg = New C1.Win.FlexGrid.C1FlexGrid()
        Me.Canvas1 = New Geostru.xDirectCad.Canvas()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'B_Ok
        '
        Me.B_Ok.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Ok.Location = New System.Drawing.Point(292, 429)
        Me.B_Ok.Name = "B_Ok"
        Me.B_Ok.Size = New System.Drawing.Size(100, 23)
        Me.B_Ok.TabIndex = 1
        Me.B_Ok.Text = "OK"
        Me.B_Ok.UseVisualStyleBackColor = True
        '
        'B_Annulla
        '
        Me.B_Annulla.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Annulla.Location = New System.Drawing.Point(398, 429)
        Me.B_Annulla.Name = "B_Annulla"
        Me.B_Annulla.Size = New System.Drawing.Size(100, 23)
        Me.B_Annulla.TabIndex = 4
        Me.B_Annulla.Text = "Annulla"
        Me.B_Annulla.UseVisualStyleBackColor = True
        '
        'B_Remove
        '
        Me.B_Remove.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.B_Remove.Image = CType(resources.GetObject("B_Remove.Image"), System.Drawing.Image)
        Me.B_Remove.Location = New System.Drawing.Point(43, 139)
        Me.B_Remove.Name = "B_Remove"
        Me.B_Remove.Size = New System.Drawing.Size(25, 23)
        Me.B_Remove.TabIndex = 6
        Me.B_Remove.UseVisualStyleBackColor = False
        '
        'B_Add
        '
        Me.B_Add.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.B_Add.Image = CType(resources.GetObject("B_Add.Image"), System.Drawing.Image)
        Me.B_Add.Location = New System.Drawing.Point(12, 139)
        Me.B_Add.Name = "B_Add"
        Me.B_Add.Size = New System.Drawing.Size(25, 23)
        Me.B_Add.TabIndex = 5
        Me.B_Add.UseVisualStyleBackColor = False
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 13
        Me.ListBox1.Location = New System.Drawing.Point(12, 12)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(183, 121)
        Me.ListBox1.TabIndex = 7
        '
        'fg
        '
        Me.fg.BackColor = System.Drawing.Color.White
        Me.fg.ColumnInfo = "1,1,0,0,0,100,Columns:"
        Me.fg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.fg.Location = New System.Drawing.Point(201, 12)
        Me.fg.Name = "fg"
        Me.fg.Size = New System.Drawing.Size(299, 150)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 8
        Me.C1ThemeController1.SetTheme(Me.fg, "(Default)")
        Me.fg.Tree.LineColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        '
        'Canvas1
        '
        Me.Canvas1.AllowMouseFunct = True
        Me.Canvas1.AngleDistance = "False"
        Me.Canvas1.Cursor = System.Windows.Forms.Cursors.Cross
        Me.Canvas1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Canvas1.DrawColor = System.Drawing.SystemColors.ControlText
        Me.Canvas1.DrawSmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None
        Me.Canvas1.DrawStyle = Geostru.xDirectCad.DXStyle.DXCadStyle.Continuos
        Me.Canvas1.GuideLines = False
        Me.Canvas1.License = "YOUR_LICENSE_KEY"
        Me.Canvas1.Location = New System.Drawing.Point(3, 18)
        Me.Canvas1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Canvas1.Name = "Canvas1"
        Me.Canvas1.Size = New System.Drawing.Size(482, 234)
        Me.Canvas1.TabIndex = 9
        Me.C1ThemeController1.SetTheme(Me.Canvas1, "Office2010Black")
        Me.Canvas1.Trial = False
        Me.Canvas1.ZoomRWindow = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Canvas1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 168)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(488, 255)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "1,1,0,0,0,100,Columns:"
        Me.GroupBox1.Text = "Grafica registro"
        Me.C1ThemeController1.SetTheme(Me.GroupBox1, "Office2010Black")
        '
        'Form_FasiDiCostruzione
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(510, 460)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.fg)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.B_Remove)
        Me.Controls.Add(Me.B_Add)
        Me.Controls.Add(Me.B_Annulla)
        Me.Controls.Add(Me.B_Ok)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_FasiDiCostruzione"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "1,1,0,0,0,100,Columns:"
        Me.Text = "Form_FasiDiCostruzione"
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents B_Ok As System.Windows.Forms.Button
    Friend WithEvents B_Annulla As System.Windows.Forms.Button
    Friend WithEvents B_Add As System.Windows.Forms.Button
    Friend WithEvents B_Remove As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents fg As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents Canvas1 As Geostru.xDirectCad.Canvas
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
