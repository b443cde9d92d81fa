Partial Class frmPBPManagement
    Inherits System.Windows.Forms.Form

    Friend WithEvents MenuItem30 As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu2 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem31 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem32 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem33 As System.Windows.Forms.MenuItem
    Friend WithEvents PrintForm2 As Microsoft.VisualBasic.PowerPacks.Printing.PrintForm
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker

#Region "STEP 1"
    '========================================
    '===========STEP 1 LAYOUT IN PANEL
    '========================================
    Friend WithEvents Step1GroupBox As System.Windows.Forms.Panel
    Friend WithEvents cbContract As System.Windows.Forms.ComboBox
    Friend WithEvents Step1Label As System.Windows.Forms.Label
#End Region

#Region "TOOLSTRIP Control Buttons"
    '========================================
    '===========CONTROL BUTTONS
    '========================================
    Friend WithEvents ToolStrip1 As System.Windows.Forms.Panel
    Friend WithEvents ExitButton As System.Windows.Forms.Button
    Friend WithEvents PlanCopyButton As System.Windows.Forms.Button
    Friend WithEvents PlanStatusToolStripButton1 As System.Windows.Forms.Button
    Friend WithEvents DataReportButton As System.Windows.Forms.Button
    Friend WithEvents UserMaintenanceToolStripButton1 As System.Windows.Forms.Button
#End Region

#Region "STEP 5"
    '========================================
    '===========STEP 5 LAYOUT IN PANEL
    '========================================
    Friend WithEvents Step5GroupBox As System.Windows.Forms.Panel
    Friend WithEvents Step5Label As System.Windows.Forms.Label
    Friend WithEvents DEditButton As System.Windows.Forms.Button
#End Region

#Region "STEP 6"
    '========================================
    '===========STEP 6 LAYOUT IN PANEL
    '========================================
    Friend WithEvents Step6GroupBox1 As System.Windows.Forms.Panel
    Friend WithEvents Step6Label As System.Windows.Forms.Label
    Friend WithEvents RxEditButton As System.Windows.Forms.Button
#End Region

#Region "STEP 7"
    '========================================
    '=========== STEP 7 LAYOUT IN PANEL
    '========================================
    Friend WithEvents Step7GroupBox As System.Windows.Forms.Panel
    Friend WithEvents UploadButton As System.Windows.Forms.Button
#End Region

#Region "STEP 3 SERVICE CATEGORIES / BENEFIT COPY"
    '========================================
    '========== STEP 3 LAYOUT IN PANEL
    '========================================
    Friend WithEvents Step3GroupBox1 As System.Windows.Forms.Panel
    Friend WithEvents ServiceCategoryDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents ServiceCategory As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Status As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Step3Label As System.Windows.Forms.Label
#End Region

#Region "STEP 4"
    '========================================
    '========== STEP 4 LAYOUT IN PANEL
    '========================================
    Friend WithEvents Step4GroupBox As System.Windows.Forms.Panel
    Friend WithEvents Step4Label As System.Windows.Forms.Label
    Friend WithEvents CEditButton As System.Windows.Forms.Button
#End Region

#Region "STEP 2"
    '========================================
    '========== STEP 2 LAYOUT IN PANEL
    '========================================
    Friend WithEvents Step2GroupBox As System.Windows.Forms.Panel
    Friend WithEvents Step2Label As System.Windows.Forms.Label
    Friend WithEvents PlanDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents PlanID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PlanName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SegmentNum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents User As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IsOpen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PlanStatus As System.Windows.Forms.DataGridViewTextBoxColumn
#End Region

    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem34 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem35 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem36 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem37 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem38 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem39 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem40 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem41 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem42 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem43 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem44 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem45 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem46 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem47 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem48 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem49 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem50 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem51 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem52 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem53 As System.Windows.Forms.MenuItem
End Class
