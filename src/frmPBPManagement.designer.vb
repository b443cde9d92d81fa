Partial Class frmPBPManagement
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPBPManagement))
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.mnuFile = New System.Windows.Forms.MenuItem()
        Me.mnuCopyPlan = New System.Windows.Forms.MenuItem()
        Me.mnuCopyPlanPriorYear = New System.Windows.Forms.MenuItem()
        Me.mnuImportExport = New System.Windows.Forms.MenuItem()
        Me.mnuDataReport = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuPatchHistoryReport = New System.Windows.Forms.MenuItem()
        Me.mnuReports = New System.Windows.Forms.MenuItem()
        Me.MenuItem19 = New System.Windows.Forms.MenuItem()
        Me.mnuUpdatePlan = New System.Windows.Forms.MenuItem()
        Me.mnuUpload = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.mnuPlanStatus = New System.Windows.Forms.MenuItem()
        Me.mnuUsers = New System.Windows.Forms.MenuItem()
        Me.mnuAction = New System.Windows.Forms.MenuItem()
        Me.mnuPaths = New System.Windows.Forms.MenuItem()
        Me.mnuOptions = New System.Windows.Forms.MenuItem()
        Me.mnuPreferences = New System.Windows.Forms.MenuItem()
        Me.mnuContacts = New System.Windows.Forms.MenuItem()
        Me.mnuGeneralHelp = New System.Windows.Forms.MenuItem()
        Me.mnuGlossary = New System.Windows.Forms.MenuItem()
        Me.mnuSBXwalk = New System.Windows.Forms.MenuItem()
        Me.MenuItem15 = New System.Windows.Forms.MenuItem()
        Me.mnuAbout = New System.Windows.Forms.MenuItem()
        Me.mnuHelp = New System.Windows.Forms.MenuItem()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.PrintForm1 = New Microsoft.VisualBasic.PowerPacks.Printing.PrintForm(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.AssignToToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlanContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.PBPStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.MenuItem11 = New System.Windows.Forms.MenuItem()
        Me.MenuItem12 = New System.Windows.Forms.MenuItem()
        Me.MenuItem13 = New System.Windows.Forms.MenuItem()
        Me.MenuItem14 = New System.Windows.Forms.MenuItem()
        Me.MenuItem16 = New System.Windows.Forms.MenuItem()
        Me.MenuItem17 = New System.Windows.Forms.MenuItem()
        Me.MenuItem18 = New System.Windows.Forms.MenuItem()
        Me.MenuItem20 = New System.Windows.Forms.MenuItem()
        Me.MenuItem21 = New System.Windows.Forms.MenuItem()
        Me.MenuItem22 = New System.Windows.Forms.MenuItem()
        Me.MenuItem23 = New System.Windows.Forms.MenuItem()
        Me.MenuItem24 = New System.Windows.Forms.MenuItem()
        Me.MenuItem25 = New System.Windows.Forms.MenuItem()
        Me.MenuItem26 = New System.Windows.Forms.MenuItem()
        Me.MenuItem27 = New System.Windows.Forms.MenuItem()
        Me.MenuItem28 = New System.Windows.Forms.MenuItem()
        Me.MenuItem29 = New System.Windows.Forms.MenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem30 = New System.Windows.Forms.MenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MainMenu2 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem31 = New System.Windows.Forms.MenuItem()
        Me.MenuItem32 = New System.Windows.Forms.MenuItem()
        Me.MenuItem33 = New System.Windows.Forms.MenuItem()
        Me.PrintForm2 = New Microsoft.VisualBasic.PowerPacks.Printing.PrintForm(Me.components)
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.MenuItem34 = New System.Windows.Forms.MenuItem()
        Me.MenuItem35 = New System.Windows.Forms.MenuItem()
        Me.MenuItem36 = New System.Windows.Forms.MenuItem()
        Me.MenuItem37 = New System.Windows.Forms.MenuItem()
        Me.MenuItem38 = New System.Windows.Forms.MenuItem()
        Me.MenuItem39 = New System.Windows.Forms.MenuItem()
        Me.MenuItem40 = New System.Windows.Forms.MenuItem()
        Me.MenuItem41 = New System.Windows.Forms.MenuItem()
        Me.MenuItem42 = New System.Windows.Forms.MenuItem()
        Me.MenuItem43 = New System.Windows.Forms.MenuItem()
        Me.MenuItem44 = New System.Windows.Forms.MenuItem()
        Me.MenuItem45 = New System.Windows.Forms.MenuItem()
        Me.MenuItem46 = New System.Windows.Forms.MenuItem()
        Me.MenuItem47 = New System.Windows.Forms.MenuItem()
        Me.MenuItem48 = New System.Windows.Forms.MenuItem()
        Me.MenuItem49 = New System.Windows.Forms.MenuItem()
        Me.MenuItem50 = New System.Windows.Forms.MenuItem()
        Me.MenuItem51 = New System.Windows.Forms.MenuItem()
        Me.MenuItem52 = New System.Windows.Forms.MenuItem()
        Me.MenuItem53 = New System.Windows.Forms.MenuItem()
        Me.MenuItem54 = New System.Windows.Forms.MenuItem()
        Me.MenuItem55 = New System.Windows.Forms.MenuItem()
        Me.MenuItem56 = New System.Windows.Forms.MenuItem()
        Me.MenuItem57 = New System.Windows.Forms.MenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem58 = New System.Windows.Forms.MenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ServiceCategoryDataGridView = New System.Windows.Forms.DataGridView()
        Me.ServiceCategory = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Status = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MainMenu3 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem59 = New System.Windows.Forms.MenuItem()
        Me.MenuItem60 = New System.Windows.Forms.MenuItem()
        Me.MenuItem61 = New System.Windows.Forms.MenuItem()
        Me.PrintForm3 = New Microsoft.VisualBasic.PowerPacks.Printing.PrintForm(Me.components)
        Me.BackgroundWorker3 = New System.ComponentModel.BackgroundWorker()
        Me.RxEditButton = New System.Windows.Forms.Button()
        Me.DEditButton = New System.Windows.Forms.Button()
        Me.Step1GroupBox = New System.Windows.Forms.Panel()
        Me.cbContract = New System.Windows.Forms.ComboBox()
        Me.Step1Label = New System.Windows.Forms.Label()
        Me.Step5GroupBox = New System.Windows.Forms.Panel()
        Me.Step5Label = New System.Windows.Forms.Label()
        Me.User = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PlanStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Step6GroupBox1 = New System.Windows.Forms.Panel()
        Me.Step6Label = New System.Windows.Forms.Label()
        Me.IsOpen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Step7GroupBox = New System.Windows.Forms.Panel()
        Me.UploadButton = New System.Windows.Forms.Button()
        Me.SegmentNum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Step3GroupBox1 = New System.Windows.Forms.Panel()
        Me.Step3Label = New System.Windows.Forms.Label()
        Me.Step4GroupBox = New System.Windows.Forms.Panel()
        Me.Step4Label = New System.Windows.Forms.Label()
        Me.CEditButton = New System.Windows.Forms.Button()
        Me.Step2GroupBox = New System.Windows.Forms.Panel()
        Me.Step2Label = New System.Windows.Forms.Label()
        Me.PlanDataGridView = New System.Windows.Forms.DataGridView()
        Me.PlanID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PlanName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStrip1 = New System.Windows.Forms.Panel()
        Me.ExitButton = New System.Windows.Forms.Button()
        Me.PlanCopyButton = New System.Windows.Forms.Button()
        Me.PlanStatusToolStripButton1 = New System.Windows.Forms.Button()
        Me.DataReportButton = New System.Windows.Forms.Button()
        Me.UserMaintenanceToolStripButton1 = New System.Windows.Forms.Button()
        Me.PlanContextMenuStrip.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.ServiceCategoryDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.Step1GroupBox.SuspendLayout()
        Me.Step5GroupBox.SuspendLayout()
        Me.Step6GroupBox1.SuspendLayout()
        Me.Step7GroupBox.SuspendLayout()
        Me.Step3GroupBox1.SuspendLayout()
        Me.Step4GroupBox.SuspendLayout()
        Me.Step2GroupBox.SuspendLayout()
        CType(Me.PlanDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuExit
        '
        Me.mnuExit.Index = 0
        Me.mnuExit.Text = "E&xit"
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuExit})
        Me.mnuFile.Text = "&File"
        '
        'mnuCopyPlan
        '
        Me.mnuCopyPlan.Index = 0
        Me.mnuCopyPlan.Text = "&Copy Plan"
        '
        'mnuCopyPlanPriorYear
        '
        Me.mnuCopyPlanPriorYear.Index = 1
        Me.mnuCopyPlanPriorYear.Text = "Copy Plan (from Previous &Year)"
        '
        'mnuImportExport
        '
        Me.mnuImportExport.Index = 2
        Me.mnuImportExport.Text = "&Import/Export"
        '
        'mnuDataReport
        '
        Me.mnuDataReport.Index = 0
        Me.mnuDataReport.Text = "&Data/History Report"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        Me.MenuItem1.Text = "&PBP XML Report"
        '
        'mnuPatchHistoryReport
        '
        Me.mnuPatchHistoryReport.Index = 2
        Me.mnuPatchHistoryReport.Text = "Patch &History Report"
        '
        'mnuReports
        '
        Me.mnuReports.Index = 3
        Me.mnuReports.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuDataReport, Me.MenuItem1, Me.mnuPatchHistoryReport})
        Me.mnuReports.Text = "&Reports"
        '
        'MenuItem19
        '
        Me.MenuItem19.Index = 4
        Me.MenuItem19.Text = "-"
        '
        'mnuUpdatePlan
        '
        Me.mnuUpdatePlan.Index = 5
        Me.mnuUpdatePlan.Text = "Up&date Plan Information"
        '
        'mnuUpload
        '
        Me.mnuUpload.Index = 6
        Me.mnuUpload.Text = "&Upload"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 7
        Me.MenuItem10.Text = "-"
        '
        'mnuPlanStatus
        '
        Me.mnuPlanStatus.Index = 8
        Me.mnuPlanStatus.Text = "&Plan Maintenance"
        '
        'mnuUsers
        '
        Me.mnuUsers.Index = 9
        Me.mnuUsers.Text = "User &Maintenance"
        '
        'mnuAction
        '
        Me.mnuAction.Index = 1
        Me.mnuAction.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCopyPlan, Me.mnuCopyPlanPriorYear, Me.mnuImportExport, Me.mnuReports, Me.MenuItem19, Me.mnuUpdatePlan, Me.mnuUpload, Me.MenuItem10, Me.mnuPlanStatus, Me.mnuUsers})
        Me.mnuAction.Text = "&Actions"
        '
        'mnuPaths
        '
        Me.mnuPaths.Index = 0
        Me.mnuPaths.Text = "&Paths"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 1
        Me.mnuOptions.Text = "&Options"
        '
        'mnuPreferences
        '
        Me.mnuPreferences.Index = 2
        Me.mnuPreferences.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPaths, Me.mnuOptions})
        Me.mnuPreferences.Text = "&Preferences"
        '
        'mnuContacts
        '
        Me.mnuContacts.Index = 0
        Me.mnuContacts.Text = "&Contact Information"
        '
        'mnuGeneralHelp
        '
        Me.mnuGeneralHelp.Index = 1
        Me.mnuGeneralHelp.Text = "&General Help"
        '
        'mnuGlossary
        '
        Me.mnuGlossary.Index = 2
        Me.mnuGlossary.Text = "Glossary of &Terms"
        '
        'mnuSBXwalk
        '
        Me.mnuSBXwalk.Index = 3
        Me.mnuSBXwalk.Text = "&SB Crosswalk"
        Me.mnuSBXwalk.Visible = False
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 4
        Me.MenuItem15.Text = "-"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 5
        Me.mnuAbout.Text = "&About"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 3
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuContacts, Me.mnuGeneralHelp, Me.mnuGlossary, Me.mnuSBXwalk, Me.MenuItem15, Me.mnuAbout})
        Me.mnuHelp.Text = "&Help"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuAction, Me.mnuPreferences, Me.mnuHelp})
        '
        'PrintForm1
        '
        Me.PrintForm1.Form = Me
        Me.PrintForm1.PrintAction = System.Drawing.Printing.PrintAction.PrintToPreview
        Me.PrintForm1.PrinterSettings = CType(resources.GetObject("PrintForm1.PrinterSettings"), System.Drawing.Printing.PrinterSettings)
        Me.PrintForm1.PrintFileName = Nothing
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'AssignToToolStripMenuItem
        '
        Me.AssignToToolStripMenuItem.Name = "AssignToToolStripMenuItem"
        Me.AssignToToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.AssignToToolStripMenuItem.Text = "Assign To..."
        '
        'ResetToolStripMenuItem
        '
        Me.ResetToolStripMenuItem.Name = "ResetToolStripMenuItem"
        Me.ResetToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.ResetToolStripMenuItem.Text = "Reset Open Flag"
        '
        'PlanContextMenuStrip
        '
        Me.PlanContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AssignToToolStripMenuItem, Me.ResetToolStripMenuItem})
        Me.PlanContextMenuStrip.Name = "PlanContextMenuStrip"
        Me.PlanContextMenuStrip.Size = New System.Drawing.Size(160, 48)
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(39, 17)
        Me.ToolStripStatusLabel1.Text = "Ready"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 16)
        Me.ToolStripProgressBar1.Visible = False
        '
        'PBPStatusLabel
        '
        Me.PBPStatusLabel.Name = "PBPStatusLabel"
        Me.PBPStatusLabel.Size = New System.Drawing.Size(0, 17)
        '
        'StatusStrip1
        '
        Me.StatusStrip1.BackColor = System.Drawing.Color.Transparent
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1, Me.PBPStatusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 565)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StatusStrip1.Size = New System.Drawing.Size(766, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.Text = "&Options"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 2
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem5, Me.MenuItem3})
        Me.MenuItem4.Text = "&Preferences"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 0
        Me.MenuItem5.Text = "&Paths"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 0
        Me.MenuItem6.Text = "&Contact Information"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 3
        Me.MenuItem7.Text = "&SB Crosswalk"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 1
        Me.MenuItem8.Text = "&General Help"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 1
        Me.MenuItem9.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem11, Me.MenuItem12, Me.MenuItem13, Me.MenuItem14, Me.MenuItem22, Me.MenuItem23, Me.MenuItem24, Me.MenuItem25, Me.MenuItem26, Me.MenuItem27})
        Me.MenuItem9.Text = "&Actions"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 0
        Me.MenuItem11.Text = "&Copy Plan"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 1
        Me.MenuItem12.Text = "Copy Plan (from Previous &Year)"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 2
        Me.MenuItem13.Text = "&Import/Export"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 3
        Me.MenuItem14.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem16, Me.MenuItem17, Me.MenuItem18, Me.MenuItem20, Me.MenuItem21})
        Me.MenuItem14.Text = "&Reports"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 0
        Me.MenuItem16.Text = "&Data/History Report"
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = 1
        Me.MenuItem17.Text = "&Summary of Benefits Report"
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 2
        Me.MenuItem18.Text = "&PBP XML Report"
        '
        'MenuItem20
        '
        Me.MenuItem20.Index = 3
        Me.MenuItem20.Text = "S&B XML Report"
        Me.MenuItem20.Visible = False
        '
        'MenuItem21
        '
        Me.MenuItem21.Index = 4
        Me.MenuItem21.Text = "Patch &History Report"
        '
        'MenuItem22
        '
        Me.MenuItem22.Index = 4
        Me.MenuItem22.Text = "-"
        '
        'MenuItem23
        '
        Me.MenuItem23.Index = 5
        Me.MenuItem23.Text = "Up&date Plan Information"
        '
        'MenuItem24
        '
        Me.MenuItem24.Index = 6
        Me.MenuItem24.Text = "&Upload"
        '
        'MenuItem25
        '
        Me.MenuItem25.Index = 7
        Me.MenuItem25.Text = "-"
        '
        'MenuItem26
        '
        Me.MenuItem26.Index = 8
        Me.MenuItem26.Text = "&Plan Maintenance"
        '
        'MenuItem27
        '
        Me.MenuItem27.Index = 9
        Me.MenuItem27.Text = "User &Maintenance"
        '
        'MenuItem28
        '
        Me.MenuItem28.Index = 2
        Me.MenuItem28.Text = "Glossary of &Terms"
        '
        'MenuItem29
        '
        Me.MenuItem29.Index = 4
        Me.MenuItem29.Text = "-"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(159, 22)
        Me.ToolStripMenuItem1.Text = "Assign To..."
        '
        'MenuItem30
        '
        Me.MenuItem30.Index = 5
        Me.MenuItem30.Text = "&About"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(159, 22)
        Me.ToolStripMenuItem2.Text = "Reset Open Flag"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.BackColor = System.Drawing.Color.White
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2})
        Me.ContextMenuStrip1.Name = "PlanContextMenuStrip"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(160, 48)
        '
        'MainMenu2
        '
        Me.MainMenu2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem31, Me.MenuItem9, Me.MenuItem4, Me.MenuItem33})
        '
        'MenuItem31
        '
        Me.MenuItem31.Index = 0
        Me.MenuItem31.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem32})
        Me.MenuItem31.Text = "&File"
        '
        'MenuItem32
        '
        Me.MenuItem32.Index = 0
        Me.MenuItem32.Text = "E&xit"
        '
        'MenuItem33
        '
        Me.MenuItem33.Index = 3
        Me.MenuItem33.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem6, Me.MenuItem8, Me.MenuItem28, Me.MenuItem7, Me.MenuItem29, Me.MenuItem30})
        Me.MenuItem33.Text = "&Help"
        '
        'PrintForm2
        '
        Me.PrintForm2.Form = Me
        Me.PrintForm2.PrintAction = System.Drawing.Printing.PrintAction.PrintToPreview
        Me.PrintForm2.PrinterSettings = CType(resources.GetObject("PrintForm2.PrinterSettings"), System.Drawing.Printing.PrinterSettings)
        Me.PrintForm2.PrintFileName = Nothing
        '
        'BackgroundWorker2
        '
        Me.BackgroundWorker2.WorkerReportsProgress = True
        Me.BackgroundWorker2.WorkerSupportsCancellation = True
        '
        'MenuItem34
        '
        Me.MenuItem34.Index = 1
        Me.MenuItem34.Text = "&Options"
        '
        'MenuItem35
        '
        Me.MenuItem35.Index = 2
        Me.MenuItem35.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem36, Me.MenuItem34})
        Me.MenuItem35.Text = "&Preferences"
        '
        'MenuItem36
        '
        Me.MenuItem36.Index = 0
        Me.MenuItem36.Text = "&Paths"
        '
        'MenuItem37
        '
        Me.MenuItem37.Index = 0
        Me.MenuItem37.Text = "&Contact Information"
        '
        'MenuItem38
        '
        Me.MenuItem38.Index = 3
        Me.MenuItem38.Text = "&SB Crosswalk"
        '
        'MenuItem39
        '
        Me.MenuItem39.Index = 1
        Me.MenuItem39.Text = "&General Help"
        '
        'MenuItem40
        '
        Me.MenuItem40.Index = 1
        Me.MenuItem40.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem41, Me.MenuItem42, Me.MenuItem43, Me.MenuItem44, Me.MenuItem50, Me.MenuItem51, Me.MenuItem52, Me.MenuItem53, Me.MenuItem54, Me.MenuItem55})
        Me.MenuItem40.Text = "&Actions"
        '
        'MenuItem41
        '
        Me.MenuItem41.Index = 0
        Me.MenuItem41.Text = "&Copy Plan"
        '
        'MenuItem42
        '
        Me.MenuItem42.Index = 1
        Me.MenuItem42.Text = "Copy Plan (from Previous &Year)"
        '
        'MenuItem43
        '
        Me.MenuItem43.Index = 2
        Me.MenuItem43.Text = "&Import/Export"
        '
        'MenuItem44
        '
        Me.MenuItem44.Index = 3
        Me.MenuItem44.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem45, Me.MenuItem46, Me.MenuItem47, Me.MenuItem48, Me.MenuItem49})
        Me.MenuItem44.Text = "&Reports"
        '
        'MenuItem45
        '
        Me.MenuItem45.Index = 0
        Me.MenuItem45.Text = "&Data/History Report"
        '
        'MenuItem46
        '
        Me.MenuItem46.Index = 1
        Me.MenuItem46.Text = "&Summary of Benefits Report"
        '
        'MenuItem47
        '
        Me.MenuItem47.Index = 2
        Me.MenuItem47.Text = "&PBP XML Report"
        '
        'MenuItem48
        '
        Me.MenuItem48.Index = 3
        Me.MenuItem48.Text = "S&B XML Report"
        Me.MenuItem48.Visible = False
        '
        'MenuItem49
        '
        Me.MenuItem49.Index = 4
        Me.MenuItem49.Text = "Patch &History Report"
        '
        'MenuItem50
        '
        Me.MenuItem50.Index = 4
        Me.MenuItem50.Text = "-"
        '
        'MenuItem51
        '
        Me.MenuItem51.Index = 5
        Me.MenuItem51.Text = "Up&date Plan Information"
        '
        'MenuItem52
        '
        Me.MenuItem52.Index = 6
        Me.MenuItem52.Text = "&Upload"
        '
        'MenuItem53
        '
        Me.MenuItem53.Index = 7
        Me.MenuItem53.Text = "-"
        '
        'MenuItem54
        '
        Me.MenuItem54.Index = 8
        Me.MenuItem54.Text = "&Plan Maintenance"
        '
        'MenuItem55
        '
        Me.MenuItem55.Index = 9
        Me.MenuItem55.Text = "User &Maintenance"
        '
        'MenuItem56
        '
        Me.MenuItem56.Index = 2
        Me.MenuItem56.Text = "Glossary of &Terms"
        '
        'MenuItem57
        '
        Me.MenuItem57.Index = 4
        Me.MenuItem57.Text = "-"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(159, 22)
        Me.ToolStripMenuItem3.Text = "Assign To..."
        '
        'MenuItem58
        '
        Me.MenuItem58.Index = 5
        Me.MenuItem58.Text = "&About"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(159, 22)
        Me.ToolStripMenuItem4.Text = "Reset Open Flag"
        '
        'ServiceCategoryDataGridView
        '
        Me.ServiceCategoryDataGridView.AccessibleName = "Scroll up or down to select section B service category and then Press TAB button:"
        Me.ServiceCategoryDataGridView.AllowUserToAddRows = False
        Me.ServiceCategoryDataGridView.AllowUserToDeleteRows = False
        Me.ServiceCategoryDataGridView.AllowUserToResizeRows = False
        Me.ServiceCategoryDataGridView.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.ServiceCategoryDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ServiceCategoryDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ServiceCategory, Me.Status})
        Me.ServiceCategoryDataGridView.Location = New System.Drawing.Point(16, 19)
        Me.ServiceCategoryDataGridView.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ServiceCategoryDataGridView.MultiSelect = False
        Me.ServiceCategoryDataGridView.Name = "ServiceCategoryDataGridView"
        Me.ServiceCategoryDataGridView.ReadOnly = True
        Me.ServiceCategoryDataGridView.RowHeadersVisible = False
        Me.ServiceCategoryDataGridView.RowHeadersWidth = 4
        Me.ServiceCategoryDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.ServiceCategoryDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ServiceCategoryDataGridView.ShowCellErrors = False
        Me.ServiceCategoryDataGridView.ShowEditingIcon = False
        Me.ServiceCategoryDataGridView.ShowRowErrors = False
        Me.ServiceCategoryDataGridView.Size = New System.Drawing.Size(720, 130)
        Me.ServiceCategoryDataGridView.StandardTab = True
        Me.ServiceCategoryDataGridView.TabIndex = 0
        '
        'ServiceCategory
        '
        Me.ServiceCategory.HeaderText = "Service Category"
        Me.ServiceCategory.MaxInputLength = 200
        Me.ServiceCategory.Name = "ServiceCategory"
        Me.ServiceCategory.ReadOnly = True
        Me.ServiceCategory.Width = 448
        '
        'Status
        '
        Me.Status.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Status.HeaderText = "Status"
        Me.Status.MaxInputLength = 10
        Me.Status.Name = "Status"
        Me.Status.ReadOnly = True
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.BackColor = System.Drawing.Color.White
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripMenuItem4})
        Me.ContextMenuStrip2.Name = "PlanContextMenuStrip"
        Me.ContextMenuStrip2.Size = New System.Drawing.Size(160, 48)
        '
        'MainMenu3
        '
        Me.MainMenu3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem59, Me.MenuItem40, Me.MenuItem35, Me.MenuItem61})
        '
        'MenuItem59
        '
        Me.MenuItem59.Index = 0
        Me.MenuItem59.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem60})
        Me.MenuItem59.Text = "&File"
        '
        'MenuItem60
        '
        Me.MenuItem60.Index = 0
        Me.MenuItem60.Text = "E&xit"
        '
        'MenuItem61
        '
        Me.MenuItem61.Index = 3
        Me.MenuItem61.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem37, Me.MenuItem39, Me.MenuItem56, Me.MenuItem38, Me.MenuItem57, Me.MenuItem58})
        Me.MenuItem61.Text = "&Help"
        '
        'PrintForm3
        '
        Me.PrintForm3.Form = Me
        Me.PrintForm3.PrintAction = System.Drawing.Printing.PrintAction.PrintToPreview
        Me.PrintForm3.PrinterSettings = CType(resources.GetObject("PrintForm3.PrinterSettings"), System.Drawing.Printing.PrinterSettings)
        Me.PrintForm3.PrintFileName = Nothing
        '
        'BackgroundWorker3
        '
        Me.BackgroundWorker3.WorkerReportsProgress = True
        Me.BackgroundWorker3.WorkerSupportsCancellation = True
        '
        'RxEditButton
        '
        Me.RxEditButton.AccessibleName = "step6 Medicare RX Data Entry"
        Me.RxEditButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RxEditButton.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.RxEditButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RxEditButton.ForeColor = System.Drawing.Color.Black
        Me.RxEditButton.Location = New System.Drawing.Point(13, 29)
        Me.RxEditButton.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.RxEditButton.Name = "RxEditButton"
        Me.RxEditButton.Size = New System.Drawing.Size(220, 32)
        Me.RxEditButton.TabIndex = 0
        Me.RxEditButton.Text = "Section Rx - Incomplete"
        Me.RxEditButton.UseVisualStyleBackColor = False
        '
        'DEditButton
        '
        Me.DEditButton.AccessibleName = "step5 Section D data entry"
        Me.DEditButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DEditButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DEditButton.ForeColor = System.Drawing.Color.Black
        Me.DEditButton.Location = New System.Drawing.Point(7, 29)
        Me.DEditButton.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DEditButton.Name = "DEditButton"
        Me.DEditButton.Size = New System.Drawing.Size(224, 32)
        Me.DEditButton.TabIndex = 0
        Me.DEditButton.Text = "Section D - Incomplete"
        Me.DEditButton.UseVisualStyleBackColor = False
        '
        'Step1GroupBox
        '
        Me.Step1GroupBox.BackColor = System.Drawing.Color.Transparent
        Me.Step1GroupBox.Controls.Add(Me.cbContract)
        Me.Step1GroupBox.Controls.Add(Me.Step1Label)
        Me.Step1GroupBox.Location = New System.Drawing.Point(7, 98)
        Me.Step1GroupBox.Name = "Step1GroupBox"
        Me.Step1GroupBox.Size = New System.Drawing.Size(751, 49)
        Me.Step1GroupBox.TabIndex = 28
        '
        'cbContract
        '
        Me.cbContract.AccessibleDescription = ""
        Me.cbContract.AccessibleName = ""
        Me.cbContract.BackColor = System.Drawing.Color.White
        Me.cbContract.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbContract.FormattingEnabled = True
        Me.cbContract.Location = New System.Drawing.Point(17, 20)
        Me.cbContract.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cbContract.Name = "cbContract"
        Me.cbContract.Size = New System.Drawing.Size(720, 21)
        Me.cbContract.TabIndex = 0
        '
        'Step1Label
        '
        Me.Step1Label.AutoSize = True
        Me.Step1Label.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Step1Label.Location = New System.Drawing.Point(13, 2)
        Me.Step1Label.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Step1Label.Name = "Step1Label"
        Me.Step1Label.Size = New System.Drawing.Size(153, 15)
        Me.Step1Label.TabIndex = 13
        Me.Step1Label.Text = "Select a Contract Number"
        '
        'Step5GroupBox
        '
        Me.Step5GroupBox.BackColor = System.Drawing.Color.Transparent
        Me.Step5GroupBox.Controls.Add(Me.Step5Label)
        Me.Step5GroupBox.Controls.Add(Me.DEditButton)
        Me.Step5GroupBox.Location = New System.Drawing.Point(261, 462)
        Me.Step5GroupBox.Name = "Step5GroupBox"
        Me.Step5GroupBox.Size = New System.Drawing.Size(239, 67)
        Me.Step5GroupBox.TabIndex = 32
        '
        'Step5Label
        '
        Me.Step5Label.AutoSize = True
        Me.Step5Label.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Step5Label.Location = New System.Drawing.Point(4, 11)
        Me.Step5Label.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Step5Label.Name = "Step5Label"
        Me.Step5Label.Size = New System.Drawing.Size(231, 15)
        Me.Step5Label.TabIndex = 17
        Me.Step5Label.Text = "Plan-level costs and Optional Packages"
        '
        'User
        '
        Me.User.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.User.HeaderText = "User"
        Me.User.MaxInputLength = 10
        Me.User.Name = "User"
        Me.User.ReadOnly = True
        Me.User.Width = 54
        '
        'PlanStatus
        '
        Me.PlanStatus.HeaderText = "Status"
        Me.PlanStatus.MaxInputLength = 15
        Me.PlanStatus.Name = "PlanStatus"
        Me.PlanStatus.ReadOnly = True
        Me.PlanStatus.Width = 126
        '
        'Step6GroupBox1
        '
        Me.Step6GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.Step6GroupBox1.Controls.Add(Me.Step6Label)
        Me.Step6GroupBox1.Controls.Add(Me.RxEditButton)
        Me.Step6GroupBox1.Location = New System.Drawing.Point(500, 462)
        Me.Step6GroupBox1.Name = "Step6GroupBox1"
        Me.Step6GroupBox1.Size = New System.Drawing.Size(246, 67)
        Me.Step6GroupBox1.TabIndex = 33
        '
        'Step6Label
        '
        Me.Step6Label.AutoSize = True
        Me.Step6Label.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Step6Label.Location = New System.Drawing.Point(66, 11)
        Me.Step6Label.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Step6Label.Name = "Step6Label"
        Me.Step6Label.Size = New System.Drawing.Size(115, 15)
        Me.Step6Label.TabIndex = 18
        Me.Step6Label.Text = "Medicare Rx Drugs"
        '
        'IsOpen
        '
        Me.IsOpen.HeaderText = "Open"
        Me.IsOpen.MaxInputLength = 1
        Me.IsOpen.Name = "IsOpen"
        Me.IsOpen.ReadOnly = True
        Me.IsOpen.Width = 50
        '
        'Step7GroupBox
        '
        Me.Step7GroupBox.BackColor = System.Drawing.Color.Transparent
        Me.Step7GroupBox.Controls.Add(Me.UploadButton)
        Me.Step7GroupBox.Location = New System.Drawing.Point(261, 529)
        Me.Step7GroupBox.Name = "Step7GroupBox"
        Me.Step7GroupBox.Size = New System.Drawing.Size(240, 59)
        Me.Step7GroupBox.TabIndex = 34
        '
        'UploadButton
        '
        Me.UploadButton.AccessibleName = "step7 Upload Bid"
        Me.UploadButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UploadButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UploadButton.ForeColor = System.Drawing.Color.Black
        Me.UploadButton.Image = My.Resources.Resources.HPMSGreen_Upload20
        Me.UploadButton.Location = New System.Drawing.Point(8, 15)
        Me.UploadButton.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.UploadButton.Name = "UploadButton"
        Me.UploadButton.Padding = New System.Windows.Forms.Padding(50, 0, 0, 0)
        Me.UploadButton.Size = New System.Drawing.Size(224, 32)
        Me.UploadButton.TabIndex = 0
        Me.UploadButton.Text = "Upload"
        Me.UploadButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.UploadButton.UseVisualStyleBackColor = True
        '
        'SegmentNum
        '
        Me.SegmentNum.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.SegmentNum.HeaderText = "Segment"
        Me.SegmentNum.MaxInputLength = 3
        Me.SegmentNum.Name = "SegmentNum"
        Me.SegmentNum.ReadOnly = True
        Me.SegmentNum.Width = 74
        '
        'Step3GroupBox1
        '
        Me.Step3GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.Step3GroupBox1.Controls.Add(Me.ServiceCategoryDataGridView)
        Me.Step3GroupBox1.Controls.Add(Me.Step3Label)
        Me.Step3GroupBox1.Location = New System.Drawing.Point(7, 291)
        Me.Step3GroupBox1.Name = "Step3GroupBox1"
        Me.Step3GroupBox1.Size = New System.Drawing.Size(751, 157)
        Me.Step3GroupBox1.TabIndex = 30
        '
        'Step3Label
        '
        Me.Step3Label.AutoSize = True
        Me.Step3Label.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Step3Label.Location = New System.Drawing.Point(14, 1)
        Me.Step3Label.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Step3Label.Name = "Step3Label"
        Me.Step3Label.Size = New System.Drawing.Size(461, 15)
        Me.Step3Label.TabIndex = 15
        Me.Step3Label.Text = "Section B: Select a Service Category  (Double-click or press Space bar to select)"
        '
        'Step4GroupBox
        '
        Me.Step4GroupBox.BackColor = System.Drawing.Color.Transparent
        Me.Step4GroupBox.Controls.Add(Me.Step4Label)
        Me.Step4GroupBox.Controls.Add(Me.CEditButton)
        Me.Step4GroupBox.Location = New System.Drawing.Point(19, 462)
        Me.Step4GroupBox.Name = "Step4GroupBox"
        Me.Step4GroupBox.Size = New System.Drawing.Size(243, 67)
        Me.Step4GroupBox.TabIndex = 31
        '
        'Step4Label
        '
        Me.Step4Label.AutoSize = True
        Me.Step4Label.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Step4Label.Location = New System.Drawing.Point(77, 11)
        Me.Step4Label.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Step4Label.Name = "Step4Label"
        Me.Step4Label.Size = New System.Drawing.Size(88, 15)
        Me.Step4Label.TabIndex = 16
        Me.Step4Label.Text = "OON, POS, V/T"
        '
        'CEditButton
        '
        Me.CEditButton.AccessibleName = "step4 Section C Data entry"
        Me.CEditButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CEditButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CEditButton.ForeColor = System.Drawing.Color.Black
        Me.CEditButton.Location = New System.Drawing.Point(11, 29)
        Me.CEditButton.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.CEditButton.Name = "CEditButton"
        Me.CEditButton.Size = New System.Drawing.Size(220, 32)
        Me.CEditButton.TabIndex = 0
        Me.CEditButton.Text = "Section C - Incomplete"
        Me.CEditButton.UseVisualStyleBackColor = False
        '
        'Step2GroupBox
        '
        Me.Step2GroupBox.BackColor = System.Drawing.Color.Transparent
        Me.Step2GroupBox.Controls.Add(Me.Step2Label)
        Me.Step2GroupBox.Controls.Add(Me.PlanDataGridView)
        Me.Step2GroupBox.Location = New System.Drawing.Point(7, 151)
        Me.Step2GroupBox.Name = "Step2GroupBox"
        Me.Step2GroupBox.Size = New System.Drawing.Size(751, 132)
        Me.Step2GroupBox.TabIndex = 29
        '
        'Step2Label
        '
        Me.Step2Label.AutoSize = True
        Me.Step2Label.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Step2Label.Location = New System.Drawing.Point(13, 2)
        Me.Step2Label.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Step2Label.Name = "Step2Label"
        Me.Step2Label.Size = New System.Drawing.Size(389, 15)
        Me.Step2Label.TabIndex = 14
        Me.Step2Label.Text = "Section A: Select a Plan  (Double-click or press Space bar to select)"
        '
        'PlanDataGridView
        '
        Me.PlanDataGridView.AccessibleName = "Scroll up or down to select plan(s) and then Press TAB button:"
        Me.PlanDataGridView.AllowUserToAddRows = False
        Me.PlanDataGridView.AllowUserToDeleteRows = False
        Me.PlanDataGridView.AllowUserToResizeColumns = False
        Me.PlanDataGridView.AllowUserToResizeRows = False
        Me.PlanDataGridView.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.PlanDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.PlanDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PlanID, Me.PlanName, Me.SegmentNum, Me.User, Me.IsOpen, Me.PlanStatus})
        Me.PlanDataGridView.ContextMenuStrip = Me.ContextMenuStrip2
        Me.PlanDataGridView.Location = New System.Drawing.Point(17, 20)
        Me.PlanDataGridView.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.PlanDataGridView.MultiSelect = False
        Me.PlanDataGridView.Name = "PlanDataGridView"
        Me.PlanDataGridView.ReadOnly = True
        Me.PlanDataGridView.RowHeadersVisible = False
        Me.PlanDataGridView.RowHeadersWidth = 4
        Me.PlanDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.PlanDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PlanDataGridView.ShowCellErrors = False
        Me.PlanDataGridView.ShowEditingIcon = False
        Me.PlanDataGridView.ShowRowErrors = False
        Me.PlanDataGridView.Size = New System.Drawing.Size(720, 108)
        Me.PlanDataGridView.StandardTab = True
        Me.PlanDataGridView.TabIndex = 0
        '
        'PlanID
        '
        Me.PlanID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.PlanID.HeaderText = "Plan ID"
        Me.PlanID.MaxInputLength = 3
        Me.PlanID.Name = "PlanID"
        Me.PlanID.ReadOnly = True
        Me.PlanID.Width = 67
        '
        'PlanName
        '
        Me.PlanName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.PlanName.HeaderText = "Plan Name"
        Me.PlanName.MaxInputLength = 50
        Me.PlanName.Name = "PlanName"
        Me.PlanName.ReadOnly = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip1.BackgroundImage = My.Resources.Resources.backgroundtopper
        Me.ToolStrip1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ToolStrip1.Controls.Add(Me.ExitButton)
        Me.ToolStrip1.Controls.Add(Me.PlanCopyButton)
        Me.ToolStrip1.Controls.Add(Me.PlanStatusToolStripButton1)
        Me.ToolStrip1.Controls.Add(Me.DataReportButton)
        Me.ToolStrip1.Controls.Add(Me.UserMaintenanceToolStripButton1)
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(766, 88)
        Me.ToolStrip1.TabIndex = 35
        '
        'ExitButton
        '
        Me.ExitButton.BackColor = System.Drawing.Color.Transparent
        Me.ExitButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ExitButton.FlatAppearance.BorderSize = 0
        Me.ExitButton.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ExitButton.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ExitButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ExitButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExitButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExitButton.ForeColor = System.Drawing.Color.Black
        Me.ExitButton.Image = My.Resources.Resources.HPMSGreen_Exit40
        Me.ExitButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ExitButton.Location = New System.Drawing.Point(8, 0)
        Me.ExitButton.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ExitButton.Size = New System.Drawing.Size(118, 68)
        Me.ExitButton.TabIndex = 7
        Me.ExitButton.Text = "Exit PBP"
        Me.ExitButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ExitButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ExitButton.UseVisualStyleBackColor = False
        '
        'PlanCopyButton
        '
        Me.PlanCopyButton.BackColor = System.Drawing.Color.Transparent
        Me.PlanCopyButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PlanCopyButton.FlatAppearance.BorderSize = 0
        Me.PlanCopyButton.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PlanCopyButton.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PlanCopyButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PlanCopyButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PlanCopyButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PlanCopyButton.ForeColor = System.Drawing.Color.Black
        Me.PlanCopyButton.Image = My.Resources.Resources.HPMSGreen_copy40
        Me.PlanCopyButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.PlanCopyButton.Location = New System.Drawing.Point(160, 0)
        Me.PlanCopyButton.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.PlanCopyButton.Name = "PlanCopyButton"
        Me.PlanCopyButton.Size = New System.Drawing.Size(118, 68)
        Me.PlanCopyButton.TabIndex = 8
        Me.PlanCopyButton.Text = "Copy Plan"
        Me.PlanCopyButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PlanCopyButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.PlanCopyButton.UseVisualStyleBackColor = False
        '
        'PlanStatusToolStripButton1
        '
        Me.PlanStatusToolStripButton1.BackColor = System.Drawing.Color.Transparent
        Me.PlanStatusToolStripButton1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PlanStatusToolStripButton1.FlatAppearance.BorderSize = 0
        Me.PlanStatusToolStripButton1.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PlanStatusToolStripButton1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PlanStatusToolStripButton1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PlanStatusToolStripButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PlanStatusToolStripButton1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PlanStatusToolStripButton1.ForeColor = System.Drawing.Color.Black
        Me.PlanStatusToolStripButton1.Image = My.Resources.Resources.HMPSGreen_Maintenance40
        Me.PlanStatusToolStripButton1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.PlanStatusToolStripButton1.Location = New System.Drawing.Point(482, 0)
        Me.PlanStatusToolStripButton1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.PlanStatusToolStripButton1.Name = "PlanStatusToolStripButton1"
        Me.PlanStatusToolStripButton1.Size = New System.Drawing.Size(118, 68)
        Me.PlanStatusToolStripButton1.TabIndex = 11
        Me.PlanStatusToolStripButton1.Text = "Plan Maintenance"
        Me.PlanStatusToolStripButton1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PlanStatusToolStripButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.PlanStatusToolStripButton1.UseVisualStyleBackColor = False
        '
        'DataReportButton
        '
        Me.DataReportButton.BackColor = System.Drawing.Color.Transparent
        Me.DataReportButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.DataReportButton.FlatAppearance.BorderSize = 0
        Me.DataReportButton.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.DataReportButton.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.DataReportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.DataReportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DataReportButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataReportButton.ForeColor = System.Drawing.Color.Black
        Me.DataReportButton.Image = My.Resources.Resources.HPMSGreen_DataReports40
        Me.DataReportButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.DataReportButton.Location = New System.Drawing.Point(313, 0)
        Me.DataReportButton.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.DataReportButton.Name = "DataReportButton"
        Me.DataReportButton.Size = New System.Drawing.Size(118, 68)
        Me.DataReportButton.TabIndex = 9
        Me.DataReportButton.Text = "Data Reports"
        Me.DataReportButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.DataReportButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.DataReportButton.UseVisualStyleBackColor = False
        '
        'UserMaintenanceToolStripButton1
        '
        Me.UserMaintenanceToolStripButton1.BackColor = System.Drawing.Color.Transparent
        Me.UserMaintenanceToolStripButton1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.UserMaintenanceToolStripButton1.Cursor = System.Windows.Forms.Cursors.Default
        Me.UserMaintenanceToolStripButton1.FlatAppearance.BorderSize = 0
        Me.UserMaintenanceToolStripButton1.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UserMaintenanceToolStripButton1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UserMaintenanceToolStripButton1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UserMaintenanceToolStripButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UserMaintenanceToolStripButton1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserMaintenanceToolStripButton1.ForeColor = System.Drawing.Color.Black
        Me.UserMaintenanceToolStripButton1.Image = My.Resources.Resources.HPMSGreen_UserMaint40
        Me.UserMaintenanceToolStripButton1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.UserMaintenanceToolStripButton1.Location = New System.Drawing.Point(638, 0)
        Me.UserMaintenanceToolStripButton1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.UserMaintenanceToolStripButton1.Name = "UserMaintenanceToolStripButton1"
        Me.UserMaintenanceToolStripButton1.Size = New System.Drawing.Size(118, 68)
        Me.UserMaintenanceToolStripButton1.TabIndex = 12
        Me.UserMaintenanceToolStripButton1.Text = "User Maintenance"
        Me.UserMaintenanceToolStripButton1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.UserMaintenanceToolStripButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.UserMaintenanceToolStripButton1.UseVisualStyleBackColor = False
        '
        'frmPBPManagement
        '
        Me.AccessibleName = "PBP Management Screen"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(766, 587)
        Me.Controls.Add(Me.Step1GroupBox)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Step5GroupBox)
        Me.Controls.Add(Me.Step6GroupBox1)
        Me.Controls.Add(Me.Step7GroupBox)
        Me.Controls.Add(Me.Step3GroupBox1)
        Me.Controls.Add(Me.Step4GroupBox)
        Me.Controls.Add(Me.Step2GroupBox)
        Me.Controls.Add(Me.StatusStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "frmPBPManagement"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " PBP 2022 Management Screen"
        Me.PlanContextMenuStrip.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.ServiceCategoryDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.Step1GroupBox.ResumeLayout(False)
        Me.Step1GroupBox.PerformLayout()
        Me.Step5GroupBox.ResumeLayout(False)
        Me.Step5GroupBox.PerformLayout()
        Me.Step6GroupBox1.ResumeLayout(False)
        Me.Step6GroupBox1.PerformLayout()
        Me.Step7GroupBox.ResumeLayout(False)
        Me.Step3GroupBox1.ResumeLayout(False)
        Me.Step3GroupBox1.PerformLayout()
        Me.Step4GroupBox.ResumeLayout(False)
        Me.Step4GroupBox.PerformLayout()
        Me.Step2GroupBox.ResumeLayout(False)
        Me.Step2GroupBox.PerformLayout()
        CType(Me.PlanDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
