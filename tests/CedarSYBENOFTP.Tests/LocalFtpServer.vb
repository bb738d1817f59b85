Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' A small FTP server on 127.0.0.1 for the tests: one folder, one user, passive mode, and the
''' commands the program's FtpWebRequest sends (login, PWD/CWD, TYPE, PASV, NLST, STOR, RETR, DELE).
''' </summary>
Public Class LocalFtpServer
    Implements IDisposable

    ''' <summary>
    ''' Every FTP path the client names maps under this folder.
    ''' </summary>
    Public ReadOnly Root As String
    ''' <summary>When set, NLST is answered "550", as by a server whose listing fails.</summary>
    Public RefuseListing As Boolean
    Private ReadOnly mUser As String
    Private ReadOnly mPassword As String
    ''' <summary>
    ''' Port 0 lets the system pick a free port, which Url reads back.
    ''' </summary>
    Private ReadOnly mListener As New TcpListener(IPAddress.Loopback, 0)

    Public Sub New(ByVal root As String, ByVal user As String, ByVal password As String)
        Me.Root = root
        mUser = user
        mPassword = password
        mListener.Start()
        ' Each accepted client starts the next accept, so the server keeps taking connections
        ' until Dispose.
        mListener.BeginAcceptTcpClient(AddressOf Accept, Nothing)
    End Sub

    Public ReadOnly Property Url As String
        Get
            Return "ftp://127.0.0.1:" & CType(mListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub Accept(ByVal ar As IAsyncResult)
        Dim client As TcpClient
        Try
            ' Once Dispose has stopped the listener, ending the pending accept throws
            ' ObjectDisposedException, and returning ends the accept chain.
            client = mListener.EndAcceptTcpClient(ar)
            mListener.BeginAcceptTcpClient(AddressOf Accept, Nothing)
        Catch ex As ObjectDisposedException
            Return
        End Try
        ' One background thread per control connection, so open sessions do not keep the test
        ' process alive.
        Dim session As New Thread(Sub() Serve(client)) With {.IsBackground = True}
        session.Start()
    End Sub

    ''' <summary>
    ''' The real path of a path the client names, relative to the current folder or to the root.
    ''' </summary>
    Private Function Resolve(ByVal cwd As String, ByVal name As String) As String
        ' Relative names join the current folder, e.g. cwd "/incoming" and "a.csv" give
        ' "/incoming/a.csv".
        Dim virtualPath As String = If(name.StartsWith("/"), name, cwd.TrimEnd("/"c) & "/" & name)
        ' The leading slash is trimmed because Path.Combine drops Root when its second part is
        ' rooted.
        Return Path.Combine(Root, virtualPath.TrimStart("/"c))
    End Function

    Private Sub Serve(ByVal client As TcpClient)
        Dim cwd As String = "/"
        Dim user As String = Nothing
        Dim loggedIn As Boolean = False
        Dim passive As TcpListener = Nothing
        Using stream As NetworkStream = client.GetStream(), reader As New StreamReader(stream), writer As New StreamWriter(stream)
            ' FTP replies end in CRLF, and AutoFlush sends each reply at once.
            writer.NewLine = vbCrLf
            writer.AutoFlush = True
            writer.WriteLine("220 ready")
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
                ' The argument is everything after the first space, so a bare "PWD" gets an empty
                ' argument.
                Dim arg As String = If(line.Length > verb.Length, line.Substring(verb.Length + 1), "")
                ' Until login succeeds, only USER, PASS and QUIT are served.
                If Not loggedIn AndAlso verb <> "USER" AndAlso verb <> "PASS" AndAlso verb <> "QUIT" Then
                    writer.WriteLine("530 not logged in")
                    Continue Do
                End If
                Select Case verb
                    Case "USER"
                        user = arg
                        writer.WriteLine("331 password")
                    Case "PASS"
                        ' Both the name from USER and the password must match; a wrong PASS leaves
                        ' the session logged out.
                        loggedIn = user = mUser AndAlso arg = mPassword
                        writer.WriteLine(If(loggedIn, "230 logged in", "530 login incorrect"))
                    Case "QUIT"
                        writer.WriteLine("221 bye")
                        Exit Do
                    Case "PWD"
                        writer.WriteLine("257 """ & cwd & """")
                    Case "CWD"
                        ' Target is already an absolute virtual path, so it is resolved from the
                        ' root.
                        Dim target As String = If(arg.StartsWith("/"), arg, cwd.TrimEnd("/"c) & "/" & arg)
                        If Directory.Exists(Resolve("/", target)) Then
                            cwd = target
                            writer.WriteLine("250 ok")
                        Else
                            writer.WriteLine("550 no such folder")
                        End If
                    Case "TYPE", "NOOP", "OPTS"
                        writer.WriteLine("200 ok")
                    Case "PASV"
                        passive = New TcpListener(IPAddress.Loopback, 0)
                        passive.Start()
                        Dim port As Integer = CType(passive.LocalEndpoint, IPEndPoint).Port
                        ' The port goes out as its high and low bytes, e.g. 50000 becomes 195,80
                        ' (195 × 256 + 80).
                        writer.WriteLine(String.Format("227 Entering Passive Mode (127,0,0,1,{0},{1})", port \ 256, port Mod 256))
                    Case "NLST", "RETR", "STOR"
                        Dim target As String = Resolve(cwd, arg)
                        ' These refusals are sent before any data connection is opened; STOR is
                        ' only refused when no PASV came first.
                        If passive Is Nothing OrElse (verb = "RETR" AndAlso Not File.Exists(target)) OrElse (verb = "NLST" AndAlso (RefuseListing OrElse Not Directory.Exists(target))) Then
                            writer.WriteLine("550 not available")
                            Continue Do
                        End If
                        writer.WriteLine("150 opening data connection")
                        ' AcceptTcpClient blocks until the client connects to the passive port
                        ' announced after PASV.
                        Using data As TcpClient = passive.AcceptTcpClient(), dataStream As NetworkStream = data.GetStream()
                            Select Case verb
                                Case "NLST"
                                    ' Only file names are listed, one per CRLF-ended line;
                                    ' subfolders are left out.
                                    Dim names As String = String.Join("", Directory.GetFiles(target).Select(Function(f) Path.GetFileName(f) & vbCrLf))
                                    Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(names)
                                    dataStream.Write(bytes, 0, bytes.Length)
                                Case "RETR"
                                    Dim bytes As Byte() = File.ReadAllBytes(target)
                                    dataStream.Write(bytes, 0, bytes.Length)
                                Case "STOR"
                                    ' File.Create replaces an existing file, and the copy runs
                                    ' until the client closes the data connection.
                                    Using output As FileStream = File.Create(target)
                                        dataStream.CopyTo(output)
                                    End Using
                            End Select
                        End Using
                        ' Each passive listener serves one transfer, so the next transfer needs a
                        ' new PASV; 226 is sent after the data connection has closed.
                        passive.Stop()
                        passive = Nothing
                        writer.WriteLine("226 done")
                    Case "DELE"
                        Dim target As String = Resolve(cwd, arg)
                        If File.Exists(target) Then
                            File.Delete(target)
                            writer.WriteLine("250 deleted")
                        Else
                            writer.WriteLine("550 no such file")
                        End If
                    Case Else
                        writer.WriteLine("502 not implemented")
                End Select
            Loop
        End Using
        client.Close()
        ' Stops a passive listener left open by a PASV that had no transfer.
        If passive IsNot Nothing Then passive.Stop()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener ends the accept chain; sessions already open end when their client
        ' disconnects.
        mListener.Stop()
    End Sub
End Class
