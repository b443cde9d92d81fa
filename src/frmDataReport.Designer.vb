<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataReport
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
        Me.lblPlans = New System.Windows.Forms.Label
        Me.lstPlans = New System.Windows.Forms.CheckedListBox
        Me.lblSections = New System.Windows.Forms.Label
        Me.lstSections = New System.Windows.Forms.CheckedListBox
        Me.lblBCategories = New System.Windows.Forms.Label
        Me.lstBCategories = New System.Windows.Forms.CheckedListBox
        Me.chkData = New System.Windows.Forms.CheckBox
        Me.chkNotes = New System.Windows.Forms.CheckBox
        Me.lblEvents = New System.Windows.Forms.Label
        Me.lstEvents = New System.Windows.Forms.CheckedListBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.btnDataReport = New System.Windows.Forms.Button
        Me.btnHistoryReport = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        Me.SuspendLayout()
        '
        'lblPlans
        '
        Me.lblPlans.AutoSize = True
        Me.lblPlans.Location = New System.Drawing.Point(12, 9)
        Me.lblPlans.Name = "lblPlans"
        Me.lblPlans.TabIndex = 0
        Me.lblPlans.Text = "Plans:"
        '
        'lstPlans
        '
        Me.lstPlans.CheckOnClick = True
        Me.lstPlans.FormattingEnabled = True
        Me.lstPlans.Location = New System.Drawing.Point(12, 28)
        Me.lstPlans.Name = "lstPlans"
        Me.lstPlans.Size = New System.Drawing.Size(150, 364)
        Me.lstPlans.TabIndex = 1
        '
        'lblSections
        '
        Me.lblSections.AutoSize = True
        Me.lblSections.Location = New System.Drawing.Point(174, 9)
        Me.lblSections.Name = "lblSections"
        Me.lblSections.TabIndex = 2
        Me.lblSections.Text = "Sections:"
        '
        'lstSections
        '
        Me.lstSections.CheckOnClick = True
        Me.lstSections.FormattingEnabled = True
        Me.lstSections.Items.AddRange(New Object() {"Section A", "Section B", "Section C", "Section D", "Section Rx"})
        Me.lstSections.Location = New System.Drawing.Point(174, 28)
        Me.lstSections.Name = "lstSections"
        Me.lstSections.Size = New System.Drawing.Size(150, 94)
        Me.lstSections.TabIndex = 3
        '
        'chkData
        '
        Me.chkData.AutoSize = True
        Me.chkData.Checked = True
        Me.chkData.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkData.Location = New System.Drawing.Point(174, 130)
        Me.chkData.Name = "chkData"
        Me.chkData.TabIndex = 12
        Me.chkData.Text = "Data"
        '
        'chkNotes
        '
        Me.chkNotes.AutoSize = True
        Me.chkNotes.Checked = True
        Me.chkNotes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNotes.Location = New System.Drawing.Point(174, 153)
        Me.chkNotes.Name = "chkNotes"
        Me.chkNotes.TabIndex = 13
        Me.chkNotes.Text = "Notes"
        '
        'lblEvents
        '
        Me.lblEvents.AutoSize = True
        Me.lblEvents.Location = New System.Drawing.Point(174, 190)
        Me.lblEvents.Name = "lblEvents"
        Me.lblEvents.TabIndex = 4
        Me.lblEvents.Text = "History events:"
        '
        'lstEvents
        '
        Me.lstEvents.CheckOnClick = True
        Me.lstEvents.FormattingEnabled = True
        Me.lstEvents.Items.AddRange(New Object() {"Import", "Export", "Plan Update", "Bid Validation / Upload"})
        Me.lstEvents.Location = New System.Drawing.Point(174, 209)
        Me.lstEvents.Name = "lstEvents"
        Me.lstEvents.Size = New System.Drawing.Size(150, 79)
        Me.lstEvents.TabIndex = 5
        '
        'lblBCategories
        '
        Me.lblBCategories.AutoSize = True
        Me.lblBCategories.Location = New System.Drawing.Point(336, 9)
        Me.lblBCategories.Name = "lblBCategories"
        Me.lblBCategories.TabIndex = 6
        Me.lblBCategories.Text = "Section B categories:"
        '
        'lstBCategories
        '
        Me.lstBCategories.CheckOnClick = True
        Me.lstBCategories.FormattingEnabled = True
        Me.lstBCategories.Location = New System.Drawing.Point(336, 28)
        Me.lstBCategories.Name = "lstBCategories"
        Me.lstBCategories.Size = New System.Drawing.Size(330, 364)
        Me.lstBCategories.TabIndex = 7
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 398)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.TabIndex = 8
        Me.lblStatus.Text = ""
        '
        'btnDataReport
        '
        Me.btnDataReport.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnDataReport.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDataReport.ForeColor = System.Drawing.Color.White
        Me.btnDataReport.Location = New System.Drawing.Point(236, 420)
        Me.btnDataReport.Name = "btnDataReport"
        Me.btnDataReport.Size = New System.Drawing.Size(130, 30)
        Me.btnDataReport.TabIndex = 9
        Me.btnDataReport.Text = "Data Report"
        Me.btnDataReport.UseVisualStyleBackColor = False
        '
        'btnHistoryReport
        '
        Me.btnHistoryReport.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnHistoryReport.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHistoryReport.ForeColor = System.Drawing.Color.White
        Me.btnHistoryReport.Location = New System.Drawing.Point(376, 420)
        Me.btnHistoryReport.Name = "btnHistoryReport"
        Me.btnHistoryReport.Size = New System.Drawing.Size(130, 30)
        Me.btnHistoryReport.TabIndex = 10
        Me.btnHistoryReport.Text = "History Report"
        Me.btnHistoryReport.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(536, 420)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(130, 30)
        Me.btnClose.TabIndex = 11
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'frmDataReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(678, 462)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnHistoryReport)
        Me.Controls.Add(Me.btnDataReport)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lstEvents)
        Me.Controls.Add(Me.chkNotes)
        Me.Controls.Add(Me.chkData)
        Me.Controls.Add(Me.lblEvents)
        Me.Controls.Add(Me.lstBCategories)
        Me.Controls.Add(Me.lblBCategories)
        Me.Controls.Add(Me.lstSections)
        Me.Controls.Add(Me.lblSections)
        Me.Controls.Add(Me.lstPlans)
        Me.Controls.Add(Me.lblPlans)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDataReport"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Data/History Report"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPlans As System.Windows.Forms.Label
    Friend WithEvents lstPlans As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblSections As System.Windows.Forms.Label
    Friend WithEvents lstSections As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblBCategories As System.Windows.Forms.Label
    Friend WithEvents lstBCategories As System.Windows.Forms.CheckedListBox
    Friend WithEvents chkData As System.Windows.Forms.CheckBox
    Friend WithEvents chkNotes As System.Windows.Forms.CheckBox
    Friend WithEvents lblEvents As System.Windows.Forms.Label
    Friend WithEvents lstEvents As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnDataReport As System.Windows.Forms.Button
    Friend WithEvents btnHistoryReport As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
End Class
