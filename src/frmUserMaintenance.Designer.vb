<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserMaintenance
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
        Me.dgvUsers = New System.Windows.Forms.DataGridView
        Me.UID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ActionName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.isAdministrator = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.isReader = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.isWriter = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.pnlbottom = New System.Windows.Forms.Panel
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlbottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvUsers
        '
        Me.dgvUsers.AllowUserToAddRows = False
        Me.dgvUsers.AllowUserToDeleteRows = False
        Me.dgvUsers.BackgroundColor = System.Drawing.Color.White
        Me.dgvUsers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.UID, Me.ActionName, Me.isAdministrator, Me.isReader, Me.isWriter, Me.ID})
        Me.dgvUsers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvUsers.MultiSelect = False
        Me.dgvUsers.Name = "dgvUsers"
        Me.dgvUsers.RowHeadersVisible = False
        Me.dgvUsers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvUsers.TabIndex = 0
        '
        'UID
        '
        Me.UID.HeaderText = "User Name"
        Me.UID.Name = "UID"
        Me.UID.Width = 160
        '
        'ActionName
        '
        Me.ActionName.HeaderText = "Saved Name"
        Me.ActionName.Name = "ActionName"
        Me.ActionName.ReadOnly = True
        Me.ActionName.Visible = False
        Me.ActionName.Width = 10
        '
        'isAdministrator
        '
        Me.isAdministrator.HeaderText = "Super User"
        Me.isAdministrator.Name = "isAdministrator"
        Me.isAdministrator.ReadOnly = True
        Me.isAdministrator.Width = 80
        '
        'isReader
        '
        Me.isReader.HeaderText = "Logged In"
        Me.isReader.Name = "isReader"
        Me.isReader.ReadOnly = True
        Me.isReader.Width = 80
        '
        'isWriter
        '
        Me.isWriter.HeaderText = "isWriter"
        Me.isWriter.Name = "isWriter"
        Me.isWriter.ReadOnly = True
        Me.isWriter.Visible = False
        Me.isWriter.Width = 10
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.ReadOnly = True
        Me.ID.Visible = False
        Me.ID.Width = 10
        '
        'pnlbottom
        '
        Me.pnlbottom.Controls.Add(Me.btnAdd)
        Me.pnlbottom.Controls.Add(Me.btnDelete)
        Me.pnlbottom.Controls.Add(Me.btnReset)
        Me.pnlbottom.Controls.Add(Me.btnSave)
        Me.pnlbottom.Controls.Add(Me.btnCancel)
        Me.pnlbottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlbottom.Name = "pnlbottom"
        Me.pnlbottom.Size = New System.Drawing.Size(400, 44)
        Me.pnlbottom.TabIndex = 1
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(8, 8)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(70, 28)
        Me.btnAdd.TabIndex = 0
        Me.btnAdd.Text = "Add"
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(84, 8)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(70, 28)
        Me.btnDelete.TabIndex = 1
        Me.btnDelete.Text = "Delete"
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(160, 8)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(70, 28)
        Me.btnReset.TabIndex = 2
        Me.btnReset.Text = "Reset Login"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(236, 8)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(70, 28)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(312, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 28)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        '
        'frmUserMaintenance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(400, 300)
        Me.Controls.Add(Me.dgvUsers)
        Me.Controls.Add(Me.pnlbottom)
        Me.MinimizeBox = False
        Me.Name = "frmUserMaintenance"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "User Maintenance"
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlbottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvUsers As System.Windows.Forms.DataGridView
    Friend WithEvents UID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ActionName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents isAdministrator As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents isReader As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents isWriter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlbottom As System.Windows.Forms.Panel
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
