<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCopyPriorYear
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCopyPriorYear))
        Me.gbStep1 = New System.Windows.Forms.GroupBox()
        Me.lsttoplan = New System.Windows.Forms.ListView()
        Me.lstqidto = New System.Windows.Forms.ListBox()
        Me.lstqid = New System.Windows.Forms.ListBox()
        Me.lstplantype = New System.Windows.Forms.ListBox()
        Me.lstorgtype = New System.Windows.Forms.ListBox()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.lstfromplan = New System.Windows.Forms.ListView()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.gbStep4 = New System.Windows.Forms.GroupBox()
        Me.btnCopyPlan = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbStep1.SuspendLayout()
        Me.gbStep4.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbStep1
        '
        Me.gbStep1.BackColor = System.Drawing.Color.White
        Me.gbStep1.Controls.Add(Me.lsttoplan)
        Me.gbStep1.Controls.Add(Me.lstqidto)
        Me.gbStep1.Controls.Add(Me.lstqid)
        Me.gbStep1.Controls.Add(Me.lstplantype)
        Me.gbStep1.Controls.Add(Me.lstorgtype)
        Me.gbStep1.Controls.Add(Me.lblTo)
        Me.gbStep1.Controls.Add(Me.lstfromplan)
        Me.gbStep1.Location = New System.Drawing.Point(8, 2)
        Me.gbStep1.Name = "gbStep1"
        Me.gbStep1.Size = New System.Drawing.Size(776, 158)
        Me.gbStep1.TabIndex = 1
        Me.gbStep1.TabStop = False
        Me.gbStep1.Text = "Step 1:  Select Source Plan (from previous year) and Destination Plan (in current" & _
    " year)"
        '
        'lsttoplan
        '
        Me.lsttoplan.AccessibleDescription = ""
        Me.lsttoplan.AccessibleName = "Select plan to copy to"
        Me.lsttoplan.BackColor = System.Drawing.Color.White
        Me.lsttoplan.FullRowSelect = True
        Me.lsttoplan.Location = New System.Drawing.Point(402, 19)
        Me.lsttoplan.MultiSelect = False
        Me.lsttoplan.Name = "lsttoplan"
        Me.lsttoplan.Size = New System.Drawing.Size(364, 133)
        Me.lsttoplan.TabIndex = 18
        Me.lsttoplan.UseCompatibleStateImageBehavior = False
        '
        'lstqidto
        '
        Me.lstqidto.BackColor = System.Drawing.Color.White
        Me.lstqidto.FormattingEnabled = True
        Me.lstqidto.Location = New System.Drawing.Point(435, 74)
        Me.lstqidto.Name = "lstqidto"
        Me.lstqidto.Size = New System.Drawing.Size(88, 17)
        Me.lstqidto.TabIndex = 16
        Me.lstqidto.Visible = False
        '
        'lstqid
        '
        Me.lstqid.BackColor = System.Drawing.Color.White
        Me.lstqid.FormattingEnabled = True
        Me.lstqid.Location = New System.Drawing.Point(146, 107)
        Me.lstqid.Name = "lstqid"
        Me.lstqid.Size = New System.Drawing.Size(88, 17)
        Me.lstqid.TabIndex = 15
        Me.lstqid.Visible = False
        '
        'lstplantype
        '
        Me.lstplantype.BackColor = System.Drawing.Color.White
        Me.lstplantype.FormattingEnabled = True
        Me.lstplantype.Location = New System.Drawing.Point(146, 84)
        Me.lstplantype.Name = "lstplantype"
        Me.lstplantype.Size = New System.Drawing.Size(88, 17)
        Me.lstplantype.TabIndex = 14
        Me.lstplantype.Visible = False
        '
        'lstorgtype
        '
        Me.lstorgtype.BackColor = System.Drawing.Color.White
        Me.lstorgtype.FormattingEnabled = True
        Me.lstorgtype.Location = New System.Drawing.Point(146, 61)
        Me.lstorgtype.Name = "lstorgtype"
        Me.lstorgtype.Size = New System.Drawing.Size(88, 17)
        Me.lstorgtype.TabIndex = 13
        Me.lstorgtype.Visible = False
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.BackColor = System.Drawing.Color.White
        Me.lblTo.Location = New System.Drawing.Point(376, 74)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(20, 13)
        Me.lblTo.TabIndex = 2
        Me.lblTo.Text = "To"
        '
        'lstfromplan
        '
        Me.lstfromplan.AccessibleDescription = ""
        Me.lstfromplan.AccessibleName = "Select plan to copy from"
        Me.lstfromplan.BackColor = System.Drawing.Color.White
        Me.lstfromplan.FullRowSelect = True
        Me.lstfromplan.Location = New System.Drawing.Point(6, 19)
        Me.lstfromplan.MultiSelect = False
        Me.lstfromplan.Name = "lstfromplan"
        Me.lstfromplan.Size = New System.Drawing.Size(364, 133)
        Me.lstfromplan.TabIndex = 17
        Me.lstfromplan.UseCompatibleStateImageBehavior = False
        '
        'btnClose
        '
        Me.btnClose.AccessibleName = "Close"
        Me.btnClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnClose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(721, 203)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(63, 31)
        Me.btnClose.TabIndex = 10
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'gbStep4
        '
        Me.gbStep4.BackColor = System.Drawing.Color.White
        Me.gbStep4.Controls.Add(Me.btnCopyPlan)
        Me.gbStep4.Location = New System.Drawing.Point(8, 166)
        Me.gbStep4.Name = "gbStep4"
        Me.gbStep4.Size = New System.Drawing.Size(140, 73)
        Me.gbStep4.TabIndex = 9
        Me.gbStep4.TabStop = False
        Me.gbStep4.Text = "Step 2:  Click to Copy"
        '
        'btnCopyPlan
        '
        Me.btnCopyPlan.AccessibleName = "Step 3: Go Copy"
        Me.btnCopyPlan.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnCopyPlan.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnCopyPlan.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopyPlan.ForeColor = System.Drawing.Color.White
        Me.btnCopyPlan.Location = New System.Drawing.Point(16, 30)
        Me.btnCopyPlan.Name = "btnCopyPlan"
        Me.btnCopyPlan.Size = New System.Drawing.Size(100, 31)
        Me.btnCopyPlan.TabIndex = 0
        Me.btnCopyPlan.Text = "Go Copy"
        Me.btnCopyPlan.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AccessibleName = "HPMS Help Desk"
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(163, 221)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "placeholder"
        '
        'Label1
        '
        Me.Label1.AccessibleName = "HPMS Help Desk"
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(154, 166)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(561, 55)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'frmCopyPriorYear
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(793, 246)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.gbStep4)
        Me.Controls.Add(Me.gbStep1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCopyPriorYear"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "PBP (Previous Year) Plan Copy"
        Me.gbStep1.ResumeLayout(False)
        Me.gbStep1.PerformLayout()
        Me.gbStep4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbStep1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents gbStep4 As System.Windows.Forms.GroupBox
    Friend WithEvents btnCopyPlan As System.Windows.Forms.Button
    Friend WithEvents lstplantype As System.Windows.Forms.ListBox
    Friend WithEvents lstorgtype As System.Windows.Forms.ListBox
    Friend WithEvents lstqid As System.Windows.Forms.ListBox
    Friend WithEvents lstqidto As System.Windows.Forms.ListBox
    Friend WithEvents lsttoplan As System.Windows.Forms.ListView
    Friend WithEvents lstfromplan As System.Windows.Forms.ListView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
