''' <summary>
''' Dialog whose settings are properties that read and write text boxes directly, so each value is
''' held only in its control. The caller sets the properties before ShowDialog and reads them
''' afterwards. OK closes the dialog only when the password and its confirmation match, and records
''' acceptance in OKConfirmed; Cancel clears that flag and closes.
''' </summary>
Friend Class frmSettings
    ''' <summary>
    ''' ShowSettingsScreen reads this after ShowDialog returns; closing the window without either
    ''' button leaves it False, so that counts as cancelling.
    ''' </summary>
    Friend OKConfirmed As Boolean = False

    Public Shadows Property UserName() As String
        Get
            Return txtUserName.Text
        End Get
        Set(ByVal Value As String)
            txtUserName.Text = Value
        End Set
    End Property
    Public Shadows Property UserPassword() As String
        Get
            Return txtUserPassword.Text
        End Get
        Set(ByVal Value As String)
            txtUserPassword.Text = Value
            ' Filling the confirmation box too lets a preloaded password pass PasswordConfirmed
            ' without retyping.
            txtUserPasswordConfirm.Text = Value
        End Set
    End Property
    Public Shadows Property SiteName() As String
        Get
            Return txtSiteName.Text
        End Get
        Set(ByVal Value As String)
            txtSiteName.Text = Value
        End Set
    End Property
    Public Shadows Property FTPSite() As String
        Get
            Return txtFTPSite.Text
        End Get
        Set(ByVal Value As String)
            txtFTPSite.Text = Value
        End Set
    End Property
    Public Property FTPDirectory() As String
        Get
            Return txtFTPDir.Text
        End Get
        Set(ByVal Value As String)
            txtFTPDir.Text = Value
        End Set
    End Property
    Public Property FilePrefix() As String
        Get
            Return txtFilePrefix.Text
        End Get
        Set(ByVal Value As String)
            txtFilePrefix.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' ShowSettingsScreen neither sets nor reads this property or LogFilePath.
    ''' </summary>
    Public Property LogFilePrefix() As String
        Get
            Return txtBaseFilename.Text
        End Get
        Set(ByVal Value As String)
            txtBaseFilename.Text = value
        End Set
    End Property
    Public Property LogFilePath() As String
        Get
            Return txtLogFilePath.Text
        End Get
        Set(ByVal Value As String)
            txtLogFilePath.Text = Value
        End Set
    End Property

    Public ReadOnly Property PasswordConfirmed() As Boolean
        Get
            ' Two empty boxes compare equal, so an empty password is accepted.
            Return (txtUserPassword.Text = txtUserPasswordConfirm.Text)
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' On a mismatch no DialogResult is set, so the dialog stays open for correction.
        If Not PasswordConfirmed Then
            MsgBox("Password confirmation failed.", MsgBoxStyle.Exclamation)
        Else
            OKConfirmed = True
            ' Setting the result ends ShowDialog in the caller; the form stays for it to read.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        OKConfirmed = False
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
