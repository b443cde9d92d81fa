<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmmessage
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents _cmd_2 As System.Windows.Forms.Button
	Public WithEvents _cmd_1 As System.Windows.Forms.Button
	Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
	Public WithEvents Button1 As System.Windows.Forms.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents MyPrintDialog As System.Windows.Forms.PrintDialog
	Friend WithEvents MyPrintDocument As System.Drawing.Printing.PrintDocument
	Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
	Public WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmmessage))
		Me._cmd_2 = New System.Windows.Forms.Button()
		Me._cmd_1 = New System.Windows.Forms.Button()
		Me._cmd_0 = New System.Windows.Forms.Button()
		Me.ListBox1 = New System.Windows.Forms.ListBox()
		Me.Button1 = New System.Windows.Forms.Button()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.TextBox1 = New System.Windows.Forms.TextBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.MyPrintDialog = New System.Windows.Forms.PrintDialog()
		Me.MyPrintDocument = New System.Drawing.Printing.PrintDocument()
		Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog()
		Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
		Me.SuspendLayout()
		'
		'_cmd_2
		'
		Me._cmd_2.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
		Me._cmd_2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me._cmd_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._cmd_2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._cmd_2.ForeColor = System.Drawing.Color.White
		Me._cmd_2.Location = New System.Drawing.Point(359, 328)
		Me._cmd_2.Name = "_cmd_2"
		Me._cmd_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._cmd_2.Size = New System.Drawing.Size(80, 38)
		Me._cmd_2.TabIndex = 4
		Me._cmd_2.Text = "Print Errors"
		Me._cmd_2.UseVisualStyleBackColor = False
		'
		'_cmd_1
		'
		Me._cmd_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
		Me._cmd_1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me._cmd_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._cmd_1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._cmd_1.ForeColor = System.Drawing.Color.White
		Me._cmd_1.Location = New System.Drawing.Point(519, 328)
		Me._cmd_1.Name = "_cmd_1"
		Me._cmd_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._cmd_1.Size = New System.Drawing.Size(80, 38)
		Me._cmd_1.TabIndex = 6
		Me._cmd_1.Text = "Return to Data Entry"
		Me._cmd_1.UseVisualStyleBackColor = False
		'
		'_cmd_0
		'
		Me._cmd_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
		Me._cmd_0.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me._cmd_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._cmd_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._cmd_0.ForeColor = System.Drawing.Color.White
		Me._cmd_0.Location = New System.Drawing.Point(439, 328)
		Me._cmd_0.Name = "_cmd_0"
		Me._cmd_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._cmd_0.Size = New System.Drawing.Size(80, 38)
		Me._cmd_0.TabIndex = 5
		Me._cmd_0.Text = "Continue"
		Me._cmd_0.UseVisualStyleBackColor = False
		'
		'ListBox1
		'
		Me.ListBox1.AccessibleName = ""
		Me.ListBox1.FormattingEnabled = True
		Me.ListBox1.Location = New System.Drawing.Point(7, 25)
		Me.ListBox1.Name = "ListBox1"
		Me.ListBox1.Size = New System.Drawing.Size(595, 225)
		Me.ListBox1.TabIndex = 1
		'
		'Button1
		'
		Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
		Me.Button1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.Button1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Button1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Button1.ForeColor = System.Drawing.Color.White
		Me.Button1.Location = New System.Drawing.Point(248, 328)
		Me.Button1.Name = "Button1"
		Me.Button1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Button1.Size = New System.Drawing.Size(111, 38)
		Me.Button1.TabIndex = 3
		Me.Button1.Text = "Go To Screen With Error"
		Me.Button1.UseVisualStyleBackColor = False
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(4, 255)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(74, 13)
		Me.Label1.TabIndex = 9
		Me.Label1.Text = "Selected Error"
		'
		'TextBox1
		'
		Me.TextBox1.AccessibleName = ""
		Me.TextBox1.Location = New System.Drawing.Point(7, 271)
		Me.TextBox1.Multiline = True
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.TextBox1.Size = New System.Drawing.Size(595, 51)
		Me.TextBox1.TabIndex = 2
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(4, 9)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(74, 13)
		Me.Label2.TabIndex = 11
		Me.Label2.Text = "Selected Error"
		'
		'MyPrintDialog
		'
		Me.MyPrintDialog.UseEXDialog = True
		'
		'PrintPreviewDialog1
		'
		Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
		Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
		Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
		Me.PrintPreviewDialog1.Enabled = True
		Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
		Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
		Me.PrintPreviewDialog1.Visible = False
		'
		'RichTextBox1
		'
		Me.RichTextBox1.AccessibleName = ""
		Me.RichTextBox1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.RichTextBox1.Location = New System.Drawing.Point(7, 335)
		Me.RichTextBox1.Name = "RichTextBox1"
		Me.RichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
		Me.RichTextBox1.Size = New System.Drawing.Size(119, 22)
		Me.RichTextBox1.TabIndex = 12
		Me.RichTextBox1.Text = "RichTextBox1"
		Me.RichTextBox1.Visible = False
		'
		'frmmessage
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.Color.WhiteSmoke
		Me.ClientSize = New System.Drawing.Size(608, 369)
		Me.Controls.Add(Me.RichTextBox1)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.TextBox1)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.Button1)
		Me.Controls.Add(Me.ListBox1)
		Me.Controls.Add(Me._cmd_2)
		Me.Controls.Add(Me._cmd_1)
		Me.Controls.Add(Me._cmd_0)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmmessage"
		Me.Text = "Warning"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents _cmd_0 As System.Windows.Forms.Button
#End Region 
End Class
