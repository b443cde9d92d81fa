<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
        Me.GBAccessibility = New System.Windows.Forms.GroupBox
        Me.chkSBColor = New System.Windows.Forms.CheckBox
        Me.chkSAPI = New System.Windows.Forms.CheckBox
        Me.gbStartup = New System.Windows.Forms.GroupBox
        Me.chkNoPBPManagementInstructions = New System.Windows.Forms.CheckBox
        Me.chkNoSplash = New System.Windows.Forms.CheckBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.GBAccessibility.SuspendLayout()
        Me.gbStartup.SuspendLayout()
        Me.SuspendLayout()
        '
        'GBAccessibility
        '
        Me.GBAccessibility.AccessibleName = "Accessibility options"
        Me.GBAccessibility.BackColor = System.Drawing.Color.White
        Me.GBAccessibility.Controls.Add(Me.chkSBColor)
        Me.GBAccessibility.Controls.Add(Me.chkSAPI)
        Me.GBAccessibility.Location = New System.Drawing.Point(13, 18)
        Me.GBAccessibility.Name = "GBAccessibility"
        Me.GBAccessibility.Size = New System.Drawing.Size(476, 83)
        Me.GBAccessibility.TabIndex = 0
        Me.GBAccessibility.TabStop = False
        Me.GBAccessibility.Text = "Accessibility"
        '
        'chkSBColor
        '
        Me.chkSBColor.AccessibleName = "Display all PBP variables in Blue"
        Me.chkSBColor.BackColor = System.Drawing.Color.White
        Me.chkSBColor.Location = New System.Drawing.Point(20, 46)
        Me.chkSBColor.Name = "chkSBColor"
        Me.chkSBColor.Size = New System.Drawing.Size(337, 33)
        Me.chkSBColor.TabIndex = 1
        Me.chkSBColor.Text = "Display all PBP variables in Blue"
        Me.chkSBColor.UseVisualStyleBackColor = False
        '
        'chkSAPI
        '
        Me.chkSAPI.AccessibleName = "Enable 508 Accessibility Options"
        Me.chkSAPI.AutoSize = True
        Me.chkSAPI.BackColor = System.Drawing.Color.White
        Me.chkSAPI.Location = New System.Drawing.Point(20, 23)
        Me.chkSAPI.Name = "chkSAPI"
        Me.chkSAPI.Size = New System.Drawing.Size(179, 17)
        Me.chkSAPI.TabIndex = 0
        Me.chkSAPI.Text = "Enable 508 Accessibility Options"
        Me.chkSAPI.UseVisualStyleBackColor = False
        '
        'gbStartup
        '
        Me.gbStartup.AccessibleName = "Startup options"
        Me.gbStartup.BackColor = System.Drawing.Color.White
        Me.gbStartup.Controls.Add(Me.chkNoPBPManagementInstructions)
        Me.gbStartup.Controls.Add(Me.chkNoSplash)
        Me.gbStartup.Location = New System.Drawing.Point(13, 107)
        Me.gbStartup.Name = "gbStartup"
        Me.gbStartup.Size = New System.Drawing.Size(476, 69)
        Me.gbStartup.TabIndex = 2
        Me.gbStartup.TabStop = False
        Me.gbStartup.Text = "Startup"
        '
        'chkNoPBPManagementInstructions
        '
        Me.chkNoPBPManagementInstructions.AutoSize = True
        Me.chkNoPBPManagementInstructions.Location = New System.Drawing.Point(20, 42)
        Me.chkNoPBPManagementInstructions.Name = "chkNoPBPManagementInstructions"
        Me.chkNoPBPManagementInstructions.Size = New System.Drawing.Size(331, 17)
        Me.chkNoPBPManagementInstructions.TabIndex = 1
        Me.chkNoPBPManagementInstructions.Text = "Do not Display PBP Management Screen Data Entry Instructions"
        Me.chkNoPBPManagementInstructions.UseVisualStyleBackColor = True
        '
        'chkNoSplash
        '
        Me.chkNoSplash.AccessibleName = "Do not display PBP Splash Screen"
        Me.chkNoSplash.AutoSize = True
        Me.chkNoSplash.BackColor = System.Drawing.Color.White
        Me.chkNoSplash.Location = New System.Drawing.Point(20, 19)
        Me.chkNoSplash.Name = "chkNoSplash"
        Me.chkNoSplash.Size = New System.Drawing.Size(189, 17)
        Me.chkNoSplash.TabIndex = 0
        Me.chkNoSplash.Text = "Do not display PBP Splash Screen"
        Me.chkNoSplash.UseVisualStyleBackColor = False
        '
        'btnOK
        '
        Me.btnOK.AccessibleName = "OK"
        Me.btnOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.Color.White
        Me.btnOK.Location = New System.Drawing.Point(329, 182)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(72, 29)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleName = "Cancel"
        Me.btnCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnCancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.btnCancel.Location = New System.Drawing.Point(422, 182)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(69, 29)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'frmOptions
        '
        Me.AcceptButton = Me.btnOK
        Me.AccessibleName = "PBP Options window"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(504, 225)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gbStartup)
        Me.Controls.Add(Me.GBAccessibility)
        Me.HelpButton = True
        Me.Name = "frmOptions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PBP Options"
        Me.GBAccessibility.ResumeLayout(False)
        Me.GBAccessibility.PerformLayout()
        Me.gbStartup.ResumeLayout(False)
        Me.gbStartup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GBAccessibility As System.Windows.Forms.GroupBox
    Friend WithEvents chkSAPI As System.Windows.Forms.CheckBox
    Friend WithEvents chkSBColor As System.Windows.Forms.CheckBox
    Friend WithEvents gbStartup As System.Windows.Forms.GroupBox
    Friend WithEvents chkNoSplash As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkNoPBPManagementInstructions As System.Windows.Forms.CheckBox
End Class
