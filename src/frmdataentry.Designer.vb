<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmdataentry
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuexitvalidate As System.Windows.Forms.MenuItem
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuclearvalue As System.Windows.Forms.ToolStripMenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmdataentry))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuback = New System.Windows.Forms.MenuItem
        Me.mnunext = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.mnuexitvalidate = New System.Windows.Forms.MenuItem
        Me.mnuexit = New System.Windows.Forms.MenuItem
        Me.mnuhelp = New System.Windows.Forms.MenuItem
        Me.mnucategoryhelp = New System.Windows.Forms.MenuItem
        Me.mnugeneralhelp = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.mnuabout = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuStepUp = New System.Windows.Forms.MenuItem
        Me.mnuVBIDPacks = New System.Windows.Forms.MenuItem
        Me.mnuCopyVBID = New System.Windows.Forms.MenuItem
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuclearvalue = New System.Windows.Forms.ToolStripMenuItem
        Me.cmbgoto = New System.Windows.Forms.ComboBox
        Me.MyPrintDocument = New System.Drawing.Printing.PrintDocument
        Me.MyPrintDialog = New System.Windows.Forms.PrintDialog
        Me.MyPictureBox = New System.Windows.Forms.PictureBox
        Me.PrintForm1 = New Microsoft.VisualBasic.PowerPacks.Printing.PrintForm(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmdcancel = New System.Windows.Forms.Button
        Me.lblgoto = New System.Windows.Forms.Label
        Me.cmdnext = New System.Windows.Forms.Button
        Me.cmdback = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.ContextMenu1.SuspendLayout()
        CType(Me.MyPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.mnuhelp, Me.MenuItem5, Me.mnuVBIDPacks})

        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.mnuback, Me.mnunext, Me.MenuItem12, Me.mnuexitvalidate, Me.mnuexit})

        Me.MenuItem1.Text = "&File"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "Print &Screen"
        '
        'mnuback
        '
        Me.mnuback.Index = 1
        Me.mnuback.Text = "&Previous Screen"
        '
        'mnunext
        '
        Me.mnunext.Index = 2
        Me.mnunext.Text = "&Next Screen"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 3
        Me.MenuItem12.Text = "-"
        '
        'mnuexitvalidate
        '
        Me.mnuexitvalidate.Index = 4
        Me.mnuexitvalidate.Text = "Exit (&Validate)"
        '
        'mnuexit
        '
        Me.mnuexit.Index = 5
        Me.mnuexit.Text = "E&xit (No Validate)"


        '
        'mnuhelp
        '
        Me.mnuhelp.Index = 1
        Me.mnuhelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnucategoryhelp, Me.mnugeneralhelp, Me.MenuItem19, Me.mnuabout})
        Me.mnuhelp.Text = "&Help"
        '
        'mnucategoryhelp
        '
        Me.mnucategoryhelp.Index = 0
        Me.mnucategoryhelp.Text = "&Category Description"
        '
        'mnugeneralhelp
        '
        Me.mnugeneralhelp.Index = 1
        Me.mnugeneralhelp.Text = "&General Help"
        '
        'MenuItem19
        '
        Me.MenuItem19.Index = 2
        Me.MenuItem19.Text = "-"
        '
        'mnuabout
        '
        Me.mnuabout.Index = 3
        Me.mnuabout.Text = "&About"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 2
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStepUp})
        Me.MenuItem5.Text = "&Opt Sup Packages"
        Me.MenuItem5.Visible = False
        '
        'mnuStepUp
        '
        Me.mnuStepUp.Index = 0
        Me.mnuStepUp.Text = "&Step Up - Copy from Section B"
        '
        'mnuVBIDPacks
        '
        Me.mnuVBIDPacks.Index = 3
        Me.mnuVBIDPacks.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCopyVBID})
        Me.mnuVBIDPacks.Text = "Packages"
        Me.mnuVBIDPacks.Visible = False
        '
        'mnuCopyVBID
        '
        Me.mnuCopyVBID.Index = 0
        Me.mnuCopyVBID.Text = "Copy Package"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuclearvalue})
        Me.ContextMenu1.Name = "ContextMenu1"
        Me.ContextMenu1.Size = New System.Drawing.Size(171, 34)
        '
        'mnuclearvalue
        '
        Me.mnuclearvalue.Name = "mnuclearvalue"
        Me.mnuclearvalue.Size = New System.Drawing.Size(170, 30)
        Me.mnuclearvalue.Text = "Clear Value"
        '
        'cmbgoto
        '
        Me.cmbgoto.AccessibleName = "Go To Screen"
        Me.cmbgoto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbgoto.FormattingEnabled = True
        Me.cmbgoto.Location = New System.Drawing.Point(396, 4)
        Me.cmbgoto.Name = "cmbgoto"
        Me.cmbgoto.Size = New System.Drawing.Size(800, 27)
        Me.cmbgoto.TabIndex = 0
        '
        'MyPrintDialog
        '
        Me.MyPrintDialog.UseEXDialog = True
        '
        'MyPictureBox
        '
        Me.MyPictureBox.Location = New System.Drawing.Point(133, 147)
        Me.MyPictureBox.Name = "MyPictureBox"
        Me.MyPictureBox.Size = New System.Drawing.Size(36, 24)
        Me.MyPictureBox.TabIndex = 10007
        Me.MyPictureBox.TabStop = False
        Me.MyPictureBox.Visible = False
        '
        'PrintForm1
        '
        Me.PrintForm1.Form = Me
        Me.PrintForm1.PrintAction = System.Drawing.Printing.PrintAction.PrintToPrinter
        Me.PrintForm1.PrinterSettings = CType(resources.GetObject("PrintForm1.PrinterSettings"), System.Drawing.Printing.PrinterSettings)
        Me.PrintForm1.PrintFileName = Nothing
        '
        'Panel1
        '
        Me.Panel1.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.cmdcancel)
        Me.Panel1.Controls.Add(Me.lblgoto)
        Me.Panel1.Controls.Add(Me.cmdnext)
        Me.Panel1.Controls.Add(Me.cmdback)
        Me.Panel1.Controls.Add(Me.cmdOK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0, 0, 0, 50)
        Me.Panel1.MinimumSize = New System.Drawing.Size(0, 70)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(0, 0, 0, 50)
        Me.Panel1.Size = New System.Drawing.Size(921, 70)
        Me.Panel1.TabIndex = 5000
        '
        'cmdcancel
        '
        Me.cmdcancel.AccessibleName = "Exit with no validations"
        Me.cmdcancel.BackColor = System.Drawing.Color.Transparent
        Me.cmdcancel.FlatAppearance.BorderSize = 0
        Me.cmdcancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cmdcancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cmdcancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdcancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdcancel.ForeColor = System.Drawing.Color.Black
        Me.cmdcancel.Image = My.Resources.Resources.not_validated20px
        Me.cmdcancel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdcancel.Location = New System.Drawing.Point(256, 1)
        Me.cmdcancel.Name = "cmdcancel"
        Me.cmdcancel.Size = New System.Drawing.Size(80, 53)
        Me.cmdcancel.TabIndex = 9999
        Me.cmdcancel.Text = "Exit (No Validate)"
        Me.cmdcancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdcancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdcancel.UseVisualStyleBackColor = False
        '
        'lblgoto
        '
        Me.lblgoto.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.lblgoto.AutoSize = True
        Me.lblgoto.BackColor = System.Drawing.Color.Transparent
        Me.lblgoto.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblgoto.ForeColor = System.Drawing.Color.Black
        Me.lblgoto.Location = New System.Drawing.Point(344, 7)
        Me.lblgoto.Name = "lblgoto"
        Me.lblgoto.Size = New System.Drawing.Size(75, 24)
        Me.lblgoto.TabIndex = 10000
        Me.lblgoto.Text = "Go To:"
        '
        'cmdnext
        '
        Me.cmdnext.AccessibleName = "Go to Next Screen"
        Me.cmdnext.BackColor = System.Drawing.Color.Transparent
        Me.cmdnext.FlatAppearance.BorderSize = 0
        Me.cmdnext.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cmdnext.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cmdnext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdnext.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdnext.ForeColor = System.Drawing.Color.Black
        Me.cmdnext.Image = My.Resources.Resources.bluenext30px
        Me.cmdnext.Location = New System.Drawing.Point(87, 1)
        Me.cmdnext.Name = "cmdnext"
        Me.cmdnext.Size = New System.Drawing.Size(80, 53)
        Me.cmdnext.TabIndex = 9997
        Me.cmdnext.Text = "Next"
        Me.cmdnext.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdnext.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdnext.UseVisualStyleBackColor = False
        '
        'cmdback
        '
        Me.cmdback.AccessibleName = "Go to Previous Screen"
        Me.cmdback.BackColor = System.Drawing.Color.Transparent
        Me.cmdback.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdback.FlatAppearance.BorderSize = 0
        Me.cmdback.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cmdback.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cmdback.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdback.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdback.ForeColor = System.Drawing.Color.Black
        Me.cmdback.Image = My.Resources.Resources.blueprevious30px
        Me.cmdback.Location = New System.Drawing.Point(7, 1)
        Me.cmdback.Name = "cmdback"
        Me.cmdback.Size = New System.Drawing.Size(80, 53)
        Me.cmdback.TabIndex = 9996
        Me.cmdback.Text = "Previous"
        Me.cmdback.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdback.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdback.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.AccessibleName = "Exit with Validations"
        Me.cmdOK.BackColor = System.Drawing.Color.Transparent
        Me.cmdOK.FlatAppearance.BorderSize = 0
        Me.cmdOK.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cmdOK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.Color.Black
        Me.cmdOK.Image = My.Resources.Resources.HPMSGreen_ExitValidate20
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdOK.Location = New System.Drawing.Point(167, 1)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(83, 53)
        Me.cmdOK.TabIndex = 9998
        Me.cmdOK.Text = "Exit (Validate)"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = -1
        Me.MenuItem6.Text = ""
        '
        'frmdataentry
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(921, 276)
        Me.Controls.Add(Me.MyPictureBox)
        Me.Controls.Add(Me.cmbgoto)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.Menu = Me.MainMenu1
        Me.Name = "frmdataentry"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Data Entry Form"

        Me.ContextMenu1.ResumeLayout(False)
        CType(Me.MyPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuexit As System.Windows.Forms.MenuItem
    Friend WithEvents cmbgoto As System.Windows.Forms.ComboBox
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStepUp As System.Windows.Forms.MenuItem
    Friend WithEvents MyPrintDocument As System.Drawing.Printing.PrintDocument
    Friend WithEvents MyPrintDialog As System.Windows.Forms.PrintDialog
    Friend WithEvents MyPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents mnuback As System.Windows.Forms.MenuItem
    Friend WithEvents mnunext As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuhelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnucategoryhelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnugeneralhelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuabout As System.Windows.Forms.MenuItem
    Friend WithEvents PrintForm1 As Microsoft.VisualBasic.PowerPacks.Printing.PrintForm
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents cmdcancel As System.Windows.Forms.Button
    Friend WithEvents lblgoto As System.Windows.Forms.Label
    Public WithEvents cmdnext As System.Windows.Forms.Button
    Public WithEvents cmdback As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents mnuVBIDPacks As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCopyVBID As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
End Class
