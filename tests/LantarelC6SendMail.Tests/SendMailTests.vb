Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class SendMailTests

    ' Runs the program in its own process (through mono where the tests run on Mono), since it
    ' reads its switches from its own command line. Returns the exit code.
    Private Shared Function Run(args As String, ByRef output As String) As Integer
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Lantarel.C6.SendMail.exe")
        ' Type.GetType("Mono.Runtime") is non-null only on Mono. There the exe path is passed to
        ' mono as a quoted first argument.
        Dim onMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
        Dim psi As New ProcessStartInfo(If(onMono, "mono", exe), If(onMono, """" & exe & """ ", "") & args)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            ' Output is read to its end before WaitForExit. If the pipe buffer filled while
            ' nothing read it, the child would block and never exit.
            output = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(60000))
            Return p.ExitCode
        End Using
    End Function

    ' A one-session SMTP server on 127.0.0.1: it accepts every command and returns what the
    ' client sent, the message included.
    Private Shared Function Receive(listener As TcpListener) As Task(Of String)
        Return Task.Run(Function()
                            Dim log As New StringBuilder()
                            ' Only one client is accepted. The session ends at QUIT or when the
                            ' client closes the connection, where ReadLine returns Nothing.
                            Using client As TcpClient = listener.AcceptTcpClient()
                                Dim stream As NetworkStream = client.GetStream()
                                Dim reader As New StreamReader(stream, Encoding.ASCII)
                                Dim writer As New StreamWriter(stream, Encoding.ASCII)
                                writer.AutoFlush = True
                                ' SMTP replies must end in CR LF, which is why NewLine is set and
                                ' AutoFlush pushes each reply out at once.
                                writer.NewLine = vbCrLf
                                Dim inData As Boolean = False
                                ' The client waits for this 220 greeting before sending its first
                                ' command.
                                writer.WriteLine("220 localhost ready")
                                Do
                                    Dim line As String = reader.ReadLine()
                                    If line Is Nothing Then Exit Do
                                    log.AppendLine(line)
                                    ' In data mode every line is logged, and only a line holding
                                    ' just "." ends the message and gets 250.
                                    If inData Then
                                        If line = "." Then
                                            inData = False
                                            writer.WriteLine("250 queued")
                                        End If
                                    ElseIf line.StartsWith("DATA", StringComparison.OrdinalIgnoreCase) Then
                                        inData = True
                                        writer.WriteLine("354 end with .")
                                    ElseIf line.StartsWith("QUIT", StringComparison.OrdinalIgnoreCase) Then
                                        writer.WriteLine("221 bye")
                                        Exit Do
                                    Else
                                        writer.WriteLine("250 ok")
                                    End If
                                Loop
                            End Using
                            ' The log joins lines with Environment.NewLine via AppendLine, so the
                            ' body is later checked with that separator.
                            Return log.ToString()
                        End Function)
    End Function

    <Fact>
    Public Sub SendsMailWithAttachmentToLocalServer()
        Dim attachment As String = Path.Combine(Path.GetTempPath(), "stack-report.csv")
        File.WriteAllText(attachment, "hour,NOx" & vbCrLf & "01,0.125" & vbCrLf)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        ' Receive must be running before Run, because Run blocks until the program exits. Without
        ' a greeting, the program would just wait.
        Dim received As Task(Of String) = Receive(listener)
        Dim output As String = Nothing
        Dim code As Integer
        Try
            ' -user/-pwd: without them the program asks for default credentials, which Mono lacks.
            code = Run(String.Format("-host 127.0.0.1 -port {0} -user ops -pwd secret -from cems@plant.example -to ""ops@plant.example,lab@plant.example"" -sub ""Daily report"" -body ""Line one$NL$Line two"" -a ""{1}""", port, attachment), output)
            ' The program's output becomes the failure message if no session completes within 30
            ' s.
            Assert.True(received.Wait(30000), output)
        Finally
            ' The listener is stopped and the attachment deleted even when the send or the wait
            ' fails.
            listener.Stop()
            File.Delete(attachment)
        End Try

        Assert.Equal(0, code)
        Assert.Contains("Success. [C6SM-0021]", output)
        Dim mail As String = received.Result
        Assert.Contains("MAIL FROM:<cems@plant.example>", mail)
        Assert.Contains("RCPT TO:<ops@plant.example>", mail)
        Assert.Contains("RCPT TO:<lab@plant.example>", mail)
        Assert.Contains("Subject: Daily report", mail)
        ' $NL$ in -body becomes a line break. The log shows it as Environment.NewLine because that
        ' is how it records lines.
        Assert.Contains("Line one" & Environment.NewLine & "Line two", mail)
        Assert.Contains("filename=stack-report.csv", mail)
        ' The attachment is expected base64-encoded, compared against the encoding of the same
        ' bytes the file was written with.
        Assert.Contains(Convert.ToBase64String(Encoding.ASCII.GetBytes("hour,NOx" & vbCrLf & "01,0.125" & vbCrLf)), mail)
    End Sub

    <Fact>
    Public Sub MissingRecipientIsAnInputError()
        Dim output As String = Nothing
        ' Exit code 1 marks an input error. The absence of "Sending..." shows the recipients are
        ' checked before any connection is tried.
        Assert.Equal(1, Run("-host 127.0.0.1 -from cems@plant.example -sub Report", output))
        Assert.Contains("Recipient address(es) not specified [C6SM-0019]", output)
        Assert.DoesNotContain("Sending...", output)
    End Sub

    <Fact>
    Public Sub UnreachableServerIsASendError()
        ' A port that was free a moment ago: nothing answers there.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim output As String = Nothing
        ' Exit code 2 marks a send failure, distinct from the 1 of an input error, and the message
        ' carries the ZZ-0190 code.
        Assert.Equal(2, Run(String.Format("-host 127.0.0.1 -port {0} -user ops -pwd secret -from cems@plant.example -to ops@plant.example", port), output))
        Assert.Contains("Could not send email. [ZZ-0190]", output)
    End Sub

End Class
