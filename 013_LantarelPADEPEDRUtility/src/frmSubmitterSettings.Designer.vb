<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSubmitterSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSubmitterSettings))
        Me.lblZipCode = New System.Windows.Forms.Label
        Me.txtFaxNumber = New System.Windows.Forms.MaskedTextBox
        Me.lblFaxNumber = New System.Windows.Forms.Label
        Me.lblPhoneNumber = New System.Windows.Forms.Label
        Me.lblSalutation = New System.Windows.Forms.Label
        Me.lblCompanyName = New System.Windows.Forms.Label
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblLastName = New System.Windows.Forms.Label
        Me.lblMiddleInitial = New System.Windows.Forms.Label
        Me.lblFirstName = New System.Windows.Forms.Label
        Me.txtPhoneNumber = New System.Windows.Forms.MaskedTextBox
        Me.txtSalutation = New System.Windows.Forms.TextBox
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.grpBoxSubmitterInfo = New System.Windows.Forms.GroupBox
        Me.txtCompanyName = New System.Windows.Forms.TextBox
        Me.txtTitle = New System.Windows.Forms.TextBox
        Me.txtLastName = New System.Windows.Forms.TextBox
        Me.txtMiddleInitial = New System.Windows.Forms.TextBox
        Me.txtFirstName = New System.Windows.Forms.TextBox
        Me.grpBoxAddress = New System.Windows.Forms.GroupBox
        Me.txtZipCode = New System.Windows.Forms.MaskedTextBox
        Me.lblCity = New System.Windows.Forms.Label
        Me.lblStreetLine2 = New System.Windows.Forms.Label
        Me.lblStreetLine1 = New System.Windows.Forms.Label
        Me.lblState = New System.Windows.Forms.Label
        Me.txtState = New System.Windows.Forms.TextBox
        Me.txtCity = New System.Windows.Forms.TextBox
        Me.txtStreetLine2 = New System.Windows.Forms.TextBox
        Me.txtStreetLine1 = New System.Windows.Forms.TextBox
        Me.grpBoxContactInfo = New System.Windows.Forms.GroupBox
        Me.lblEmail = New System.Windows.Forms.Label
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.grpBoxSubmitterInfo.SuspendLayout()
        Me.grpBoxAddress.SuspendLayout()
        Me.grpBoxContactInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblZipCode
        '
        Me.lblZipCode.AutoSize = True
        Me.lblZipCode.Location = New System.Drawing.Point(366, 93)
        Me.lblZipCode.Name = "lblZipCode"
        Me.lblZipCode.Size = New System.Drawing.Size(50, 13)
        Me.lblZipCode.TabIndex = 25
        Me.lblZipCode.Text = "Zip Code"
        '
        'txtFaxNumber
        '
        Me.txtFaxNumber.Location = New System.Drawing.Point(294, 25)
        Me.txtFaxNumber.Mask = "(999) 000-0000"
        Me.txtFaxNumber.Name = "txtFaxNumber"
        Me.txtFaxNumber.Size = New System.Drawing.Size(82, 20)
        Me.txtFaxNumber.TabIndex = 14
        Me.txtFaxNumber.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'lblFaxNumber
        '
        Me.lblFaxNumber.AutoSize = True
        Me.lblFaxNumber.Location = New System.Drawing.Point(214, 28)
        Me.lblFaxNumber.Name = "lblFaxNumber"
        Me.lblFaxNumber.Size = New System.Drawing.Size(64, 13)
        Me.lblFaxNumber.TabIndex = 27
        Me.lblFaxNumber.Text = "Fax Number"
        '
        'lblPhoneNumber
        '
        Me.lblPhoneNumber.AutoSize = True
        Me.lblPhoneNumber.Location = New System.Drawing.Point(6, 28)
        Me.lblPhoneNumber.Name = "lblPhoneNumber"
        Me.lblPhoneNumber.Size = New System.Drawing.Size(78, 13)
        Me.lblPhoneNumber.TabIndex = 26
        Me.lblPhoneNumber.Text = "Phone Number"
        '
        'lblSalutation
        '
        Me.lblSalutation.AutoSize = True
        Me.lblSalutation.Location = New System.Drawing.Point(4, 92)
        Me.lblSalutation.Name = "lblSalutation"
        Me.lblSalutation.Size = New System.Drawing.Size(54, 13)
        Me.lblSalutation.TabIndex = 24
        Me.lblSalutation.Text = "Salutation"
        '
        'lblCompanyName
        '
        Me.lblCompanyName.AutoSize = True
        Me.lblCompanyName.Location = New System.Drawing.Point(4, 59)
        Me.lblCompanyName.Name = "lblCompanyName"
        Me.lblCompanyName.Size = New System.Drawing.Size(82, 13)
        Me.lblCompanyName.TabIndex = 23
        Me.lblCompanyName.Text = "Company Name"
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(261, 59)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(27, 13)
        Me.lblTitle.TabIndex = 22
        Me.lblTitle.Text = "Title"
        '
        'lblLastName
        '
        Me.lblLastName.AutoSize = True
        Me.lblLastName.Location = New System.Drawing.Point(338, 27)
        Me.lblLastName.Name = "lblLastName"
        Me.lblLastName.Size = New System.Drawing.Size(58, 13)
        Me.lblLastName.TabIndex = 21
        Me.lblLastName.Text = "Last Name"
        '
        'lblMiddleInitial
        '
        Me.lblMiddleInitial.AutoSize = True
        Me.lblMiddleInitial.Location = New System.Drawing.Point(263, 27)
        Me.lblMiddleInitial.Name = "lblMiddleInitial"
        Me.lblMiddleInitial.Size = New System.Drawing.Size(25, 13)
        Me.lblMiddleInitial.TabIndex = 20
        Me.lblMiddleInitial.Text = "M.I."
        '
        'lblFirstName
        '
        Me.lblFirstName.AutoSize = True
        Me.lblFirstName.Location = New System.Drawing.Point(7, 27)
        Me.lblFirstName.Name = "lblFirstName"
        Me.lblFirstName.Size = New System.Drawing.Size(57, 13)
        Me.lblFirstName.TabIndex = 19
        Me.lblFirstName.Text = "First Name"
        '
        'txtPhoneNumber
        '
        Me.txtPhoneNumber.Location = New System.Drawing.Point(95, 25)
        Me.txtPhoneNumber.Mask = "(999) 000-0000"
        Me.txtPhoneNumber.Name = "txtPhoneNumber"
        Me.txtPhoneNumber.Size = New System.Drawing.Size(82, 20)
        Me.txtPhoneNumber.TabIndex = 13
        Me.txtPhoneNumber.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'txtSalutation
        '
        Me.txtSalutation.Location = New System.Drawing.Point(89, 89)
        Me.txtSalutation.MaxLength = 30
        Me.txtSalutation.Name = "txtSalutation"
        Me.txtSalutation.Size = New System.Drawing.Size(158, 20)
        Me.txtSalutation.TabIndex = 5
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(435, 391)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 33
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(519, 391)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 34
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'grpBoxSubmitterInfo
        '
        Me.grpBoxSubmitterInfo.BackColor = System.Drawing.Color.WhiteSmoke
        Me.grpBoxSubmitterInfo.Controls.Add(Me.lblSalutation)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.lblCompanyName)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.lblTitle)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.lblLastName)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.lblMiddleInitial)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.lblFirstName)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.txtSalutation)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.txtCompanyName)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.txtTitle)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.txtLastName)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.txtMiddleInitial)
        Me.grpBoxSubmitterInfo.Controls.Add(Me.txtFirstName)
        Me.grpBoxSubmitterInfo.Location = New System.Drawing.Point(14, 13)
        Me.grpBoxSubmitterInfo.Name = "grpBoxSubmitterInfo"
        Me.grpBoxSubmitterInfo.Size = New System.Drawing.Size(580, 128)
        Me.grpBoxSubmitterInfo.TabIndex = 35
        Me.grpBoxSubmitterInfo.TabStop = False
        Me.grpBoxSubmitterInfo.Text = "Submitter Information"
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Location = New System.Drawing.Point(89, 56)
        Me.txtCompanyName.MaxLength = 50
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Size = New System.Drawing.Size(158, 20)
        Me.txtCompanyName.TabIndex = 3
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(294, 56)
        Me.txtTitle.MaxLength = 50
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(158, 20)
        Me.txtTitle.TabIndex = 4
        '
        'txtLastName
        '
        Me.txtLastName.Location = New System.Drawing.Point(402, 24)
        Me.txtLastName.MaxLength = 25
        Me.txtLastName.Name = "txtLastName"
        Me.txtLastName.Size = New System.Drawing.Size(165, 20)
        Me.txtLastName.TabIndex = 2
        '
        'txtMiddleInitial
        '
        Me.txtMiddleInitial.Location = New System.Drawing.Point(294, 24)
        Me.txtMiddleInitial.MaxLength = 1
        Me.txtMiddleInitial.Name = "txtMiddleInitial"
        Me.txtMiddleInitial.Size = New System.Drawing.Size(27, 20)
        Me.txtMiddleInitial.TabIndex = 1
        '
        'txtFirstName
        '
        Me.txtFirstName.Location = New System.Drawing.Point(90, 24)
        Me.txtFirstName.MaxLength = 25
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.Size = New System.Drawing.Size(158, 20)
        Me.txtFirstName.TabIndex = 0
        '
        'grpBoxAddress
        '
        Me.grpBoxAddress.BackColor = System.Drawing.Color.WhiteSmoke
        Me.grpBoxAddress.Controls.Add(Me.txtZipCode)
        Me.grpBoxAddress.Controls.Add(Me.lblZipCode)
        Me.grpBoxAddress.Controls.Add(Me.lblCity)
        Me.grpBoxAddress.Controls.Add(Me.lblStreetLine2)
        Me.grpBoxAddress.Controls.Add(Me.lblStreetLine1)
        Me.grpBoxAddress.Controls.Add(Me.lblState)
        Me.grpBoxAddress.Controls.Add(Me.txtState)
        Me.grpBoxAddress.Controls.Add(Me.txtCity)
        Me.grpBoxAddress.Controls.Add(Me.txtStreetLine2)
        Me.grpBoxAddress.Controls.Add(Me.txtStreetLine1)
        Me.grpBoxAddress.Location = New System.Drawing.Point(13, 147)
        Me.grpBoxAddress.Name = "grpBoxAddress"
        Me.grpBoxAddress.Size = New System.Drawing.Size(581, 131)
        Me.grpBoxAddress.TabIndex = 31
        Me.grpBoxAddress.TabStop = False
        Me.grpBoxAddress.Text = "Address Information"
        '
        'txtZipCode
        '
        Me.txtZipCode.Location = New System.Drawing.Point(422, 90)
        Me.txtZipCode.Mask = "00000-9999"
        Me.txtZipCode.Name = "txtZipCode"
        Me.txtZipCode.Size = New System.Drawing.Size(67, 20)
        Me.txtZipCode.TabIndex = 11
        Me.txtZipCode.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'lblCity
        '
        Me.lblCity.AutoSize = True
        Me.lblCity.Location = New System.Drawing.Point(5, 93)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(24, 13)
        Me.lblCity.TabIndex = 18
        Me.lblCity.Text = "City"
        '
        'lblStreetLine2
        '
        Me.lblStreetLine2.AutoSize = True
        Me.lblStreetLine2.Location = New System.Drawing.Point(5, 60)
        Me.lblStreetLine2.Name = "lblStreetLine2"
        Me.lblStreetLine2.Size = New System.Drawing.Size(67, 13)
        Me.lblStreetLine2.TabIndex = 17
        Me.lblStreetLine2.Text = "Street Line 2"
        '
        'lblStreetLine1
        '
        Me.lblStreetLine1.AutoSize = True
        Me.lblStreetLine1.Location = New System.Drawing.Point(5, 30)
        Me.lblStreetLine1.Name = "lblStreetLine1"
        Me.lblStreetLine1.Size = New System.Drawing.Size(67, 13)
        Me.lblStreetLine1.TabIndex = 16
        Me.lblStreetLine1.Text = "Street Line 1"
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.Location = New System.Drawing.Point(262, 93)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(32, 13)
        Me.lblState.TabIndex = 15
        Me.lblState.Text = "State"
        '
        'txtState
        '
        Me.txtState.Location = New System.Drawing.Point(305, 90)
        Me.txtState.MaxLength = 2
        Me.txtState.Name = "txtState"
        Me.txtState.Size = New System.Drawing.Size(40, 20)
        Me.txtState.TabIndex = 10
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(90, 90)
        Me.txtCity.MaxLength = 50
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(158, 20)
        Me.txtCity.TabIndex = 9
        '
        'txtStreetLine2
        '
        Me.txtStreetLine2.Location = New System.Drawing.Point(90, 57)
        Me.txtStreetLine2.MaxLength = 50
        Me.txtStreetLine2.Name = "txtStreetLine2"
        Me.txtStreetLine2.Size = New System.Drawing.Size(199, 20)
        Me.txtStreetLine2.TabIndex = 8
        '
        'txtStreetLine1
        '
        Me.txtStreetLine1.Location = New System.Drawing.Point(90, 27)
        Me.txtStreetLine1.MaxLength = 50
        Me.txtStreetLine1.Name = "txtStreetLine1"
        Me.txtStreetLine1.Size = New System.Drawing.Size(199, 20)
        Me.txtStreetLine1.TabIndex = 7
        '
        'grpBoxContactInfo
        '
        Me.grpBoxContactInfo.BackColor = System.Drawing.Color.WhiteSmoke
        Me.grpBoxContactInfo.Controls.Add(Me.txtFaxNumber)
        Me.grpBoxContactInfo.Controls.Add(Me.txtPhoneNumber)
        Me.grpBoxContactInfo.Controls.Add(Me.lblFaxNumber)
        Me.grpBoxContactInfo.Controls.Add(Me.lblPhoneNumber)
        Me.grpBoxContactInfo.Controls.Add(Me.lblEmail)
        Me.grpBoxContactInfo.Controls.Add(Me.txtEmail)
        Me.grpBoxContactInfo.Location = New System.Drawing.Point(14, 284)
        Me.grpBoxContactInfo.Name = "grpBoxContactInfo"
        Me.grpBoxContactInfo.Size = New System.Drawing.Size(580, 97)
        Me.grpBoxContactInfo.TabIndex = 32
        Me.grpBoxContactInfo.TabStop = False
        Me.grpBoxContactInfo.Text = "Contact Information"
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Location = New System.Drawing.Point(6, 60)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(32, 13)
        Me.lblEmail.TabIndex = 14
        Me.lblEmail.Text = "Email"
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(95, 57)
        Me.txtEmail.MaxLength = 75
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(201, 20)
        Me.txtEmail.TabIndex = 15
        '
        'frmSubmitterSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(607, 426)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.grpBoxSubmitterInfo)
        Me.Controls.Add(Me.grpBoxAddress)
        Me.Controls.Add(Me.grpBoxContactInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSubmitterSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Submitter Settings"
        Me.grpBoxSubmitterInfo.ResumeLayout(False)
        Me.grpBoxSubmitterInfo.PerformLayout()
        Me.grpBoxAddress.ResumeLayout(False)
        Me.grpBoxAddress.PerformLayout()
        Me.grpBoxContactInfo.ResumeLayout(False)
        Me.grpBoxContactInfo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblZipCode As System.Windows.Forms.Label
    Friend WithEvents txtFaxNumber As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblFaxNumber As System.Windows.Forms.Label
    Friend WithEvents lblPhoneNumber As System.Windows.Forms.Label
    Friend WithEvents lblSalutation As System.Windows.Forms.Label
    Friend WithEvents lblCompanyName As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblLastName As System.Windows.Forms.Label
    Friend WithEvents lblMiddleInitial As System.Windows.Forms.Label
    Friend WithEvents lblFirstName As System.Windows.Forms.Label
    Friend WithEvents txtPhoneNumber As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtSalutation As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents grpBoxSubmitterInfo As System.Windows.Forms.GroupBox
    Friend WithEvents txtCompanyName As System.Windows.Forms.TextBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtLastName As System.Windows.Forms.TextBox
    Friend WithEvents txtMiddleInitial As System.Windows.Forms.TextBox
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents grpBoxAddress As System.Windows.Forms.GroupBox
    Friend WithEvents txtZipCode As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblCity As System.Windows.Forms.Label
    Friend WithEvents lblStreetLine2 As System.Windows.Forms.Label
    Friend WithEvents lblStreetLine1 As System.Windows.Forms.Label
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents txtState As System.Windows.Forms.TextBox
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents txtStreetLine2 As System.Windows.Forms.TextBox
    Friend WithEvents txtStreetLine1 As System.Windows.Forms.TextBox
    Friend WithEvents grpBoxContactInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
End Class
