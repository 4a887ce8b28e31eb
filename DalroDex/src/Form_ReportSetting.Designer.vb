<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Runtime.Versioning.SupportedOSPlatform("Windows")> _
Partial Class Form_ReportSetting
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_ReportSetting))
        Me.CustomProgressBar1 = New DalroDex.CustomProgressBar()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.fgSpettri = New C1.Win.FlexGrid.C1FlexGrid()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CustomTreeView1 = New DalroDex.CustomTreeView()
        Me.B_Calcola = New System.Windows.Forms.Button()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.fgSpettri, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CustomProgressBar1
        '
        Me.CustomProgressBar1.CustomText = "{0}%"
        Me.CustomProgressBar1.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Italic)
        Me.CustomProgressBar1.InvalidateOnTextChanged = True
        Me.CustomProgressBar1.InvalidateOnValueChanged = False
        Me.CustomProgressBar1.Location = New System.Drawing.Point(12, 389)
        Me.CustomProgressBar1.Max = 0
        Me.CustomProgressBar1.Min = 0
        Me.CustomProgressBar1.Name = "CustomProgressBar1"
        Me.CustomProgressBar1.Size = New System.Drawing.Size(314, 24)
        Me.CustomProgressBar1.TabIndex = 0
        Me.CustomProgressBar1.Value = 0
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBox1.Location = New System.Drawing.Point(3, 348)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(138, 20)
        Me.CheckBox1.TabIndex = 1
        Me.CheckBox1.Tag = "Form_ReportSetting.CheckBox1"
        Me.CheckBox1.Text = "Apri report Alla fine."
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBox1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 12)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(420, 371)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.fgSpettri)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 210)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(414, 132)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "Form_ReportSetting.GroupBox2"
        Me.GroupBox2.Text = "Spettri"
        '
        'fgSpettri
        '
        Me.fgSpettri.BackColor = System.Drawing.Color.White
        Me.fgSpettri.ColumnInfo = "4,1,0,0,0,105,Columns:0{Width:75;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:105;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.fgSpettri.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgSpettri.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.fgSpettri.Location = New System.Drawing.Point(3, 19)
        Me.fgSpettri.Name = "fgSpettri"
        Me.fgSpettri.Size = New System.Drawing.Size(408, 110)
        Me.fgSpettri.StyleInfo = resources.GetString("fgSpettri.StyleInfo")
        Me.fgSpettri.TabIndex = 3
        Me.C1ThemeController1.SetTheme(Me.fgSpettri, "VS2015Light")
        Me.fgSpettri.Tree.LineColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CustomTreeView1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(414, 201)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "Form_ReportSetting.GroupBox1"
        Me.GroupBox1.Text = "Relazione"
        '
        'CustomTreeView1
        '
        Me.CustomTreeView1.BackColor = System.Drawing.Color.White
        Me.CustomTreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CustomTreeView1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CustomTreeView1.LineColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(212, Byte), Integer))
        Me.CustomTreeView1.Location = New System.Drawing.Point(3, 19)
        Me.CustomTreeView1.Name = "CustomTreeView1"
        Me.CustomTreeView1.Size = New System.Drawing.Size(408, 179)
        Me.CustomTreeView1.TabIndex = 0
        Me.C1ThemeController1.SetTheme(Me.CustomTreeView1, "Forum_Dark")
        '
        'B_Calcola
        '
        Me.B_Calcola.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Calcola.Location = New System.Drawing.Point(332, 391)
        Me.B_Calcola.Name = "B_Calcola"
        Me.B_Calcola.Size = New System.Drawing.Size(100, 22)
        Me.B_Calcola.TabIndex = 9
        Me.B_Calcola.Tag = "Form_ReportSetting.B_Calcola"
        Me.B_Calcola.Text = "Genera Report"
        Me.B_Calcola.UseVisualStyleBackColor = True
        '
        'C1ThemeController1
        '
        Me.C1ThemeController1.Theme = "VS2015Light"
        '
        'Form_ReportSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(441, 422)
        Me.Controls.Add(Me.B_Calcola)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.CustomProgressBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_ReportSetting"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "Form_ReportSetting"
        Me.Text = "Impostazioni report"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.fgSpettri, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CustomProgressBar1 As CustomProgressBar
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents fgSpettri As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents B_Calcola As Button
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents CustomTreeView1 As CustomTreeView
End Class
