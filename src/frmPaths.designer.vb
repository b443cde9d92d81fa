<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPaths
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
        Me.gbBackups = New System.Windows.Forms.GroupBox
        Me.btnSelBackup = New System.Windows.Forms.Button
        Me.txtBackupPath = New System.Windows.Forms.TextBox
        Me.lblBackup2 = New System.Windows.Forms.Label
        Me.lblBackup1 = New System.Windows.Forms.Label
        Me.gbBPT = New System.Windows.Forms.GroupBox
        Me.lblBPT2 = New System.Windows.Forms.Label
        Me.txtBPTPath = New System.Windows.Forms.TextBox
        Me.btnSelBPT = New System.Windows.Forms.Button
        Me.lblBPT = New System.Windows.Forms.Label
        Me.gbReports = New System.Windows.Forms.GroupBox
        Me.txtReportPath = New System.Windows.Forms.TextBox
        Me.btnSelReports = New System.Windows.Forms.Button
        Me.lblReports = New System.Windows.Forms.Label
        Me.gbImportExport = New System.Windows.Forms.GroupBox
        Me.btnSelImpExp = New System.Windows.Forms.Button
        Me.txtImpExpPath = New System.Windows.Forms.TextBox
        Me.lblImpExp = New System.Windows.Forms.Label
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.gbPBPData = New System.Windows.Forms.GroupBox
        Me.btnSelDB = New System.Windows.Forms.Button
        Me.txtMDBPath = New System.Windows.Forms.TextBox
        Me.lblPBPData = New System.Windows.Forms.Label
        Me.gbBackups.SuspendLayout()
        Me.gbBPT.SuspendLayout()
        Me.gbReports.SuspendLayout()
        Me.gbImportExport.SuspendLayout()
        Me.gbPBPData.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbBackups
        '
        Me.gbBackups.BackColor = System.Drawing.Color.White
        Me.gbBackups.Controls.Add(Me.btnSelBackup)
        Me.gbBackups.Controls.Add(Me.txtBackupPath)
        Me.gbBackups.Controls.Add(Me.lblBackup2)
        Me.gbBackups.Controls.Add(Me.lblBackup1)
        Me.gbBackups.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbBackups.Location = New System.Drawing.Point(21, 109)
        Me.gbBackups.Name = "gbBackups"
        Me.gbBackups.Size = New System.Drawing.Size(498, 118)
        Me.gbBackups.TabIndex = 2
        Me.gbBackups.TabStop = False
        Me.gbBackups.Text = "Backups"
        '
        'btnSelBackup
        '
        Me.btnSelBackup.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSelBackup.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSelBackup.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelBackup.ForeColor = System.Drawing.Color.White
        Me.btnSelBackup.Location = New System.Drawing.Point(413, 20)
        Me.btnSelBackup.Name = "btnSelBackup"
        Me.btnSelBackup.Size = New System.Drawing.Size(67, 59)
        Me.btnSelBackup.TabIndex = 4
        Me.btnSelBackup.Text = "Choose Backup Folder"
        Me.btnSelBackup.UseVisualStyleBackColor = False
        '
        'txtBackupPath
        '
        Me.txtBackupPath.AccessibleName = "PBP Backup Path"
        Me.txtBackupPath.Enabled = False
        Me.txtBackupPath.Location = New System.Drawing.Point(21, 82)
        Me.txtBackupPath.Name = "txtBackupPath"
        Me.txtBackupPath.Size = New System.Drawing.Size(358, 20)
        Me.txtBackupPath.TabIndex = 3
        '
        'lblBackup2
        '
        Me.lblBackup2.AutoSize = True
        Me.lblBackup2.Location = New System.Drawing.Point(18, 66)
        Me.lblBackup2.Name = "lblBackup2"
        Me.lblBackup2.Size = New System.Drawing.Size(189, 13)
        Me.lblBackup2.TabIndex = 1
        Me.lblBackup2.Text = "NOTE: This field may not be left blank."
        '
        'lblBackup1
        '
        Me.lblBackup1.Location = New System.Drawing.Point(19, 17)
        Me.lblBackup1.Name = "lblBackup1"
        Me.lblBackup1.Size = New System.Drawing.Size(363, 41)
        Me.lblBackup1.TabIndex = 0
        Me.lblBackup1.Text = String.Format("PBP will backup the data collection databases (pbp{0}.MDB and pbpplans{1}.MDB) ", "2022", "2022") & _
            "each time it is exited normally.  Enter the file path where the databases will be copied and zipped:"
        '
        'gbBPT
        '
        Me.gbBPT.BackColor = System.Drawing.Color.White
        Me.gbBPT.Controls.Add(Me.lblBPT2)
        Me.gbBPT.Controls.Add(Me.txtBPTPath)
        Me.gbBPT.Controls.Add(Me.btnSelBPT)
        Me.gbBPT.Controls.Add(Me.lblBPT)
        Me.gbBPT.Location = New System.Drawing.Point(21, 233)
        Me.gbBPT.Name = "gbBPT"
        Me.gbBPT.Size = New System.Drawing.Size(498, 130)
        Me.gbBPT.TabIndex = 3
        Me.gbBPT.TabStop = False
        Me.gbBPT.Text = "BPT Spreadsheets"
        '
        'lblBPT2
        '
        Me.lblBPT2.Location = New System.Drawing.Point(18, 67)
        Me.lblBPT2.Name = "lblBPT2"
        Me.lblBPT2.Size = New System.Drawing.Size(342, 29)
        Me.lblBPT2.TabIndex = 1
        Me.lblBPT2.Text = "NOTE: For plans that do not require a BPT the BPT Spreadsheets path will be set t" & _
            "o ""Network Configuration"" path."
        '
        'txtBPTPath
        '
        Me.txtBPTPath.AccessibleName = "BPT Path"
        Me.txtBPTPath.Enabled = False
        Me.txtBPTPath.Location = New System.Drawing.Point(18, 99)
        Me.txtBPTPath.Name = "txtBPTPath"
        Me.txtBPTPath.Size = New System.Drawing.Size(361, 20)
        Me.txtBPTPath.TabIndex = 2
        '
        'btnSelBPT
        '
        Me.btnSelBPT.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSelBPT.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSelBPT.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelBPT.ForeColor = System.Drawing.Color.White
        Me.btnSelBPT.Location = New System.Drawing.Point(412, 37)
        Me.btnSelBPT.Name = "btnSelBPT"
        Me.btnSelBPT.Size = New System.Drawing.Size(67, 59)
        Me.btnSelBPT.TabIndex = 3
        Me.btnSelBPT.Text = "Choose BPT Folder"
        Me.btnSelBPT.UseVisualStyleBackColor = False
        '
        'lblBPT
        '
        Me.lblBPT.Location = New System.Drawing.Point(19, 20)
        Me.lblBPT.Name = "lblBPT"
        Me.lblBPT.Size = New System.Drawing.Size(363, 44)
        Me.lblBPT.TabIndex = 0
        Me.lblBPT.Text = "When performing the Upload and Update features, PBP needs to know where the BPT S" & _
            "preadsheets are located.  Enter the file path for BPT Spreadsheets:"
        '
        'gbReports
        '
        Me.gbReports.BackColor = System.Drawing.Color.White
        Me.gbReports.Controls.Add(Me.txtReportPath)
        Me.gbReports.Controls.Add(Me.btnSelReports)
        Me.gbReports.Controls.Add(Me.lblReports)
        Me.gbReports.Location = New System.Drawing.Point(21, 369)
        Me.gbReports.Name = "gbReports"
        Me.gbReports.Size = New System.Drawing.Size(498, 79)
        Me.gbReports.TabIndex = 4
        Me.gbReports.TabStop = False
        Me.gbReports.Text = "Reports"
        '
        'txtReportPath
        '
        Me.txtReportPath.AccessibleName = "Reports Path"
        Me.txtReportPath.Enabled = False
        Me.txtReportPath.Location = New System.Drawing.Point(21, 45)
        Me.txtReportPath.Name = "txtReportPath"
        Me.txtReportPath.Size = New System.Drawing.Size(361, 20)
        Me.txtReportPath.TabIndex = 7
        '
        'btnSelReports
        '
        Me.btnSelReports.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSelReports.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSelReports.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelReports.ForeColor = System.Drawing.Color.White
        Me.btnSelReports.Location = New System.Drawing.Point(413, 14)
        Me.btnSelReports.Name = "btnSelReports"
        Me.btnSelReports.Size = New System.Drawing.Size(66, 59)
        Me.btnSelReports.TabIndex = 8
        Me.btnSelReports.Text = "Choose Report Folder"
        Me.btnSelReports.UseVisualStyleBackColor = False
        '
        'lblReports
        '
        Me.lblReports.AutoSize = True
        Me.lblReports.Location = New System.Drawing.Point(19, 20)
        Me.lblReports.Name = "lblReports"
        Me.lblReports.Size = New System.Drawing.Size(227, 13)
        Me.lblReports.TabIndex = 0
        Me.lblReports.Text = "Enter the file path for PBP reports saved to file:"
        '
        'gbImportExport
        '
        Me.gbImportExport.BackColor = System.Drawing.Color.White
        Me.gbImportExport.Controls.Add(Me.btnSelImpExp)
        Me.gbImportExport.Controls.Add(Me.txtImpExpPath)
        Me.gbImportExport.Controls.Add(Me.lblImpExp)
        Me.gbImportExport.Location = New System.Drawing.Point(21, 454)
        Me.gbImportExport.Name = "gbImportExport"
        Me.gbImportExport.Size = New System.Drawing.Size(498, 103)
        Me.gbImportExport.TabIndex = 5
        Me.gbImportExport.TabStop = False
        Me.gbImportExport.Text = "Import/Export File Location"
        '
        'btnSelImpExp
        '
        Me.btnSelImpExp.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSelImpExp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSelImpExp.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelImpExp.ForeColor = System.Drawing.Color.White
        Me.btnSelImpExp.Location = New System.Drawing.Point(413, 22)
        Me.btnSelImpExp.Name = "btnSelImpExp"
        Me.btnSelImpExp.Size = New System.Drawing.Size(67, 66)
        Me.btnSelImpExp.TabIndex = 10
        Me.btnSelImpExp.Text = "Choose Import/ Export Folder"
        Me.btnSelImpExp.UseVisualStyleBackColor = False
        '
        'txtImpExpPath
        '
        Me.txtImpExpPath.AccessibleName = "Import Export Path"
        Me.txtImpExpPath.Enabled = False
        Me.txtImpExpPath.Location = New System.Drawing.Point(21, 68)
        Me.txtImpExpPath.Name = "txtImpExpPath"
        Me.txtImpExpPath.Size = New System.Drawing.Size(360, 20)
        Me.txtImpExpPath.TabIndex = 9
        '
        'lblImpExp
        '
        Me.lblImpExp.Location = New System.Drawing.Point(21, 22)
        Me.lblImpExp.Name = "lblImpExp"
        Me.lblImpExp.Size = New System.Drawing.Size(360, 43)
        Me.lblImpExp.TabIndex = 0
        Me.lblImpExp.Text = "When performing the Import/Export features, PBP needs to know where the Import/Exp" & _
            "ort file is located.  Enter the file path for the Import/Export File:"
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnOK.CausesValidation = False
        Me.btnOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.Color.White
        Me.btnOK.Location = New System.Drawing.Point(341, 563)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(83, 32)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnCancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnCancel.CausesValidation = False
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.btnCancel.Location = New System.Drawing.Point(443, 563)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(74, 32)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'gbPBPData
        '
        Me.gbPBPData.BackColor = System.Drawing.Color.White
        Me.gbPBPData.Controls.Add(Me.btnSelDB)
        Me.gbPBPData.Controls.Add(Me.txtMDBPath)
        Me.gbPBPData.Controls.Add(Me.lblPBPData)
        Me.gbPBPData.Location = New System.Drawing.Point(21, 9)
        Me.gbPBPData.Name = "gbPBPData"
        Me.gbPBPData.Size = New System.Drawing.Size(498, 94)
        Me.gbPBPData.TabIndex = 1
        Me.gbPBPData.TabStop = False
        Me.gbPBPData.Text = "Network Configuration"
        '
        'btnSelDB
        '
        Me.btnSelDB.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSelDB.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSelDB.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelDB.ForeColor = System.Drawing.Color.White
        Me.btnSelDB.Location = New System.Drawing.Point(413, 19)
        Me.btnSelDB.Name = "btnSelDB"
        Me.btnSelDB.Size = New System.Drawing.Size(67, 59)
        Me.btnSelDB.TabIndex = 2
        Me.btnSelDB.Text = "Choose Database Folder"
        Me.btnSelDB.UseVisualStyleBackColor = False
        '
        'txtMDBPath
        '
        Me.txtMDBPath.AccessibleName = "PBP Data Path"
        Me.txtMDBPath.Enabled = False
        Me.txtMDBPath.Location = New System.Drawing.Point(21, 58)
        Me.txtMDBPath.Name = "txtMDBPath"
        Me.txtMDBPath.Size = New System.Drawing.Size(358, 20)
        Me.txtMDBPath.TabIndex = 1
        '
        'lblPBPData
        '
        Me.lblPBPData.Location = New System.Drawing.Point(18, 19)
        Me.lblPBPData.Name = "lblPBPData"
        Me.lblPBPData.Size = New System.Drawing.Size(379, 36)
        Me.lblPBPData.TabIndex = 0
        Me.lblPBPData.Text = "PBP can store the data collection and plans databases in a different location (e." & _
            "g., network drive).  Enter the file path where the databases will reside:"
        '
        'frmPaths
        '
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(537, 611)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbPBPData)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gbImportExport)
        Me.Controls.Add(Me.gbReports)
        Me.Controls.Add(Me.gbBPT)
        Me.Controls.Add(Me.gbBackups)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPaths"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PBP File Paths"
        Me.gbBackups.ResumeLayout(False)
        Me.gbBackups.PerformLayout()
        Me.gbBPT.ResumeLayout(False)
        Me.gbBPT.PerformLayout()
        Me.gbReports.ResumeLayout(False)
        Me.gbReports.PerformLayout()
        Me.gbImportExport.ResumeLayout(False)
        Me.gbImportExport.PerformLayout()
        Me.gbPBPData.ResumeLayout(False)
        Me.gbPBPData.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbBackups As System.Windows.Forms.GroupBox
    Friend WithEvents gbBPT As System.Windows.Forms.GroupBox
    Friend WithEvents gbReports As System.Windows.Forms.GroupBox
    Friend WithEvents gbImportExport As System.Windows.Forms.GroupBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnSelBackup As System.Windows.Forms.Button
    Friend WithEvents txtBackupPath As System.Windows.Forms.TextBox
    Friend WithEvents lblBackup2 As System.Windows.Forms.Label
    Friend WithEvents lblBackup1 As System.Windows.Forms.Label
    Friend WithEvents btnSelBPT As System.Windows.Forms.Button
    Friend WithEvents txtBPTPath As System.Windows.Forms.TextBox
    Friend WithEvents lblBPT As System.Windows.Forms.Label
    Friend WithEvents lblReports As System.Windows.Forms.Label
    Friend WithEvents btnSelReports As System.Windows.Forms.Button
    Friend WithEvents txtReportPath As System.Windows.Forms.TextBox
    Friend WithEvents btnSelImpExp As System.Windows.Forms.Button
    Friend WithEvents txtImpExpPath As System.Windows.Forms.TextBox
    Friend WithEvents lblImpExp As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents gbPBPData As System.Windows.Forms.GroupBox
    Friend WithEvents lblPBPData As System.Windows.Forms.Label
    Friend WithEvents btnSelDB As System.Windows.Forms.Button
    Friend WithEvents txtMDBPath As System.Windows.Forms.TextBox
    Friend WithEvents lblBPT2 As System.Windows.Forms.Label
End Class
