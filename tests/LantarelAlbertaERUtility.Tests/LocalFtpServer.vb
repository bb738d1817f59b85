Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' A small FTP server on this machine for the Submit test: passive mode, NLST and STOR only,
''' keeping the stored files in memory.
''' </summary>
Friend Class LocalFtpServer
    Implements IDisposable

    Private ReadOnly mListener As New TcpListener(IPAddress.Loopback, 0)
    Public ReadOnly Files As New Dictionary(Of String, Byte())

    Public Sub New()
        mListener.Start()
        Call New Threading.Thread(AddressOf Serve) With {.IsBackground = True}.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(mListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub Serve()
        Try
            Do
                Dim client As TcpClient = mListener.AcceptTcpClient()
                Call New Threading.Thread(Sub() Session(client)) With {.IsBackground = True}.Start()
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Session(ByVal client As TcpClient)
        Using client
            Dim reader As New StreamReader(client.GetStream(), Text.Encoding.ASCII)
            Dim writer As New StreamWriter(client.GetStream(), Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim data As TcpListener = Nothing
            writer.WriteLine("220 ready")
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
                Dim arg As String = If(line.Length > verb.Length, line.Substring(verb.Length + 1), "")
                Select Case verb
                    Case "USER" : writer.WriteLine("331 password please")
                    Case "PASS" : writer.WriteLine("230 logged in")
                    Case "PWD" : writer.WriteLine("257 ""/""")
                    Case "CWD" : writer.WriteLine("250 ok")
                    Case "TYPE", "OPTS" : writer.WriteLine("200 ok")
                    Case "SYST" : writer.WriteLine("215 UNIX")
                    Case "PASV"
                        data = New TcpListener(IPAddress.Loopback, 0)
                        data.Start()
                        Dim p As Integer = CType(data.LocalEndpoint, IPEndPoint).Port
                        writer.WriteLine(String.Format("227 Entering Passive Mode (127,0,0,1,{0},{1})", p \ 256, p Mod 256))
                    Case "NLST"
                        writer.WriteLine("150 listing")
                        Using conn As TcpClient = data.AcceptTcpClient(), w As New StreamWriter(conn.GetStream())
                            SyncLock Files
                                For Each name As String In Files.Keys
                                    w.Write(name & vbCrLf)
                                Next
                            End SyncLock
                        End Using
                        data.Stop()
                        writer.WriteLine("226 done")
                    Case "STOR"
                        writer.WriteLine("150 send")
                        Using conn As TcpClient = data.AcceptTcpClient(), ms As New MemoryStream()
                            conn.GetStream().CopyTo(ms)
                            SyncLock Files
                                Files(arg.Substring(arg.LastIndexOf("/"c) + 1)) = ms.ToArray()
                            End SyncLock
                        End Using
                        data.Stop()
                        writer.WriteLine("226 stored")
                    Case "QUIT"
                        writer.WriteLine("221 bye")
                        Exit Do
                    Case Else : writer.WriteLine("502 not implemented")
                End Select
            Loop
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mListener.Stop()
    End Sub
End Class
