<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressBarFrmAnalysis
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
        Me.components = New System.ComponentModel.Container()
        Me.ProgressBar4 = New DalroDex.CustomProgressBar()
        Me.ProgressBar3 = New DalroDex.CustomProgressBar()
        Me.ProgressBar1 = New DalroDex.CustomProgressBar()
        Me.ProgressBar2 = New DalroDex.CustomProgressBar()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ProgressBar4
        '
        Me.ProgressBar4.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar4.CustomText = "Inizializzazione"
        Me.ProgressBar4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Italic)
        Me.ProgressBar4.InvalidateOnTextChanged = True
        Me.ProgressBar4.InvalidateOnValueChanged = False
        Me.ProgressBar4.Location = New System.Drawing.Point(3, 3)
        Me.ProgressBar4.Max = 0
        Me.ProgressBar4.Min = 0
        Me.ProgressBar4.Name = "ProgressBar4"
        Me.ProgressBar4.Size = New System.Drawing.Size(262, 17)
        Me.ProgressBar4.TabIndex = 28
        Me.ProgressBar4.Value = 0
        '
        'ProgressBar3
        '
        Me.ProgressBar3.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar3.CustomText = "Calcolo sisma"
        Me.ProgressBar3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Italic)
        Me.ProgressBar3.InvalidateOnTextChanged = True
        Me.ProgressBar3.InvalidateOnValueChanged = False
        Me.ProgressBar3.Location = New System.Drawing.Point(271, 26)
        Me.ProgressBar3.Max = 0
        Me.ProgressBar3.Min = 0
        Me.ProgressBar3.Name = "ProgressBar3"
        Me.ProgressBar3.Size = New System.Drawing.Size(263, 17)
        Me.ProgressBar3.TabIndex = 27
        Me.ProgressBar3.Value = 0
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.CustomText = "Analisi stratigrafica"
        Me.ProgressBar1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Italic)
        Me.ProgressBar1.InvalidateOnTextChanged = True
        Me.ProgressBar1.InvalidateOnValueChanged = False
        Me.ProgressBar1.Location = New System.Drawing.Point(3, 26)
        Me.ProgressBar1.Max = 0
        Me.ProgressBar1.Min = 0
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(262, 17)
        Me.ProgressBar1.TabIndex = 26
        Me.ProgressBar1.Value = 0
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar2.CustomText = "Inizio analisi"
        Me.ProgressBar2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Italic)
        Me.ProgressBar2.InvalidateOnTextChanged = True
        Me.ProgressBar2.InvalidateOnValueChanged = False
        Me.ProgressBar2.Location = New System.Drawing.Point(271, 3)
        Me.ProgressBar2.Max = 0
        Me.ProgressBar2.Min = 0
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(263, 17)
        Me.ProgressBar2.TabIndex = 25
        Me.ProgressBar2.Value = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ProgressBar4, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ProgressBar1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ProgressBar3, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ProgressBar2, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(537, 46)
        Me.TableLayoutPanel1.TabIndex = 29
        '
        'ProgressBarFrmAnalysis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ProgressBarFrmAnalysis"
        Me.Size = New System.Drawing.Size(537, 46)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ProgressBar4 As CustomProgressBar
    Friend WithEvents ProgressBar3 As CustomProgressBar
    Friend WithEvents ProgressBar1 As CustomProgressBar
    Friend WithEvents ProgressBar2 As CustomProgressBar
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
End Class
