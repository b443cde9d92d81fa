<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalcDailyCopay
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalcDailyCopay))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblContractId = New System.Windows.Forms.Label()
        Me.lblPlanId = New System.Windows.Forms.Label()
        Me.lblSegmentId = New System.Windows.Forms.Label()
        Me.chkStdRetail = New System.Windows.Forms.CheckBox()
        Me.chkStdPrefRetail = New System.Windows.Forms.CheckBox()
        Me.chkOutOfNetwork = New System.Windows.Forms.CheckBox()
        Me.chkLTCDrugs = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbStdRetail1M = New System.Windows.Forms.ComboBox()
        Me.cmbStdPrefRetail1M = New System.Windows.Forms.ComboBox()
        Me.cmbOutOfNetwork1M = New System.Windows.Forms.ComboBox()
        Me.cmbLTCDrugs1M = New System.Windows.Forms.ComboBox()
        Me.cmbStdRetail2M = New System.Windows.Forms.ComboBox()
        Me.cmbStdPrefRetail2M = New System.Windows.Forms.ComboBox()
        Me.cmbOutOfNetworkOther = New System.Windows.Forms.ComboBox()
        Me.cmbStdPrefMailOrder2M = New System.Windows.Forms.ComboBox()
        Me.cmbStdMailOrder2M = New System.Windows.Forms.ComboBox()
        Me.cmbStdPrefMailOrder1M = New System.Windows.Forms.ComboBox()
        Me.cmbStdMailOrder1M = New System.Windows.Forms.ComboBox()
        Me.chkStdPrefMailOrder = New System.Windows.Forms.CheckBox()
        Me.chkStdMailOrder = New System.Windows.Forms.CheckBox()
        Me.cmbStdPrefMailOrder3M = New System.Windows.Forms.ComboBox()
        Me.cmbStdMailOrder3M = New System.Windows.Forms.ComboBox()
        Me.cmbStdPrefRetail3M = New System.Windows.Forms.ComboBox()
        Me.cmbStdRetail3M = New System.Windows.Forms.ComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(361, 277)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 35
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(442, 277)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 36
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Contract:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Plan:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Segment:"
        '
        'lblContractId
        '
        Me.lblContractId.AutoSize = True
        Me.lblContractId.Location = New System.Drawing.Point(70, 10)
        Me.lblContractId.Name = "lblContractId"
        Me.lblContractId.Size = New System.Drawing.Size(39, 13)
        Me.lblContractId.TabIndex = 3
        Me.lblContractId.Text = "H1234"
        '
        'lblPlanId
        '
        Me.lblPlanId.AutoSize = True
        Me.lblPlanId.Location = New System.Drawing.Point(70, 32)
        Me.lblPlanId.Name = "lblPlanId"
        Me.lblPlanId.Size = New System.Drawing.Size(25, 13)
        Me.lblPlanId.TabIndex = 5
        Me.lblPlanId.Text = "001"
        '
        'lblSegmentId
        '
        Me.lblSegmentId.AutoSize = True
        Me.lblSegmentId.Location = New System.Drawing.Point(70, 54)
        Me.lblSegmentId.Name = "lblSegmentId"
        Me.lblSegmentId.Size = New System.Drawing.Size(27, 13)
        Me.lblSegmentId.TabIndex = 7
        Me.lblSegmentId.Text = "N/A"
        '
        'chkStdRetail
        '
        Me.chkStdRetail.AutoSize = True
        Me.chkStdRetail.Location = New System.Drawing.Point(14, 138)
        Me.chkStdRetail.Name = "chkStdRetail"
        Me.chkStdRetail.Size = New System.Drawing.Size(99, 17)
        Me.chkStdRetail.TabIndex = 14
        Me.chkStdRetail.Text = "Standard Retail"
        Me.chkStdRetail.UseVisualStyleBackColor = True
        '
        'chkStdPrefRetail
        '
        Me.chkStdPrefRetail.AutoSize = True
        Me.chkStdPrefRetail.Location = New System.Drawing.Point(14, 161)
        Me.chkStdPrefRetail.Name = "chkStdPrefRetail"
        Me.chkStdPrefRetail.Size = New System.Drawing.Size(183, 17)
        Me.chkStdPrefRetail.TabIndex = 18
        Me.chkStdPrefRetail.Text = "Standard Retail / Preferred Retail"
        Me.chkStdPrefRetail.UseVisualStyleBackColor = True
        '
        'chkOutOfNetwork
        '
        Me.chkOutOfNetwork.AutoSize = True
        Me.chkOutOfNetwork.Location = New System.Drawing.Point(14, 230)
        Me.chkOutOfNetwork.Name = "chkOutOfNetwork"
        Me.chkOutOfNetwork.Size = New System.Drawing.Size(98, 17)
        Me.chkOutOfNetwork.TabIndex = 30
        Me.chkOutOfNetwork.Text = "Out-of-Network"
        Me.chkOutOfNetwork.UseVisualStyleBackColor = True
        '
        'chkLTCDrugs
        '
        Me.chkLTCDrugs.AutoSize = True
        Me.chkLTCDrugs.Location = New System.Drawing.Point(14, 253)
        Me.chkLTCDrugs.Name = "chkLTCDrugs"
        Me.chkLTCDrugs.Size = New System.Drawing.Size(133, 17)
        Me.chkLTCDrugs.TabIndex = 33
        Me.chkLTCDrugs.Text = "Long-Term Care Drugs"
        Me.chkLTCDrugs.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(219, 106)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "1-month"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(296, 106)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(50, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "2-months"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(375, 106)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "3-months"
        '
        'cmbStdRetail1M
        '
        Me.cmbStdRetail1M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdRetail1M.FormattingEnabled = True
        Me.cmbStdRetail1M.Location = New System.Drawing.Point(206, 136)
        Me.cmbStdRetail1M.Name = "cmbStdRetail1M"
        Me.cmbStdRetail1M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdRetail1M.TabIndex = 15
        '
        'cmbStdPrefRetail1M
        '
        Me.cmbStdPrefRetail1M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdPrefRetail1M.FormattingEnabled = True
        Me.cmbStdPrefRetail1M.Location = New System.Drawing.Point(206, 159)
        Me.cmbStdPrefRetail1M.Name = "cmbStdPrefRetail1M"
        Me.cmbStdPrefRetail1M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdPrefRetail1M.TabIndex = 19
        '
        'cmbOutOfNetwork1M
        '
        Me.cmbOutOfNetwork1M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOutOfNetwork1M.FormattingEnabled = True
        Me.cmbOutOfNetwork1M.Location = New System.Drawing.Point(206, 228)
        Me.cmbOutOfNetwork1M.Name = "cmbOutOfNetwork1M"
        Me.cmbOutOfNetwork1M.Size = New System.Drawing.Size(73, 21)
        Me.cmbOutOfNetwork1M.TabIndex = 31
        '
        'cmbLTCDrugs1M
        '
        Me.cmbLTCDrugs1M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLTCDrugs1M.FormattingEnabled = True
        Me.cmbLTCDrugs1M.Location = New System.Drawing.Point(206, 251)
        Me.cmbLTCDrugs1M.Name = "cmbLTCDrugs1M"
        Me.cmbLTCDrugs1M.Size = New System.Drawing.Size(73, 21)
        Me.cmbLTCDrugs1M.TabIndex = 34
        '
        'cmbStdRetail2M
        '
        Me.cmbStdRetail2M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdRetail2M.FormattingEnabled = True
        Me.cmbStdRetail2M.Location = New System.Drawing.Point(285, 136)
        Me.cmbStdRetail2M.Name = "cmbStdRetail2M"
        Me.cmbStdRetail2M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdRetail2M.TabIndex = 16
        '
        'cmbStdPrefRetail2M
        '
        Me.cmbStdPrefRetail2M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdPrefRetail2M.FormattingEnabled = True
        Me.cmbStdPrefRetail2M.Location = New System.Drawing.Point(285, 159)
        Me.cmbStdPrefRetail2M.Name = "cmbStdPrefRetail2M"
        Me.cmbStdPrefRetail2M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdPrefRetail2M.TabIndex = 20
        '
        'cmbOutOfNetworkOther
        '
        Me.cmbOutOfNetworkOther.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOutOfNetworkOther.FormattingEnabled = True
        Me.cmbOutOfNetworkOther.Location = New System.Drawing.Point(443, 228)
        Me.cmbOutOfNetworkOther.Name = "cmbOutOfNetworkOther"
        Me.cmbOutOfNetworkOther.Size = New System.Drawing.Size(73, 21)
        Me.cmbOutOfNetworkOther.TabIndex = 32
        '
        'cmbStdPrefMailOrder2M
        '
        Me.cmbStdPrefMailOrder2M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdPrefMailOrder2M.FormattingEnabled = True
        Me.cmbStdPrefMailOrder2M.Location = New System.Drawing.Point(285, 205)
        Me.cmbStdPrefMailOrder2M.Name = "cmbStdPrefMailOrder2M"
        Me.cmbStdPrefMailOrder2M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdPrefMailOrder2M.TabIndex = 28
        '
        'cmbStdMailOrder2M
        '
        Me.cmbStdMailOrder2M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdMailOrder2M.FormattingEnabled = True
        Me.cmbStdMailOrder2M.Location = New System.Drawing.Point(285, 182)
        Me.cmbStdMailOrder2M.Name = "cmbStdMailOrder2M"
        Me.cmbStdMailOrder2M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdMailOrder2M.TabIndex = 24
        '
        'cmbStdPrefMailOrder1M
        '
        Me.cmbStdPrefMailOrder1M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdPrefMailOrder1M.FormattingEnabled = True
        Me.cmbStdPrefMailOrder1M.Location = New System.Drawing.Point(206, 205)
        Me.cmbStdPrefMailOrder1M.Name = "cmbStdPrefMailOrder1M"
        Me.cmbStdPrefMailOrder1M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdPrefMailOrder1M.TabIndex = 27
        '
        'cmbStdMailOrder1M
        '
        Me.cmbStdMailOrder1M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdMailOrder1M.FormattingEnabled = True
        Me.cmbStdMailOrder1M.Location = New System.Drawing.Point(206, 182)
        Me.cmbStdMailOrder1M.Name = "cmbStdMailOrder1M"
        Me.cmbStdMailOrder1M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdMailOrder1M.TabIndex = 23
        '
        'chkStdPrefMailOrder
        '
        Me.chkStdPrefMailOrder.AutoSize = True
        Me.chkStdPrefMailOrder.Location = New System.Drawing.Point(14, 207)
        Me.chkStdPrefMailOrder.Name = "chkStdPrefMailOrder"
        Me.chkStdPrefMailOrder.Size = New System.Drawing.Size(174, 17)
        Me.chkStdPrefMailOrder.TabIndex = 26
        Me.chkStdPrefMailOrder.Text = "Standard / Preferred Mail-Order"
        Me.chkStdPrefMailOrder.UseVisualStyleBackColor = True
        '
        'chkStdMailOrder
        '
        Me.chkStdMailOrder.AutoSize = True
        Me.chkStdMailOrder.Location = New System.Drawing.Point(14, 184)
        Me.chkStdMailOrder.Name = "chkStdMailOrder"
        Me.chkStdMailOrder.Size = New System.Drawing.Size(120, 17)
        Me.chkStdMailOrder.TabIndex = 22
        Me.chkStdMailOrder.Text = "Standard Mail-Order"
        Me.chkStdMailOrder.UseVisualStyleBackColor = True
        '
        'cmbStdPrefMailOrder3M
        '
        Me.cmbStdPrefMailOrder3M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdPrefMailOrder3M.FormattingEnabled = True
        Me.cmbStdPrefMailOrder3M.Location = New System.Drawing.Point(364, 205)
        Me.cmbStdPrefMailOrder3M.Name = "cmbStdPrefMailOrder3M"
        Me.cmbStdPrefMailOrder3M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdPrefMailOrder3M.TabIndex = 29
        '
        'cmbStdMailOrder3M
        '
        Me.cmbStdMailOrder3M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdMailOrder3M.FormattingEnabled = True
        Me.cmbStdMailOrder3M.Location = New System.Drawing.Point(364, 182)
        Me.cmbStdMailOrder3M.Name = "cmbStdMailOrder3M"
        Me.cmbStdMailOrder3M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdMailOrder3M.TabIndex = 25
        '
        'cmbStdPrefRetail3M
        '
        Me.cmbStdPrefRetail3M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdPrefRetail3M.FormattingEnabled = True
        Me.cmbStdPrefRetail3M.Location = New System.Drawing.Point(364, 159)
        Me.cmbStdPrefRetail3M.Name = "cmbStdPrefRetail3M"
        Me.cmbStdPrefRetail3M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdPrefRetail3M.TabIndex = 21
        '
        'cmbStdRetail3M
        '
        Me.cmbStdRetail3M.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStdRetail3M.FormattingEnabled = True
        Me.cmbStdRetail3M.Location = New System.Drawing.Point(364, 136)
        Me.cmbStdRetail3M.Name = "cmbStdRetail3M"
        Me.cmbStdRetail3M.Size = New System.Drawing.Size(73, 21)
        Me.cmbStdRetail3M.TabIndex = 17
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblContractId)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.lblPlanId)
        Me.Panel1.Controls.Add(Me.lblSegmentId)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(132, 83)
        Me.Panel1.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(452, 106)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(55, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Other Day"
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Location = New System.Drawing.Point(12, 101)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(75, 23)
        Me.btnSelectAll.TabIndex = 9
        Me.btnSelectAll.Text = "Select All"
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(193, 12)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(323, 69)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = resources.GetString("Label8.Text")
        '
        'frmCalcDailyCopay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(529, 312)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.btnSelectAll)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmbStdPrefMailOrder3M)
        Me.Controls.Add(Me.cmbStdMailOrder3M)
        Me.Controls.Add(Me.cmbStdPrefRetail3M)
        Me.Controls.Add(Me.cmbStdRetail3M)
        Me.Controls.Add(Me.cmbStdPrefMailOrder2M)
        Me.Controls.Add(Me.cmbStdMailOrder2M)
        Me.Controls.Add(Me.cmbStdPrefMailOrder1M)
        Me.Controls.Add(Me.cmbStdMailOrder1M)
        Me.Controls.Add(Me.chkStdPrefMailOrder)
        Me.Controls.Add(Me.chkStdMailOrder)
        Me.Controls.Add(Me.cmbOutOfNetworkOther)
        Me.Controls.Add(Me.cmbStdPrefRetail2M)
        Me.Controls.Add(Me.cmbStdRetail2M)
        Me.Controls.Add(Me.cmbLTCDrugs1M)
        Me.Controls.Add(Me.cmbOutOfNetwork1M)
        Me.Controls.Add(Me.cmbStdPrefRetail1M)
        Me.Controls.Add(Me.cmbStdRetail1M)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkLTCDrugs)
        Me.Controls.Add(Me.chkOutOfNetwork)
        Me.Controls.Add(Me.chkStdPrefRetail)
        Me.Controls.Add(Me.chkStdRetail)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCalcDailyCopay"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Auto-Populate Location Supplies"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblContractId As System.Windows.Forms.Label
    Friend WithEvents lblPlanId As System.Windows.Forms.Label
    Friend WithEvents lblSegmentId As System.Windows.Forms.Label
    Friend WithEvents chkStdRetail As System.Windows.Forms.CheckBox
    Friend WithEvents chkStdPrefRetail As System.Windows.Forms.CheckBox
    Friend WithEvents chkOutOfNetwork As System.Windows.Forms.CheckBox
    Friend WithEvents chkLTCDrugs As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbStdRetail1M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStdPrefRetail1M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbOutOfNetwork1M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbLTCDrugs1M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStdRetail2M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStdPrefRetail2M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbOutOfNetworkOther As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStdPrefMailOrder2M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStdMailOrder2M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStdPrefMailOrder1M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStdMailOrder1M As System.Windows.Forms.ComboBox
    Friend WithEvents chkStdPrefMailOrder As System.Windows.Forms.CheckBox
    Friend WithEvents chkStdMailOrder As System.Windows.Forms.CheckBox
    Friend WithEvents cmbStdPrefMailOrder3M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStdMailOrder3M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStdPrefRetail3M As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStdRetail3M As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
End Class
