<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUploadErrorList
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
        Me.rtbErrorList = New System.Windows.Forms.RichTextBox
        Me.lblUpload = New System.Windows.Forms.Label
        Me.rdbUploadTrue = New System.Windows.Forms.RadioButton
        Me.txtUploadConfirm = New System.Windows.Forms.TextBox
        Me.rdbUploadFalse = New System.Windows.Forms.RadioButton
        Me.btnOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'rtbErrorList
        '
        Me.rtbErrorList.BackColor = System.Drawing.Color.White
        Me.rtbErrorList.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbErrorList.Location = New System.Drawing.Point(12, 12)
        Me.rtbErrorList.Name = "rtbErrorList"
        Me.rtbErrorList.ReadOnly = True
        Me.rtbErrorList.Size = New System.Drawing.Size(560, 290)
        Me.rtbErrorList.TabIndex = 0
        Me.rtbErrorList.Text = ""
        '
        'lblUpload
        '
        Me.lblUpload.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpload.Location = New System.Drawing.Point(22, 20)
        Me.lblUpload.Name = "lblUpload"
        Me.lblUpload.Size = New System.Drawing.Size(540, 45)
        Me.lblUpload.TabIndex = 1
        Me.lblUpload.Text = "Was the upload file PBPUPLOD2022.ZIP uploaded in HPMS?  If it was, enter the confirmation number HPMS gave for the upload."
        Me.lblUpload.Visible = False
        '
        'rdbUploadTrue
        '
        Me.rdbUploadTrue.AutoSize = True
        Me.rdbUploadTrue.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbUploadTrue.Location = New System.Drawing.Point(40, 75)
        Me.rdbUploadTrue.Name = "rdbUploadTrue"
        Me.rdbUploadTrue.Size = New System.Drawing.Size(240, 19)
        Me.rdbUploadTrue.TabIndex = 2
        Me.rdbUploadTrue.Text = "Yes, uploaded.  Confirmation number:"
        Me.rdbUploadTrue.Visible = False
        '
        'txtUploadConfirm
        '
        Me.txtUploadConfirm.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUploadConfirm.Location = New System.Drawing.Point(60, 102)
        Me.txtUploadConfirm.Name = "txtUploadConfirm"
        Me.txtUploadConfirm.Size = New System.Drawing.Size(250, 21)
        Me.txtUploadConfirm.TabIndex = 3
        Me.txtUploadConfirm.Visible = False
        '
        'rdbUploadFalse
        '
        Me.rdbUploadFalse.AutoSize = True
        Me.rdbUploadFalse.Checked = True
        Me.rdbUploadFalse.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbUploadFalse.Location = New System.Drawing.Point(40, 140)
        Me.rdbUploadFalse.Name = "rdbUploadFalse"
        Me.rdbUploadFalse.Size = New System.Drawing.Size(180, 19)
        Me.rdbUploadFalse.TabIndex = 4
        Me.rdbUploadFalse.TabStop = True
        Me.rdbUploadFalse.Text = "No, not uploaded yet."
        Me.rdbUploadFalse.Visible = False
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.Color.White
        Me.btnOK.Location = New System.Drawing.Point(248, 315)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 30)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'frmUploadErrorList
        '
        Me.AccessibleName = "Bid Validation"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(584, 372)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rdbUploadFalse)
        Me.Controls.Add(Me.txtUploadConfirm)
        Me.Controls.Add(Me.rdbUploadTrue)
        Me.Controls.Add(Me.lblUpload)
        Me.Controls.Add(Me.rtbErrorList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUploadErrorList"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Bid Validation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rtbErrorList As System.Windows.Forms.RichTextBox
    Friend WithEvents lblUpload As System.Windows.Forms.Label
    Friend WithEvents rdbUploadTrue As System.Windows.Forms.RadioButton
    Friend WithEvents txtUploadConfirm As System.Windows.Forms.TextBox
    Friend WithEvents rdbUploadFalse As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
