<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Animazione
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
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ClosableTabControl1 = New DalroDex.ClosableTabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClosableTabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(12, 41)
        Me.PictureBox1.Name = df.sf(51072)
        Me.PictureBox1.Size = New System.Drawing.Size(600, 400)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 12)
        Me.Button1.Name = df.sf(50351)
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = df.sf(50351)
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ClosableTabControl1
        '
        Me.ClosableTabControl1.CloseButtonColor = System.Drawing.Color.Tomato
        Me.ClosableTabControl1.CloseButtonGap = 2
        Me.ClosableTabControl1.Controls.Add(Me.TabPage1)
        Me.ClosableTabControl1.Controls.Add(Me.TabPage2)
        Me.ClosableTabControl1.DefaultTabColor = System.Drawing.SystemColors.Control
        Me.ClosableTabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.ClosableTabControl1.Fixed = DalroDex.ClosableTabControl.FixTabs.SingleLine
        Me.ClosableTabControl1.ItemSize = New System.Drawing.Size(150, 0)
        Me.ClosableTabControl1.Location = New System.Drawing.Point(218, 4)
        Me.ClosableTabControl1.Name = df.sf(50462)
        Me.ClosableTabControl1.NewPagesAutoSelection = True
        Me.ClosableTabControl1.SelectedIndex = 0
        Me.ClosableTabControl1.SelectedTabBackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClosableTabControl1.SelectedTabForeColor = System.Drawing.Color.Black
        Me.ClosableTabControl1.Size = New System.Drawing.Size(200, 100)
        Me.ClosableTabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.ClosableTabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = df.sf(50636)
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(192, 72)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = df.sf(50636)
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = df.sf(50679)
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(192, 72)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = df.sf(50679)
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Form_Animazione
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 450)
        Me.Controls.Add(Me.ClosableTabControl1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Name = df.sf(50686)
        Me.Text = df.sf(50686)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClosableTabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Button1 As Button
    Friend WithEvents ClosableTabControl1 As ClosableTabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
End Class
