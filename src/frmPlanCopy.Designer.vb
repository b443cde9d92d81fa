<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlanCopy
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
        Me.gbStep1 = New System.Windows.Forms.GroupBox
        Me.lblTo = New System.Windows.Forms.Label
        Me.lstTo = New System.Windows.Forms.ListBox
        Me.lstFrom = New System.Windows.Forms.ListBox
        Me.gbStep2 = New System.Windows.Forms.GroupBox
        Me.CmdClearrAll = New System.Windows.Forms.Button
        Me.chkRx_VBID = New System.Windows.Forms.CheckBox
        Me.chkSectionRx = New System.Windows.Forms.CheckBox
        Me.chkSectionD = New System.Windows.Forms.CheckBox
        Me.chkSectionC_CSR = New System.Windows.Forms.CheckBox
        Me.chkSectionC_VT_FN = New System.Windows.Forms.CheckBox
        Me.chkSectionC_POS = New System.Windows.Forms.CheckBox
        Me.chkSectionC_VT_US = New System.Windows.Forms.CheckBox
        Me.chkSectionC_OON = New System.Windows.Forms.CheckBox
        Me.lblSectionC = New System.Windows.Forms.Label
        Me.btnSelectAll = New System.Windows.Forms.Button
        Me.lstBSubCat = New System.Windows.Forms.ListBox
        Me.chkSectionB = New System.Windows.Forms.CheckBox
        Me.chkSectionA = New System.Windows.Forms.CheckBox
        Me.gbStep4 = New System.Windows.Forms.GroupBox
        Me.btnCopyPlan = New System.Windows.Forms.Button
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        Me.btnClose = New System.Windows.Forms.Button
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.gbStep3 = New System.Windows.Forms.GroupBox
        Me.cbUsers = New System.Windows.Forms.ComboBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.rbTargetUser = New System.Windows.Forms.RadioButton
        Me.rbSourceUser = New System.Windows.Forms.RadioButton
        Me.rbSpecificUser = New System.Windows.Forms.RadioButton
        Me.gbStep1.SuspendLayout()
        Me.gbStep2.SuspendLayout()
        Me.gbStep4.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.gbStep3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbStep1
        '
        Me.gbStep1.Controls.Add(Me.lblTo)
        Me.gbStep1.Controls.Add(Me.lstTo)
        Me.gbStep1.Controls.Add(Me.lstFrom)
        Me.gbStep1.Location = New System.Drawing.Point(12, 12)
        Me.gbStep1.Name = "gbStep1"
        Me.gbStep1.Size = New System.Drawing.Size(603, 161)
        Me.gbStep1.TabIndex = 0
        Me.gbStep1.TabStop = False
        Me.gbStep1.Text = "Step 1:  Select Source Plan and Destination Plan(s)"
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(291, 65)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(20, 13)
        Me.lblTo.TabIndex = 2
        Me.lblTo.Text = "To"
        '
        'lstTo
        '
        Me.lstTo.AccessibleName = "Select destination Plan(s) to copy to:"
        Me.lstTo.FormattingEnabled = True
        Me.lstTo.Location = New System.Drawing.Point(317, 26)
        Me.lstTo.Name = "lstTo"
        Me.lstTo.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstTo.Size = New System.Drawing.Size(272, 121)
        Me.lstTo.TabIndex = 1
        '
        'lstFrom
        '
        Me.lstFrom.AccessibleName = "Select source plan to copy from"
        Me.lstFrom.FormattingEnabled = True
        Me.lstFrom.Location = New System.Drawing.Point(16, 26)
        Me.lstFrom.Name = "lstFrom"
        Me.lstFrom.Size = New System.Drawing.Size(269, 121)
        Me.lstFrom.TabIndex = 0
        '
        'gbStep2
        '
        Me.gbStep2.Controls.Add(Me.CmdClearrAll)
        Me.gbStep2.Controls.Add(Me.chkRx_VBID)
        Me.gbStep2.Controls.Add(Me.chkSectionRx)
        Me.gbStep2.Controls.Add(Me.chkSectionD)
        Me.gbStep2.Controls.Add(Me.chkSectionC_CSR)
        Me.gbStep2.Controls.Add(Me.chkSectionC_VT_FN)
        Me.gbStep2.Controls.Add(Me.chkSectionC_POS)
        Me.gbStep2.Controls.Add(Me.chkSectionC_VT_US)
        Me.gbStep2.Controls.Add(Me.chkSectionC_OON)
        Me.gbStep2.Controls.Add(Me.lblSectionC)
        Me.gbStep2.Controls.Add(Me.btnSelectAll)
        Me.gbStep2.Controls.Add(Me.lstBSubCat)
        Me.gbStep2.Controls.Add(Me.chkSectionB)
        Me.gbStep2.Controls.Add(Me.chkSectionA)
        Me.gbStep2.Location = New System.Drawing.Point(13, 185)
        Me.gbStep2.Name = "gbStep2"
        Me.gbStep2.Size = New System.Drawing.Size(601, 257)
        Me.gbStep2.TabIndex = 1
        Me.gbStep2.TabStop = False
        Me.gbStep2.Text = "Step 2:  Select Copy Type"
        '
        'CmdClearrAll
        '
        Me.CmdClearrAll.AccessibleName = "Clear All Section B Categories"
        Me.CmdClearrAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CmdClearrAll.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CmdClearrAll.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdClearrAll.ForeColor = System.Drawing.Color.White
        Me.CmdClearrAll.Location = New System.Drawing.Point(504, 22)
        Me.CmdClearrAll.Name = "CmdClearrAll"
        Me.CmdClearrAll.Size = New System.Drawing.Size(84, 39)
        Me.CmdClearrAll.TabIndex = 4
        Me.CmdClearrAll.Text = "Clear All"
        Me.CmdClearrAll.UseVisualStyleBackColor = False
        '
        'chkRx_VBID
        '
        Me.chkRx_VBID.AccessibleName = "Section R x"
        Me.chkRx_VBID.AutoSize = True
        Me.chkRx_VBID.Location = New System.Drawing.Point(102, 232)
        Me.chkRx_VBID.Name = "chkRx_VBID"
        Me.chkRx_VBID.Size = New System.Drawing.Size(192, 17)
        Me.chkRx_VBID.TabIndex = 14
        Me.chkRx_VBID.Text = "Section Rx - EA VBID Cost Sharing"
        Me.chkRx_VBID.UseVisualStyleBackColor = True
        '
        'chkSectionRx
        '
        Me.chkSectionRx.AccessibleName = "Section R x"
        Me.chkSectionRx.AutoSize = True
        Me.chkSectionRx.Location = New System.Drawing.Point(18, 232)
        Me.chkSectionRx.Name = "chkSectionRx"
        Me.chkSectionRx.Size = New System.Drawing.Size(78, 17)
        Me.chkSectionRx.TabIndex = 11
        Me.chkSectionRx.Text = "Section Rx"
        Me.chkSectionRx.UseVisualStyleBackColor = True
        '
        'chkSectionD
        '
        Me.chkSectionD.AccessibleName = "Section D"
        Me.chkSectionD.AutoSize = True
        Me.chkSectionD.Location = New System.Drawing.Point(18, 209)
        Me.chkSectionD.Name = "chkSectionD"
        Me.chkSectionD.Size = New System.Drawing.Size(73, 17)
        Me.chkSectionD.TabIndex = 10
        Me.chkSectionD.Text = "Section D"
        Me.chkSectionD.UseVisualStyleBackColor = True
        '
        'chkSectionC_CSR
        '
        Me.chkSectionC_CSR.Location = New System.Drawing.Point(260, 188)
        Me.chkSectionC_CSR.Name = "chkSectionC_CSR"
        Me.chkSectionC_CSR.Size = New System.Drawing.Size(104, 24)
        Me.chkSectionC_CSR.TabIndex = 12
        Me.chkSectionC_CSR.Visible = False
        '
        'chkSectionC_VT_FN
        '
        Me.chkSectionC_VT_FN.Location = New System.Drawing.Point(387, 188)
        Me.chkSectionC_VT_FN.Name = "chkSectionC_VT_FN"
        Me.chkSectionC_VT_FN.Size = New System.Drawing.Size(104, 24)
        Me.chkSectionC_VT_FN.TabIndex = 13
        Me.chkSectionC_VT_FN.Visible = False
        '
        'chkSectionC_POS
        '
        Me.chkSectionC_POS.AccessibleName = "Section C Point Of Service"
        Me.chkSectionC_POS.AutoSize = True
        Me.chkSectionC_POS.Location = New System.Drawing.Point(260, 172)
        Me.chkSectionC_POS.Name = "chkSectionC_POS"
        Me.chkSectionC_POS.Size = New System.Drawing.Size(103, 17)
        Me.chkSectionC_POS.TabIndex = 7
        Me.chkSectionC_POS.Text = "Point Of Service"
        Me.chkSectionC_POS.UseVisualStyleBackColor = True
        '
        'chkSectionC_VT_US
        '
        Me.chkSectionC_VT_US.AccessibleName = "Section C Visitor Travel US"
        Me.chkSectionC_VT_US.AutoSize = True
        Me.chkSectionC_VT_US.Location = New System.Drawing.Point(96, 188)
        Me.chkSectionC_VT_US.Name = "chkSectionC_VT_US"
        Me.chkSectionC_VT_US.Size = New System.Drawing.Size(119, 17)
        Me.chkSectionC_VT_US.TabIndex = 6
        Me.chkSectionC_VT_US.Text = "Visitor/Travel - U.S."
        Me.chkSectionC_VT_US.UseVisualStyleBackColor = True
        '
        'chkSectionC_OON
        '
        Me.chkSectionC_OON.AccessibleName = "Section C Out Of Network"
        Me.chkSectionC_OON.AutoSize = True
        Me.chkSectionC_OON.Location = New System.Drawing.Point(96, 171)
        Me.chkSectionC_OON.Name = "chkSectionC_OON"
        Me.chkSectionC_OON.Size = New System.Drawing.Size(100, 17)
        Me.chkSectionC_OON.TabIndex = 5
        Me.chkSectionC_OON.Text = "Out-Of-Network"
        Me.chkSectionC_OON.UseVisualStyleBackColor = True
        '
        'lblSectionC
        '
        Me.lblSectionC.Location = New System.Drawing.Point(32, 172)
        Me.lblSectionC.Name = "lblSectionC"
        Me.lblSectionC.Size = New System.Drawing.Size(58, 17)
        Me.lblSectionC.TabIndex = 4
        Me.lblSectionC.Text = "Section C:"
        '
        'btnSelectAll
        '
        Me.btnSelectAll.AccessibleName = "Select All Section B Categories"
        Me.btnSelectAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSelectAll.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSelectAll.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelectAll.ForeColor = System.Drawing.Color.White
        Me.btnSelectAll.Location = New System.Drawing.Point(420, 22)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(84, 39)
        Me.btnSelectAll.TabIndex = 3
        Me.btnSelectAll.Text = "Select All"
        Me.btnSelectAll.UseVisualStyleBackColor = False
        '
        'lstBSubCat
        '
        Me.lstBSubCat.AccessibleName = "Select Section B categories:"
        Me.lstBSubCat.FormattingEnabled = True
        Me.lstBSubCat.Location = New System.Drawing.Point(35, 67)
        Me.lstBSubCat.Name = "lstBSubCat"
        Me.lstBSubCat.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstBSubCat.Size = New System.Drawing.Size(553, 95)
        Me.lstBSubCat.TabIndex = 2
        '
        'chkSectionB
        '
        Me.chkSectionB.AccessibleName = "Section B"
        Me.chkSectionB.AutoSize = True
        Me.chkSectionB.Location = New System.Drawing.Point(18, 44)
        Me.chkSectionB.Name = "chkSectionB"
        Me.chkSectionB.Size = New System.Drawing.Size(72, 17)
        Me.chkSectionB.TabIndex = 1
        Me.chkSectionB.Text = "Section B"
        Me.chkSectionB.UseVisualStyleBackColor = True
        '
        'chkSectionA
        '
        Me.chkSectionA.AccessibleName = "Section A"
        Me.chkSectionA.AutoSize = True
        Me.chkSectionA.Location = New System.Drawing.Point(18, 21)
        Me.chkSectionA.Name = "chkSectionA"
        Me.chkSectionA.Size = New System.Drawing.Size(72, 17)
        Me.chkSectionA.TabIndex = 0
        Me.chkSectionA.Text = "Section A"
        Me.chkSectionA.UseVisualStyleBackColor = True
        '
        'gbStep4
        '
        Me.gbStep4.Controls.Add(Me.btnCopyPlan)
        Me.gbStep4.Location = New System.Drawing.Point(388, 448)
        Me.gbStep4.Name = "gbStep4"
        Me.gbStep4.Size = New System.Drawing.Size(140, 73)
        Me.gbStep4.TabIndex = 3
        Me.gbStep4.TabStop = False
        Me.gbStep4.Text = "Step 4:  Click to Copy"
        '
        'btnCopyPlan
        '
        Me.btnCopyPlan.AccessibleName = "Go Copy"
        Me.btnCopyPlan.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnCopyPlan.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnCopyPlan.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopyPlan.ForeColor = System.Drawing.Color.White
        Me.btnCopyPlan.Location = New System.Drawing.Point(16, 20)
        Me.btnCopyPlan.Name = "btnCopyPlan"
        Me.btnCopyPlan.Size = New System.Drawing.Size(100, 41)
        Me.btnCopyPlan.TabIndex = 0
        Me.btnCopyPlan.Text = "Go Copy"
        Me.btnCopyPlan.UseVisualStyleBackColor = False
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'btnClose
        '
        Me.btnClose.AccessibleName = "Close"
        Me.btnClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnClose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnClose.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(538, 467)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(63, 43)
        Me.btnClose.TabIndex = 8
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'StatusStrip1
        '
        Me.StatusStrip1.BackColor = System.Drawing.Color.Transparent
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 518)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StatusStrip1.Size = New System.Drawing.Size(609, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 9
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(61, 17)
        Me.ToolStripStatusLabel1.Text = "Progress:  "
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 16)
        '
        'gbStep3
        '
        Me.gbStep3.Controls.Add(Me.cbUsers)
        Me.gbStep3.Controls.Add(Me.Panel1)
        Me.gbStep3.Location = New System.Drawing.Point(13, 448)
        Me.gbStep3.Name = "gbStep3"
        Me.gbStep3.Size = New System.Drawing.Size(359, 73)
        Me.gbStep3.TabIndex = 2
        Me.gbStep3.TabStop = False
        Me.gbStep3.Text = "Step 3:  Assign Copied Plans to User(s)"
        '
        'cbUsers
        '
        Me.cbUsers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUsers.FormattingEnabled = True
        Me.cbUsers.Location = New System.Drawing.Point(239, 18)
        Me.cbUsers.Name = "cbUsers"
        Me.cbUsers.Size = New System.Drawing.Size(107, 21)
        Me.cbUsers.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.rbTargetUser)
        Me.Panel1.Controls.Add(Me.rbSourceUser)
        Me.Panel1.Controls.Add(Me.rbSpecificUser)
        Me.Panel1.Location = New System.Drawing.Point(6, 18)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(321, 50)
        Me.Panel1.TabIndex = 0
        '
        'rbTargetUser
        '
        Me.rbTargetUser.AutoSize = True
        Me.rbTargetUser.Location = New System.Drawing.Point(3, 33)
        Me.rbTargetUser.Name = "rbTargetUser"
        Me.rbTargetUser.Size = New System.Drawing.Size(274, 17)
        Me.rbTargetUser.TabIndex = 3
        Me.rbTargetUser.Text = "Keep the currently assigned user for each target plan"
        Me.rbTargetUser.UseVisualStyleBackColor = True
        '
        'rbSourceUser
        '
        Me.rbSourceUser.AutoSize = True
        Me.rbSourceUser.Location = New System.Drawing.Point(3, 17)
        Me.rbSourceUser.Name = "rbSourceUser"
        Me.rbSourceUser.Size = New System.Drawing.Size(247, 17)
        Me.rbSourceUser.TabIndex = 2
        Me.rbSourceUser.Text = "Assign each target plan to the source plan user"
        Me.rbSourceUser.UseVisualStyleBackColor = True
        '
        'rbSpecificUser
        '
        Me.rbSpecificUser.AutoSize = True
        Me.rbSpecificUser.Checked = True
        Me.rbSpecificUser.Location = New System.Drawing.Point(3, 2)
        Me.rbSpecificUser.Name = "rbSpecificUser"
        Me.rbSpecificUser.Size = New System.Drawing.Size(210, 17)
        Me.rbSpecificUser.TabIndex = 1
        Me.rbSpecificUser.TabStop = True
        Me.rbSpecificUser.Text = "Assign all target plans to a specific user"
        Me.rbSpecificUser.UseVisualStyleBackColor = True
        '
        'frmPlanCopy
        '
        Me.AccessibleName = "PBP Copy Plan"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(609, 540)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbStep3)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.gbStep4)
        Me.Controls.Add(Me.gbStep2)
        Me.Controls.Add(Me.gbStep1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPlanCopy"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PBP Copy Plan"
        Me.gbStep1.ResumeLayout(False)
        Me.gbStep1.PerformLayout()
        Me.gbStep2.ResumeLayout(False)
        Me.gbStep2.PerformLayout()
        Me.gbStep4.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.gbStep3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbStep1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents lstTo As System.Windows.Forms.ListBox
    Friend WithEvents lstFrom As System.Windows.Forms.ListBox
    Friend WithEvents gbStep2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblSectionC As System.Windows.Forms.Label
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents lstBSubCat As System.Windows.Forms.ListBox
    Friend WithEvents chkSectionB As System.Windows.Forms.CheckBox
    Friend WithEvents chkSectionA As System.Windows.Forms.CheckBox
    Friend WithEvents chkSectionC_CSR As System.Windows.Forms.CheckBox
    Friend WithEvents chkSectionC_VT_FN As System.Windows.Forms.CheckBox
    Friend WithEvents chkSectionC_POS As System.Windows.Forms.CheckBox
    Friend WithEvents chkSectionC_VT_US As System.Windows.Forms.CheckBox
    Friend WithEvents chkSectionC_OON As System.Windows.Forms.CheckBox
    Friend WithEvents chkSectionRx As System.Windows.Forms.CheckBox
    Friend WithEvents chkSectionD As System.Windows.Forms.CheckBox
    Friend WithEvents gbStep4 As System.Windows.Forms.GroupBox
    Friend WithEvents btnCopyPlan As System.Windows.Forms.Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents gbStep3 As System.Windows.Forms.GroupBox
    Friend WithEvents cbUsers As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rbTargetUser As System.Windows.Forms.RadioButton
    Friend WithEvents rbSourceUser As System.Windows.Forms.RadioButton
    Friend WithEvents rbSpecificUser As System.Windows.Forms.RadioButton
    Friend WithEvents chkRx_VBID As System.Windows.Forms.CheckBox
    Friend WithEvents CmdClearrAll As System.Windows.Forms.Button
End Class
