<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalibrationEditor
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CalibrationEditor))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblDescription = New System.Windows.Forms.Label
        Me.InfoProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.txtSpan = New System.Windows.Forms.TextBox
        Me.chkOnline = New System.Windows.Forms.CheckBox
        Me.txtCID = New System.Windows.Forms.TextBox
        Me.txtSpanReference = New System.Windows.Forms.TextBox
        Me.txtZeroReference = New System.Windows.Forms.TextBox
        Me.txtVendor = New System.Windows.Forms.TextBox
        Me.txtID = New System.Windows.Forms.TextBox
        Me.txtExpiration = New System.Windows.Forms.TextBox
        Me.lblSpan = New System.Windows.Forms.Label
        Me.lblCID = New System.Windows.Forms.Label
        Me.fraReferences = New System.Windows.Forms.GroupBox
        Me.lblZeroReference = New System.Windows.Forms.Label
        Me.lblSpanReference = New System.Windows.Forms.Label
        Me.fraPGVP = New System.Windows.Forms.GroupBox
        Me.lblGasCode = New System.Windows.Forms.Label
        Me.lblExpiration = New System.Windows.Forms.Label
        Me.lblID = New System.Windows.Forms.Label
        Me.lblVendor = New System.Windows.Forms.Label
        Me.txtGasCode = New System.Windows.Forms.TextBox
        Me.cmdGasCode = New System.Windows.Forms.Button
        CType(Me.InfoProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraReferences.SuspendLayout()
        Me.fraPGVP.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(221, 245)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(59, 26)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(286, 245)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(59, 26)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.Location = New System.Drawing.Point(3, 4)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(346, 19)
        Me.lblDescription.TabIndex = 2
        Me.lblDescription.Text = "(description)"
        '
        'InfoProvider
        '
        Me.InfoProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.InfoProvider.ContainerControl = Me
        Me.InfoProvider.Icon = CType(resources.GetObject("InfoProvider.Icon"), System.Drawing.Icon)
        '
        'txtSpan
        '
        Me.InfoProvider.SetError(Me.txtSpan, "Values")
        Me.txtSpan.Location = New System.Drawing.Point(98, 135)
        Me.txtSpan.Name = "txtSpan"
        Me.txtSpan.Size = New System.Drawing.Size(65, 20)
        Me.txtSpan.TabIndex = 14
        '
        'chkOnline
        '
        Me.chkOnline.AutoSize = True
        Me.InfoProvider.SetError(Me.chkOnline, "Values")
        Me.chkOnline.Location = New System.Drawing.Point(12, 113)
        Me.chkOnline.Name = "chkOnline"
        Me.chkOnline.Size = New System.Drawing.Size(56, 17)
        Me.chkOnline.TabIndex = 10
        Me.chkOnline.Text = "Online"
        Me.chkOnline.UseVisualStyleBackColor = True
        '
        'txtCID
        '
        Me.InfoProvider.SetError(Me.txtCID, "Values")
        Me.txtCID.Location = New System.Drawing.Point(84, 29)
        Me.txtCID.Name = "txtCID"
        Me.txtCID.Size = New System.Drawing.Size(49, 20)
        Me.txtCID.TabIndex = 9
        '
        'txtSpanReference
        '
        Me.InfoProvider.SetError(Me.txtSpanReference, "Values")
        Me.txtSpanReference.Location = New System.Drawing.Point(208, 19)
        Me.txtSpanReference.Name = "txtSpanReference"
        Me.txtSpanReference.Size = New System.Drawing.Size(70, 20)
        Me.txtSpanReference.TabIndex = 18
        '
        'txtZeroReference
        '
        Me.InfoProvider.SetError(Me.txtZeroReference, "Values")
        Me.txtZeroReference.Location = New System.Drawing.Point(44, 19)
        Me.txtZeroReference.Name = "txtZeroReference"
        Me.txtZeroReference.Size = New System.Drawing.Size(70, 20)
        Me.txtZeroReference.TabIndex = 20
        '
        'txtVendor
        '
        Me.InfoProvider.SetError(Me.txtVendor, "Values")
        Me.txtVendor.Location = New System.Drawing.Point(60, 21)
        Me.txtVendor.Name = "txtVendor"
        Me.txtVendor.Size = New System.Drawing.Size(74, 20)
        Me.txtVendor.TabIndex = 5
        '
        'txtID
        '
        Me.InfoProvider.SetError(Me.txtID, "Values")
        Me.txtID.Location = New System.Drawing.Point(228, 21)
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(102, 20)
        Me.txtID.TabIndex = 6
        '
        'txtExpiration
        '
        Me.InfoProvider.SetError(Me.txtExpiration, "Values")
        Me.txtExpiration.Location = New System.Drawing.Point(60, 44)
        Me.txtExpiration.Name = "txtExpiration"
        Me.txtExpiration.Size = New System.Drawing.Size(74, 20)
        Me.txtExpiration.TabIndex = 8
        '
        'lblSpan
        '
        Me.lblSpan.AutoSize = True
        Me.lblSpan.Location = New System.Drawing.Point(9, 138)
        Me.lblSpan.Name = "lblSpan"
        Me.lblSpan.Size = New System.Drawing.Size(87, 13)
        Me.lblSpan.TabIndex = 13
        Me.lblSpan.Text = "Instrument Span:"
        '
        'lblCID
        '
        Me.lblCID.AutoSize = True
        Me.lblCID.Location = New System.Drawing.Point(3, 32)
        Me.lblCID.Name = "lblCID"
        Me.lblCID.Size = New System.Drawing.Size(78, 13)
        Me.lblCID.TabIndex = 8
        Me.lblCID.Text = "Component ID:"
        '
        'fraReferences
        '
        Me.fraReferences.Controls.Add(Me.txtZeroReference)
        Me.fraReferences.Controls.Add(Me.lblZeroReference)
        Me.fraReferences.Controls.Add(Me.txtSpanReference)
        Me.fraReferences.Controls.Add(Me.lblSpanReference)
        Me.fraReferences.Location = New System.Drawing.Point(6, 55)
        Me.fraReferences.Name = "fraReferences"
        Me.fraReferences.Size = New System.Drawing.Size(349, 52)
        Me.fraReferences.TabIndex = 17
        Me.fraReferences.TabStop = False
        Me.fraReferences.Text = "Calibration Reference Values "
        '
        'lblZeroReference
        '
        Me.lblZeroReference.AutoSize = True
        Me.lblZeroReference.Location = New System.Drawing.Point(6, 22)
        Me.lblZeroReference.Name = "lblZeroReference"
        Me.lblZeroReference.Size = New System.Drawing.Size(32, 13)
        Me.lblZeroReference.TabIndex = 19
        Me.lblZeroReference.Text = "Zero:"
        '
        'lblSpanReference
        '
        Me.lblSpanReference.AutoSize = True
        Me.lblSpanReference.Location = New System.Drawing.Point(153, 22)
        Me.lblSpanReference.Name = "lblSpanReference"
        Me.lblSpanReference.Size = New System.Drawing.Size(49, 13)
        Me.lblSpanReference.TabIndex = 17
        Me.lblSpanReference.Text = "Upscale:"
        '
        'fraPGVP
        '
        Me.fraPGVP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraPGVP.Controls.Add(Me.cmdGasCode)
        Me.fraPGVP.Controls.Add(Me.txtGasCode)
        Me.fraPGVP.Controls.Add(Me.txtExpiration)
        Me.fraPGVP.Controls.Add(Me.txtID)
        Me.fraPGVP.Controls.Add(Me.txtVendor)
        Me.fraPGVP.Controls.Add(Me.lblGasCode)
        Me.fraPGVP.Controls.Add(Me.lblExpiration)
        Me.fraPGVP.Controls.Add(Me.lblID)
        Me.fraPGVP.Controls.Add(Me.lblVendor)
        Me.fraPGVP.Location = New System.Drawing.Point(6, 160)
        Me.fraPGVP.Name = "fraPGVP"
        Me.fraPGVP.Size = New System.Drawing.Size(349, 76)
        Me.fraPGVP.TabIndex = 18
        Me.fraPGVP.TabStop = False
        Me.fraPGVP.Text = "Protocol Gas Verification"
        '
        'lblGasCode
        '
        Me.lblGasCode.AutoSize = True
        Me.lblGasCode.Location = New System.Drawing.Point(153, 47)
        Me.lblGasCode.Name = "lblGasCode"
        Me.lblGasCode.Size = New System.Drawing.Size(57, 13)
        Me.lblGasCode.TabIndex = 3
        Me.lblGasCode.Text = "Gas Code:"
        '
        'lblExpiration
        '
        Me.lblExpiration.AutoSize = True
        Me.lblExpiration.Location = New System.Drawing.Point(6, 47)
        Me.lblExpiration.Name = "lblExpiration"
        Me.lblExpiration.Size = New System.Drawing.Size(56, 13)
        Me.lblExpiration.TabIndex = 2
        Me.lblExpiration.Text = "Expiration:"
        '
        'lblID
        '
        Me.lblID.AutoSize = True
        Me.lblID.Location = New System.Drawing.Point(153, 24)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(76, 13)
        Me.lblID.TabIndex = 1
        Me.lblID.Text = "Serial Number:"
        '
        'lblVendor
        '
        Me.lblVendor.AutoSize = True
        Me.lblVendor.Location = New System.Drawing.Point(6, 24)
        Me.lblVendor.Name = "lblVendor"
        Me.lblVendor.Size = New System.Drawing.Size(44, 13)
        Me.lblVendor.TabIndex = 0
        Me.lblVendor.Text = "Vendor:"
        '
        'txtGasCode
        '
        Me.txtGasCode.Location = New System.Drawing.Point(228, 44)
        Me.txtGasCode.Name = "txtGasCode"
        Me.txtGasCode.Size = New System.Drawing.Size(77, 20)
        Me.txtGasCode.TabIndex = 9
        '
        'cmdGasCode
        '
        Me.InfoProvider.SetError(Me.cmdGasCode, "Values")
        Me.cmdGasCode.Location = New System.Drawing.Point(305, 44)
        Me.cmdGasCode.Name = "cmdGasCode"
        Me.cmdGasCode.Size = New System.Drawing.Size(25, 20)
        Me.cmdGasCode.TabIndex = 10
        Me.cmdGasCode.Text = "..."
        Me.cmdGasCode.UseVisualStyleBackColor = True
        '
        'CalibrationEditor
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(353, 277)
        Me.ControlBox = False
        Me.Controls.Add(Me.fraReferences)
        Me.Controls.Add(Me.txtSpan)
        Me.Controls.Add(Me.lblSpan)
        Me.Controls.Add(Me.chkOnline)
        Me.Controls.Add(Me.txtCID)
        Me.Controls.Add(Me.lblCID)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.fraPGVP)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CalibrationEditor"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Calibrations - Breeze75"
        CType(Me.InfoProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraReferences.ResumeLayout(False)
        Me.fraReferences.PerformLayout()
        Me.fraPGVP.ResumeLayout(False)
        Me.fraPGVP.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents InfoProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents txtSpan As System.Windows.Forms.TextBox
    Friend WithEvents lblSpan As System.Windows.Forms.Label
    Friend WithEvents chkOnline As System.Windows.Forms.CheckBox
    Friend WithEvents txtCID As System.Windows.Forms.TextBox
    Friend WithEvents lblCID As System.Windows.Forms.Label
    Friend WithEvents fraReferences As System.Windows.Forms.GroupBox
    Friend WithEvents txtZeroReference As System.Windows.Forms.TextBox
    Friend WithEvents lblZeroReference As System.Windows.Forms.Label
    Friend WithEvents txtSpanReference As System.Windows.Forms.TextBox
    Friend WithEvents lblSpanReference As System.Windows.Forms.Label
    Friend WithEvents fraPGVP As System.Windows.Forms.GroupBox
    Friend WithEvents lblGasCode As System.Windows.Forms.Label
    Friend WithEvents lblExpiration As System.Windows.Forms.Label
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents lblVendor As System.Windows.Forms.Label
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents txtVendor As System.Windows.Forms.TextBox
    Friend WithEvents txtExpiration As System.Windows.Forms.TextBox
    Friend WithEvents cmdGasCode As System.Windows.Forms.Button
    Friend WithEvents txtGasCode As System.Windows.Forms.TextBox
End Class
