<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlanMaintenance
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
        Me.dgvPlans = New System.Windows.Forms.DataGridView
        Me.colQID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colPlanName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colUser = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colOpen = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colC = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colRx = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        CType(Me.dgvPlans, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvPlans
        '
        Me.dgvPlans.AllowUserToAddRows = False
        Me.dgvPlans.AllowUserToDeleteRows = False
        Me.dgvPlans.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPlans.BackgroundColor = System.Drawing.Color.White
        Me.dgvPlans.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colQID, Me.colPlanName, Me.colUser, Me.colOpen, Me.colStatus, Me.colC, Me.colD, Me.colRx})
        Me.dgvPlans.Location = New System.Drawing.Point(12, 12)
        Me.dgvPlans.MultiSelect = False
        Me.dgvPlans.Name = "dgvPlans"
        Me.dgvPlans.ReadOnly = True
        Me.dgvPlans.RowHeadersVisible = False
        Me.dgvPlans.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPlans.Size = New System.Drawing.Size(820, 300)
        Me.dgvPlans.TabIndex = 0
        '
        'colQID
        '
        Me.colQID.HeaderText = "Plan ID"
        Me.colQID.Name = "colQID"
        Me.colQID.ReadOnly = True
        Me.colQID.Width = 90
        '
        'colPlanName
        '
        Me.colPlanName.HeaderText = "Plan Name"
        Me.colPlanName.Name = "colPlanName"
        Me.colPlanName.ReadOnly = True
        Me.colPlanName.Width = 200
        '
        'colUser
        '
        Me.colUser.HeaderText = "User"
        Me.colUser.Name = "colUser"
        Me.colUser.ReadOnly = True
        Me.colUser.Width = 90
        '
        'colOpen
        '
        Me.colOpen.HeaderText = "Open"
        Me.colOpen.Name = "colOpen"
        Me.colOpen.ReadOnly = True
        Me.colOpen.Width = 50
        '
        'colStatus
        '
        Me.colStatus.HeaderText = "Status"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        Me.colStatus.Width = 130
        '
        'colC
        '
        Me.colC.HeaderText = "Section C"
        Me.colC.Name = "colC"
        Me.colC.ReadOnly = True
        Me.colC.Width = 80
        '
        'colD
        '
        Me.colD.HeaderText = "Section D"
        Me.colD.Name = "colD"
        Me.colD.ReadOnly = True
        Me.colD.Width = 80
        '
        'colRx
        '
        Me.colRx.HeaderText = "Rx"
        Me.colRx.Name = "colRx"
        Me.colRx.ReadOnly = True
        Me.colRx.Width = 80
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnReset.Location = New System.Drawing.Point(12, 322)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(130, 28)
        Me.btnReset.TabIndex = 1
        Me.btnReset.Text = "Reset Open Flag"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(742, 322)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(90, 28)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        '
        'frmPlanMaintenance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(844, 362)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.dgvPlans)
        Me.MinimizeBox = False
        Me.Name = "frmPlanMaintenance"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Plan Maintenance"
        CType(Me.dgvPlans, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvPlans As System.Windows.Forms.DataGridView
    Friend WithEvents colQID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPlanName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUser As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOpen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRx As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
