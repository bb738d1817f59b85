Imports System.Net
Imports System.Net.Mail

Public Class MailSender
    Private mSubject As String
    Private mBody As String
    Private mSender As String
    Private mRecipients As String
    ''' <summary>
    ''' Created with the instance and exposed read-only through Attachments, so callers add file
    ''' paths straight into this list; Send turns each path into an attachment only at send time.
    ''' </summary>
    Private mAttachments As New List(Of String)

    Private mSmtpHost As String
    ''' <summary>
    ''' Zero, the default, means no port was given, so Send leaves the SmtpClient's own port in
    ''' place.
    ''' </summary>
    Private mSmtpPort As Integer
    Private mSmtpEnableSSL As Boolean
    ''' <summary>
    ''' Defaults to TLS 1.2. Send copies it into ServicePointManager.SecurityProtocol only when
    ''' mSmtpEnableSSL is True, so without SSL this value has no effect.
    ''' </summary>
    Private mSmtpTLSLevel As SecurityProtocolType = SecurityProtocolType.Tls12
    Private mSmtpNetworkCredentialUsername As String
    Private mSmtpNetworkCredentialPassword As String
    Private mSmtpNetworkCredentialDomain As String

    Public Property Subject() As String
        Get
            Return mSubject
        End Get
        Set(ByVal value As String)
            mSubject = value
        End Set
    End Property

    Public Property Body() As String
        Get
            Return mBody
        End Get
        Set(ByVal value As String)
            mBody = value
        End Set
    End Property

    Public Property Sender() As String
        Get
            Return mSender
        End Get
        Set(ByVal value As String)
            mSender = value
        End Set
    End Property

    Public Property Recipients() As String
        Get
            Return mRecipients
        End Get
        Set(ByVal value As String)
            mRecipients = value
        End Set
    End Property

    Public ReadOnly Property Attachments() As List(Of String)
        Get
            Return mAttachments
        End Get
    End Property

    Public Property SmtpHost() As String
        Get
            Return mSmtpHost
        End Get
        Set(ByVal value As String)
            mSmtpHost = value
        End Set
    End Property

    Public Property SmtpPort() As Integer
        Get
            Return mSmtpPort
        End Get
        Set(ByVal value As Integer)
            mSmtpPort = value
        End Set
    End Property

    Public Property SmtpEnableSSL() As Boolean
        Get
            Return mSmtpEnableSSL
        End Get
        Set(ByVal value As Boolean)
            mSmtpEnableSSL = value
        End Set
    End Property

    Public Property SmtpTLSLevel() As SecurityProtocolType
        Get
            Return mSmtpTLSLevel
        End Get
        Set(ByVal value As SecurityProtocolType)
            mSmtpTLSLevel = value
        End Set
    End Property

    Public Property SmtpNetworkCredentialUsername() As String
        Get
            Return mSmtpNetworkCredentialUsername
        End Get
        Set(ByVal value As String)
            mSmtpNetworkCredentialUsername = value
        End Set
    End Property

    Public Property SmtpNetworkCredentialPassword() As String
        Get
            Return mSmtpNetworkCredentialPassword
        End Get
        Set(ByVal value As String)
            mSmtpNetworkCredentialPassword = value
        End Set
    End Property

    Public Property SmtpNetworkCredentialDomain() As String
        Get
            Return mSmtpNetworkCredentialDomain
        End Get
        Set(ByVal value As String)
            mSmtpNetworkCredentialDomain = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new SmtpClient and MailMessage from the stored settings, sends once, and returns
    ''' True on success. On any failure it either throws a wrapped exception or returns False,
    ''' depending on throwExceptions. The client and message are disposed in every case.
    ''' </summary>
    Public Function Send(throwExceptions As Boolean) As Boolean
        Dim smtp As System.Net.Mail.SmtpClient = Nothing
        Dim msg As System.Net.Mail.MailMessage = Nothing
        Try
            smtp = New System.Net.Mail.SmtpClient
            msg = New System.Net.Mail.MailMessage

            ' Default credentials are used only when both username and password are empty. Giving
            ' either one switches to an explicit NetworkCredential, and the other part is passed
            ' as it is.
            If String.IsNullOrEmpty(mSmtpNetworkCredentialUsername) AndAlso String.IsNullOrEmpty(mSmtpNetworkCredentialPassword) Then
                smtp.UseDefaultCredentials = True
            Else
                smtp.UseDefaultCredentials = False
                ' The three-argument form is used only when a domain was supplied.
                If String.IsNullOrEmpty(mSmtpNetworkCredentialDomain) Then
                    smtp.Credentials = New NetworkCredential(mSmtpNetworkCredentialUsername, mSmtpNetworkCredentialPassword)
                Else
                    smtp.Credentials = New NetworkCredential(mSmtpNetworkCredentialUsername, mSmtpNetworkCredentialPassword, mSmtpNetworkCredentialDomain)
                End If
            End If

            If mSmtpPort <> 0 Then smtp.Port = mSmtpPort
            ' ServicePointManager.SecurityProtocol is process-wide, so this setting also applies
            ' to connections made later in the same process.
            If mSmtpEnableSSL Then System.Net.ServicePointManager.SecurityProtocol = mSmtpTLSLevel
            smtp.EnableSsl = mSmtpEnableSSL
            smtp.Host = mSmtpHost

            msg = New MailMessage()
            ' A null or empty sender makes MailAddress throw, and that failure goes through the
            ' Catch below.
            msg.From = New MailAddress(mSender)
            msg.To.Add(mRecipients)
            msg.Subject = mSubject
            msg.Body = mBody
            ' Each path is opened as an Attachment here. A missing or unreadable file throws and
            ' ends up in the Catch.
            For Each s As String In mAttachments
                msg.Attachments.Add(New Attachment(s))
            Next
            smtp.Send(msg)
            Return True
        Catch ex As Exception
            If throwExceptions Then
                ' The original exception is kept as InnerException, so callers can print the whole
                ' chain of causes.
                Throw New Exception("Could not send email. [ZZ-0190]", ex)
            End If
            Return False
        Finally
            ' Disposing the message also disposes its attachments, which releases their file
            ' handles.
            If msg IsNot Nothing Then msg.Dispose()
            If smtp IsNot Nothing Then smtp.Dispose()
        End Try
    End Function
End Class
