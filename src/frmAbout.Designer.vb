<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.gbHPMSLink = New System.Windows.Forms.GroupBox()
        Me.lblHPMSStartPageValue = New System.Windows.Forms.Label()
        Me.lblHPMSURL = New System.Windows.Forms.Label()
        Me.lblHPMSStartPage = New System.Windows.Forms.Label()
        Me.gbPBPSysInfo = New System.Windows.Forms.GroupBox()
        Me.lblBuildNumberValue = New System.Windows.Forms.Label()
        Me.lblPBPPlansDateValue = New System.Windows.Forms.Label()
        Me.lblPBPDictDateValue = New System.Windows.Forms.Label()
        Me.lblPBPVersionDateValue = New System.Windows.Forms.Label()
        Me.lblPBPVersionIDValue = New System.Windows.Forms.Label()
        Me.lblBuildNumber = New System.Windows.Forms.Label()
        Me.lblPBPPlansDate = New System.Windows.Forms.Label()
        Me.lblPBPDictDate = New System.Windows.Forms.Label()
        Me.lblPBPVersionDate = New System.Windows.Forms.Label()
        Me.lblPBPVersionID = New System.Windows.Forms.Label()
        Me.gbOMB = New System.Windows.Forms.GroupBox()
        Me.lblOMB = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbHPMSLink.SuspendLayout()
        Me.gbPBPSysInfo.SuspendLayout()
        Me.gbOMB.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbHPMSLink
        '
        Me.gbHPMSLink.AccessibleName = "HPMS Link section"
        Me.gbHPMSLink.BackColor = System.Drawing.Color.Transparent
        Me.gbHPMSLink.Controls.Add(Me.lblHPMSStartPageValue)
        Me.gbHPMSLink.Controls.Add(Me.lblHPMSURL)
        Me.gbHPMSLink.Controls.Add(Me.lblHPMSStartPage)
        Me.gbHPMSLink.Location = New System.Drawing.Point(12, 23)
        Me.gbHPMSLink.Name = "gbHPMSLink"
        Me.gbHPMSLink.Size = New System.Drawing.Size(558, 76)
        Me.gbHPMSLink.TabIndex = 0
        Me.gbHPMSLink.TabStop = False
        Me.gbHPMSLink.Text = "HPMS Link"
        '
        'lblHPMSStartPageValue
        '
        Me.lblHPMSStartPageValue.AutoSize = True
        Me.lblHPMSStartPageValue.BackColor = System.Drawing.Color.White
        Me.lblHPMSStartPageValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHPMSStartPageValue.ForeColor = System.Drawing.Color.Blue
        Me.lblHPMSStartPageValue.Location = New System.Drawing.Point(16, 48)
        Me.lblHPMSStartPageValue.Name = "lblHPMSStartPageValue"
        Me.lblHPMSStartPageValue.Size = New System.Drawing.Size(0, 13)
        Me.lblHPMSStartPageValue.TabIndex = 2
        '
        'lblHPMSURL
        '
        Me.lblHPMSURL.AutoSize = True
        Me.lblHPMSURL.BackColor = System.Drawing.Color.White
        Me.lblHPMSURL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHPMSURL.ForeColor = System.Drawing.Color.Black
        Me.lblHPMSURL.Location = New System.Drawing.Point(202, 25)
        Me.lblHPMSURL.Name = "lblHPMSURL"
        Me.lblHPMSURL.Size = New System.Drawing.Size(0, 13)
        Me.lblHPMSURL.TabIndex = 1
        '
        'lblHPMSStartPage
        '
        Me.lblHPMSStartPage.AccessibleName = "HPMS Plan Bids Start Page:  "
        Me.lblHPMSStartPage.AutoSize = True
        Me.lblHPMSStartPage.BackColor = System.Drawing.Color.Transparent
        Me.lblHPMSStartPage.Location = New System.Drawing.Point(16, 25)
        Me.lblHPMSStartPage.Name = "lblHPMSStartPage"
        Me.lblHPMSStartPage.Size = New System.Drawing.Size(501, 13)
        Me.lblHPMSStartPage.TabIndex = 0
        Me.lblHPMSStartPage.Text = "HPMS Plan Bids Start Page (from home page navigate to Plan Bids, Bid Submission, " & _
    "Contract Year 2022)"
        '
        'gbPBPSysInfo
        '
        Me.gbPBPSysInfo.AccessibleName = "System File Information section"
        Me.gbPBPSysInfo.BackColor = System.Drawing.Color.Transparent
        Me.gbPBPSysInfo.Controls.Add(Me.lblBuildNumberValue)
        Me.gbPBPSysInfo.Controls.Add(Me.lblPBPPlansDateValue)
        Me.gbPBPSysInfo.Controls.Add(Me.lblPBPDictDateValue)
        Me.gbPBPSysInfo.Controls.Add(Me.lblPBPVersionDateValue)
        Me.gbPBPSysInfo.Controls.Add(Me.lblPBPVersionIDValue)
        Me.gbPBPSysInfo.Controls.Add(Me.lblBuildNumber)
        Me.gbPBPSysInfo.Controls.Add(Me.lblPBPPlansDate)
        Me.gbPBPSysInfo.Controls.Add(Me.lblPBPDictDate)
        Me.gbPBPSysInfo.Controls.Add(Me.lblPBPVersionDate)
        Me.gbPBPSysInfo.Controls.Add(Me.lblPBPVersionID)
        Me.gbPBPSysInfo.Location = New System.Drawing.Point(12, 105)
        Me.gbPBPSysInfo.Name = "gbPBPSysInfo"
        Me.gbPBPSysInfo.Size = New System.Drawing.Size(558, 137)
        Me.gbPBPSysInfo.TabIndex = 1
        Me.gbPBPSysInfo.TabStop = False
        Me.gbPBPSysInfo.Text = "System File Information"
        '
        'lblBuildNumberValue
        '
        Me.lblBuildNumberValue.AutoSize = True
        Me.lblBuildNumberValue.BackColor = System.Drawing.Color.White
        Me.lblBuildNumberValue.Location = New System.Drawing.Point(202, 107)
        Me.lblBuildNumberValue.Name = "lblBuildNumberValue"
        Me.lblBuildNumberValue.Size = New System.Drawing.Size(0, 13)
        Me.lblBuildNumberValue.TabIndex = 11
        '
        'lblPBPPlansDateValue
        '
        Me.lblPBPPlansDateValue.AutoSize = True
        Me.lblPBPPlansDateValue.BackColor = System.Drawing.Color.White
        Me.lblPBPPlansDateValue.Location = New System.Drawing.Point(202, 81)
        Me.lblPBPPlansDateValue.Name = "lblPBPPlansDateValue"
        Me.lblPBPPlansDateValue.Size = New System.Drawing.Size(0, 13)
        Me.lblPBPPlansDateValue.TabIndex = 9
        '
        'lblPBPDictDateValue
        '
        Me.lblPBPDictDateValue.AutoSize = True
        Me.lblPBPDictDateValue.BackColor = System.Drawing.Color.White
        Me.lblPBPDictDateValue.Location = New System.Drawing.Point(202, 68)
        Me.lblPBPDictDateValue.Name = "lblPBPDictDateValue"
        Me.lblPBPDictDateValue.Size = New System.Drawing.Size(0, 13)
        Me.lblPBPDictDateValue.TabIndex = 8
        '
        'lblPBPVersionDateValue
        '
        Me.lblPBPVersionDateValue.AutoSize = True
        Me.lblPBPVersionDateValue.BackColor = System.Drawing.Color.White
        Me.lblPBPVersionDateValue.Location = New System.Drawing.Point(202, 35)
        Me.lblPBPVersionDateValue.Name = "lblPBPVersionDateValue"
        Me.lblPBPVersionDateValue.Size = New System.Drawing.Size(0, 13)
        Me.lblPBPVersionDateValue.TabIndex = 7
        '
        'lblPBPVersionIDValue
        '
        Me.lblPBPVersionIDValue.AutoSize = True
        Me.lblPBPVersionIDValue.BackColor = System.Drawing.Color.White
        Me.lblPBPVersionIDValue.Location = New System.Drawing.Point(202, 22)
        Me.lblPBPVersionIDValue.Name = "lblPBPVersionIDValue"
        Me.lblPBPVersionIDValue.Size = New System.Drawing.Size(0, 13)
        Me.lblPBPVersionIDValue.TabIndex = 6
        '
        'lblBuildNumber
        '
        Me.lblBuildNumber.AccessibleName = "Build Number"
        Me.lblBuildNumber.AutoSize = True
        Me.lblBuildNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblBuildNumber.Location = New System.Drawing.Point(16, 107)
        Me.lblBuildNumber.Name = "lblBuildNumber"
        Me.lblBuildNumber.Size = New System.Drawing.Size(73, 13)
        Me.lblBuildNumber.TabIndex = 5
        Me.lblBuildNumber.Text = "Build Number:"
        '
        'lblPBPPlansDate
        '
        Me.lblPBPPlansDate.AccessibleName = "PBP Plans Date:"
        Me.lblPBPPlansDate.AutoSize = True
        Me.lblPBPPlansDate.BackColor = System.Drawing.Color.Transparent
        Me.lblPBPPlansDate.Location = New System.Drawing.Point(16, 78)
        Me.lblPBPPlansDate.Name = "lblPBPPlansDate"
        Me.lblPBPPlansDate.Size = New System.Drawing.Size(86, 13)
        Me.lblPBPPlansDate.TabIndex = 3
        Me.lblPBPPlansDate.Text = "PBP Plans Date:"
        '
        'lblPBPDictDate
        '
        Me.lblPBPDictDate.AccessibleName = "PBP Dictionary Date:"
        Me.lblPBPDictDate.AutoSize = True
        Me.lblPBPDictDate.BackColor = System.Drawing.Color.Transparent
        Me.lblPBPDictDate.Location = New System.Drawing.Point(16, 65)
        Me.lblPBPDictDate.Name = "lblPBPDictDate"
        Me.lblPBPDictDate.Size = New System.Drawing.Size(107, 13)
        Me.lblPBPDictDate.TabIndex = 2
        Me.lblPBPDictDate.Text = "PBP Dictionary Date:"
        '
        'lblPBPVersionDate
        '
        Me.lblPBPVersionDate.AccessibleName = "PBP Version Date:"
        Me.lblPBPVersionDate.AutoSize = True
        Me.lblPBPVersionDate.BackColor = System.Drawing.Color.Transparent
        Me.lblPBPVersionDate.Location = New System.Drawing.Point(16, 35)
        Me.lblPBPVersionDate.Name = "lblPBPVersionDate"
        Me.lblPBPVersionDate.Size = New System.Drawing.Size(95, 13)
        Me.lblPBPVersionDate.TabIndex = 1
        Me.lblPBPVersionDate.Text = "PBP Version Date:"
        '
        'lblPBPVersionID
        '
        Me.lblPBPVersionID.AccessibleName = "PBP Version ID:  "
        Me.lblPBPVersionID.AutoSize = True
        Me.lblPBPVersionID.BackColor = System.Drawing.Color.Transparent
        Me.lblPBPVersionID.Location = New System.Drawing.Point(16, 22)
        Me.lblPBPVersionID.Name = "lblPBPVersionID"
        Me.lblPBPVersionID.Size = New System.Drawing.Size(89, 13)
        Me.lblPBPVersionID.TabIndex = 0
        Me.lblPBPVersionID.Text = "PBP Version ID:  "
        '
        'gbOMB
        '
        Me.gbOMB.AccessibleName = "OMB Clearance section"
        Me.gbOMB.BackColor = System.Drawing.Color.Transparent
        Me.gbOMB.Controls.Add(Me.lblOMB)
        Me.gbOMB.Location = New System.Drawing.Point(12, 250)
        Me.gbOMB.Name = "gbOMB"
        Me.gbOMB.Size = New System.Drawing.Size(558, 154)
        Me.gbOMB.TabIndex = 2
        Me.gbOMB.TabStop = False
        Me.gbOMB.Text = "OMB Clearance"
        '
        'lblOMB
        '
        Me.lblOMB.AccessibleName = resources.GetString("lblOMB.AccessibleName")
        Me.lblOMB.BackColor = System.Drawing.Color.Transparent
        Me.lblOMB.Location = New System.Drawing.Point(11, 23)
        Me.lblOMB.Name = "lblOMB"
        Me.lblOMB.Size = New System.Drawing.Size(536, 109)
        Me.lblOMB.TabIndex = 3
        Me.lblOMB.Text = resources.GetString("lblOMB.Text")
        '
        'btnOK
        '
        Me.btnOK.AccessibleName = ""
        Me.btnOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnOK.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.Color.White
        Me.btnOK.Location = New System.Drawing.Point(246, 426)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(91, 29)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(18, 407)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(506, 16)
        Me.Label1.TabIndex = 6
        '
        'frmAbout
        '
        Me.AccessibleName = "About PBP"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(583, 463)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gbOMB)
        Me.Controls.Add(Me.gbPBPSysInfo)
        Me.Controls.Add(Me.gbHPMSLink)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About PBP"
        Me.gbHPMSLink.ResumeLayout(False)
        Me.gbHPMSLink.PerformLayout()
        Me.gbPBPSysInfo.ResumeLayout(False)
        Me.gbPBPSysInfo.PerformLayout()
        Me.gbOMB.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbHPMSLink As System.Windows.Forms.GroupBox
    Friend WithEvents lblHPMSStartPage As System.Windows.Forms.Label
    Friend WithEvents lblHPMSURL As System.Windows.Forms.Label
    Friend WithEvents gbPBPSysInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblPBPPlansDate As System.Windows.Forms.Label
    Friend WithEvents lblPBPDictDate As System.Windows.Forms.Label
    Friend WithEvents lblPBPVersionDate As System.Windows.Forms.Label
    Friend WithEvents lblPBPVersionID As System.Windows.Forms.Label
    Friend WithEvents lblBuildNumberValue As System.Windows.Forms.Label
    Friend WithEvents lblPBPPlansDateValue As System.Windows.Forms.Label
    Friend WithEvents lblPBPDictDateValue As System.Windows.Forms.Label
    Friend WithEvents lblPBPVersionDateValue As System.Windows.Forms.Label
    Friend WithEvents lblPBPVersionIDValue As System.Windows.Forms.Label
    Friend WithEvents lblBuildNumber As System.Windows.Forms.Label
    Friend WithEvents lblHPMSStartPageValue As System.Windows.Forms.Label
    Friend WithEvents gbOMB As System.Windows.Forms.GroupBox
    Friend WithEvents lblOMB As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
