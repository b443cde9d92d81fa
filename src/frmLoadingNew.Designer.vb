<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoadingNew
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLoadingNew))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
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
        Me.mnupause = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.mnuStepUp = New System.Windows.Forms.MenuItem
        Me.mnuTiers4 = New System.Windows.Forms.MenuItem
        Me.mnuCopyFrom = New System.Windows.Forms.MenuItem
        Me.mnuPreICL = New System.Windows.Forms.MenuItem
        Me.mnuGap = New System.Windows.Forms.MenuItem
        Me.mnuPostOOP = New System.Windows.Forms.MenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.mnuhelp, Me.mnupause, Me.MenuItem5, Me.mnuTiers4})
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
        Me.MenuItem2.Text = "&Print"
        '
        'mnuback
        '
        Me.mnuback.Index = 1
        Me.mnuback.Text = "Previous Screen (Page &Up)"
        '
        'mnunext
        '
        Me.mnunext.Index = 2
        Me.mnunext.Text = "Next Screen (Page &Down)"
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
        Me.mnuexit.Text = "Exit (&No Validate)"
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
        'mnupause
        '
        Me.mnupause.Index = 2
        Me.mnupause.Text = "&Pause"
        Me.mnupause.Visible = False
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 3
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem6, Me.MenuItem7, Me.MenuItem8, Me.mnuStepUp})
        Me.MenuItem5.Text = "&Opt Sup Packages"
        Me.MenuItem5.Visible = False
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 0
        Me.MenuItem6.Text = "&Add Opt Sup Package"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 1
        Me.MenuItem7.Text = "&Delete Opt Sup Package"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 2
        Me.MenuItem8.Text = "-"
        '
        'mnuStepUp
        '
        Me.mnuStepUp.Index = 3
        Me.mnuStepUp.Text = "&Step Up - Copy from Section B"
        '
        'mnuTiers4
        '
        Me.mnuTiers4.Index = 4
        Me.mnuTiers4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCopyFrom})
        Me.mnuTiers4.Text = "&Tier Labels"
        Me.mnuTiers4.Visible = False
        '
        'mnuCopyFrom
        '
        Me.mnuCopyFrom.Index = 0
        Me.mnuCopyFrom.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPreICL, Me.mnuGap, Me.mnuPostOOP})
        Me.mnuCopyFrom.Text = "&Copy From"
        '
        'mnuPreICL
        '
        Me.mnuPreICL.Index = 0
        Me.mnuPreICL.Text = "Pre-&ICL"
        '
        'mnuGap
        '
        Me.mnuGap.Index = 1
        Me.mnuGap.Text = "&Gap"
        '
        'mnuPostOOP
        '
        Me.mnuPostOOP.Index = 2
        Me.mnuPostOOP.Text = "Post-&OOP"
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0, 0, 0, 50)
        Me.Panel1.MinimumSize = New System.Drawing.Size(0, 70)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(0, 0, 0, 50)
        Me.Panel1.Size = New System.Drawing.Size(804, 70)
        Me.Panel1.TabIndex = 10010
        '
        'frmLoadingNew
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(804, 276)
        Me.Controls.Add(Me.Panel1)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmLoadingNew"
        Me.Text = "Loading..."
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuback As System.Windows.Forms.MenuItem
    Friend WithEvents mnunext As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuexitvalidate As System.Windows.Forms.MenuItem
    Friend WithEvents mnuexit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuhelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnucategoryhelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnugeneralhelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuabout As System.Windows.Forms.MenuItem
    Friend WithEvents mnupause As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStepUp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTiers4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCopyFrom As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPreICL As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGap As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPostOOP As System.Windows.Forms.MenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
