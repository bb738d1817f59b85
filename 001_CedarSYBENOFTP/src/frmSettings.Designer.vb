<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.lblSiteName = New System.Windows.Forms.Label
        Me.lblFTPSite = New System.Windows.Forms.Label
        Me.lblFTPDir = New System.Windows.Forms.Label
        Me.lblUserName = New System.Windows.Forms.Label
        Me.lblUserPassword = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.txtSiteName = New System.Windows.Forms.TextBox
        Me.txtFTPSite = New System.Windows.Forms.TextBox
        Me.txtFTPDir = New System.Windows.Forms.TextBox
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.txtUserPassword = New System.Windows.Forms.MaskedTextBox
        Me.txtUserPasswordConfirm = New System.Windows.Forms.MaskedTextBox
        Me.lblUserPasswordConfirm = New System.Windows.Forms.Label
        Me.txtFilePrefix = New System.Windows.Forms.TextBox
        Me.lblFilePrefix = New System.Windows.Forms.Label
        Me.lblLogPath = New System.Windows.Forms.Label
        Me.txtLogFilePath = New System.Windows.Forms.TextBox
        Me.lblBaseFilename = New System.Windows.Forms.Label
        Me.txtBaseFilename = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblSiteName
        '
        Me.lblSiteName.AutoSize = True
        Me.lblSiteName.Location = New System.Drawing.Point(12, 15)
        Me.lblSiteName.Name = "lblSiteName"
        Me.lblSiteName.Size = New System.Drawing.Size(59, 13)
        Me.lblSiteName.TabIndex = 0
        Me.lblSiteName.Text = "Site Name:"
        '
        'lblFTPSite
        '
        Me.lblFTPSite.AutoSize = True
        Me.lblFTPSite.Location = New System.Drawing.Point(12, 53)
        Me.lblFTPSite.Name = "lblFTPSite"
        Me.lblFTPSite.Size = New System.Drawing.Size(51, 13)
        Me.lblFTPSite.TabIndex = 0
        Me.lblFTPSite.Text = "FTP Site:"
        '
        'lblFTPDir
        '
        Me.lblFTPDir.AutoSize = True
        Me.lblFTPDir.Location = New System.Drawing.Point(12, 79)
        Me.lblFTPDir.Name = "lblFTPDir"
        Me.lblFTPDir.Size = New System.Drawing.Size(75, 13)
        Me.lblFTPDir.TabIndex = 0
        Me.lblFTPDir.Text = "FTP Directory:"
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Location = New System.Drawing.Point(12, 105)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(63, 13)
        Me.lblUserName.TabIndex = 0
        Me.lblUserName.Text = "User Name:"
        '
        'lblUserPassword
        '
        Me.lblUserPassword.AutoSize = True
        Me.lblUserPassword.Location = New System.Drawing.Point(26, 131)
        Me.lblUserPassword.Name = "lblUserPassword"
        Me.lblUserPassword.Size = New System.Drawing.Size(81, 13)
        Me.lblUserPassword.TabIndex = 0
        Me.lblUserPassword.Text = "User Password:"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(178, 268)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(71, 29)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(255, 268)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(71, 29)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'txtSiteName
        '
        Me.txtSiteName.Location = New System.Drawing.Point(112, 12)
        Me.txtSiteName.Name = "txtSiteName"
        Me.txtSiteName.Size = New System.Drawing.Size(214, 20)
        Me.txtSiteName.TabIndex = 1
        '
        'txtFTPSite
        '
        Me.txtFTPSite.Location = New System.Drawing.Point(112, 50)
        Me.txtFTPSite.Name = "txtFTPSite"
        Me.txtFTPSite.Size = New System.Drawing.Size(214, 20)
        Me.txtFTPSite.TabIndex = 2
        '
        'txtFTPDir
        '
        Me.txtFTPDir.Location = New System.Drawing.Point(112, 76)
        Me.txtFTPDir.Name = "txtFTPDir"
        Me.txtFTPDir.Size = New System.Drawing.Size(214, 20)
        Me.txtFTPDir.TabIndex = 3
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(112, 102)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(214, 20)
        Me.txtUserName.TabIndex = 4
        '
        'txtUserPassword
        '
        Me.txtUserPassword.Location = New System.Drawing.Point(135, 128)
        Me.txtUserPassword.Name = "txtUserPassword"
        Me.txtUserPassword.Size = New System.Drawing.Size(191, 20)
        Me.txtUserPassword.TabIndex = 5
        Me.txtUserPassword.UseSystemPasswordChar = True
        '
        'txtUserPasswordConfirm
        '
        Me.txtUserPasswordConfirm.Location = New System.Drawing.Point(135, 154)
        Me.txtUserPasswordConfirm.Name = "txtUserPasswordConfirm"
        Me.txtUserPasswordConfirm.Size = New System.Drawing.Size(191, 20)
        Me.txtUserPasswordConfirm.TabIndex = 6
        Me.txtUserPasswordConfirm.UseSystemPasswordChar = True
        '
        'lblUserPasswordConfirm
        '
        Me.lblUserPasswordConfirm.AutoSize = True
        Me.lblUserPasswordConfirm.Location = New System.Drawing.Point(26, 157)
        Me.lblUserPasswordConfirm.Name = "lblUserPasswordConfirm"
        Me.lblUserPasswordConfirm.Size = New System.Drawing.Size(94, 13)
        Me.lblUserPasswordConfirm.TabIndex = 9
        Me.lblUserPasswordConfirm.Text = "Confirm Password:"
        '
        'txtFilePrefix
        '
        Me.txtFilePrefix.Location = New System.Drawing.Point(112, 180)
        Me.txtFilePrefix.Name = "txtFilePrefix"
        Me.txtFilePrefix.Size = New System.Drawing.Size(214, 20)
        Me.txtFilePrefix.TabIndex = 11
        '
        'lblFilePrefix
        '
        Me.lblFilePrefix.AutoSize = True
        Me.lblFilePrefix.Location = New System.Drawing.Point(12, 183)
        Me.lblFilePrefix.Name = "lblFilePrefix"
        Me.lblFilePrefix.Size = New System.Drawing.Size(76, 13)
        Me.lblFilePrefix.TabIndex = 10
        Me.lblFilePrefix.Text = "Site File Prefix:"
        '
        'lblLogPath
        '
        Me.lblLogPath.AutoSize = True
        Me.lblLogPath.Location = New System.Drawing.Point(12, 235)
        Me.lblLogPath.Name = "lblLogPath"
        Me.lblLogPath.Size = New System.Drawing.Size(79, 13)
        Me.lblLogPath.TabIndex = 12
        Me.lblLogPath.Text = "Log File Folder:"
        '
        'txtLogFilePath
        '
        Me.txtLogFilePath.Location = New System.Drawing.Point(112, 232)
        Me.txtLogFilePath.Name = "txtLogFilePath"
        Me.txtLogFilePath.ReadOnly = True
        Me.txtLogFilePath.Size = New System.Drawing.Size(214, 20)
        Me.txtLogFilePath.TabIndex = 13
        '
        'lblBaseFilename
        '
        Me.lblBaseFilename.AutoSize = True
        Me.lblBaseFilename.Location = New System.Drawing.Point(12, 209)
        Me.lblBaseFilename.Name = "lblBaseFilename"
        Me.lblBaseFilename.Size = New System.Drawing.Size(100, 13)
        Me.lblBaseFilename.TabIndex = 14
        Me.lblBaseFilename.Text = "Base Log Filename:"
        '
        'txtBaseFilename
        '
        Me.txtBaseFilename.Location = New System.Drawing.Point(112, 206)
        Me.txtBaseFilename.Name = "txtBaseFilename"
        Me.txtBaseFilename.Size = New System.Drawing.Size(214, 20)
        Me.txtBaseFilename.TabIndex = 15
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(338, 307)
        Me.Controls.Add(Me.txtBaseFilename)
        Me.Controls.Add(Me.lblBaseFilename)
        Me.Controls.Add(Me.txtLogFilePath)
        Me.Controls.Add(Me.lblLogPath)
        Me.Controls.Add(Me.txtFilePrefix)
        Me.Controls.Add(Me.lblFilePrefix)
        Me.Controls.Add(Me.lblUserPasswordConfirm)
        Me.Controls.Add(Me.txtUserPasswordConfirm)
        Me.Controls.Add(Me.txtUserPassword)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.txtFTPDir)
        Me.Controls.Add(Me.txtFTPSite)
        Me.Controls.Add(Me.txtSiteName)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblUserPassword)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.lblFTPDir)
        Me.Controls.Add(Me.lblFTPSite)
        Me.Controls.Add(Me.lblSiteName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.Text = "SYBENO FTP Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSiteName As System.Windows.Forms.Label
    Friend WithEvents lblFTPSite As System.Windows.Forms.Label
    Friend WithEvents lblFTPDir As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblUserPassword As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents txtSiteName As System.Windows.Forms.TextBox
    Friend WithEvents txtFTPSite As System.Windows.Forms.TextBox
    Friend WithEvents txtFTPDir As System.Windows.Forms.TextBox
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtUserPassword As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtUserPasswordConfirm As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblUserPasswordConfirm As System.Windows.Forms.Label
    Friend WithEvents txtFilePrefix As System.Windows.Forms.TextBox
    Friend WithEvents lblFilePrefix As System.Windows.Forms.Label
    Friend WithEvents lblLogPath As System.Windows.Forms.Label
    Friend WithEvents txtLogFilePath As System.Windows.Forms.TextBox
    Friend WithEvents lblBaseFilename As System.Windows.Forms.Label
    Friend WithEvents txtBaseFilename As System.Windows.Forms.TextBox

End Class
