Imports System.IO
Imports System.Net

Module Main
    ' Exit codes:
    Const cExitCode_Success As Integer = 0
    ''' <summary>
    ''' Bad or missing arguments, or an exception while parsing them. No send is attempted.
    ''' </summary>
    Const cExitCode_InputError As Integer = 1
    ''' <summary>
    ''' Send threw, so the message could not be built or transmitted.
    ''' </summary>
    Const cExitCode_SendError As Integer = 2

    Sub Main()
        Execute()
    End Sub

    ''' <summary>
    ''' Parses the command line into a MailSender, checks that a host and a recipient were given,
    ''' then sends and sets Environment.ExitCode. Each stage runs only while valid is still True, so
    ''' the first failing stage decides the outcome.
    ''' </summary>
    <STAThread>
    Sub Execute()
        Dim args() As String = Environment.GetCommandLineArgs()
        Dim ms As New MailSender
        Dim valid As Boolean = True
        Dim hostSet As Boolean = False
        Dim recipientSet As Boolean = False

        ' Scans every argument, including the program path at index 0. Any help token shows the
        ' help text and sets valid to False, so the other options are never parsed and the run
        ' ends with "Failed." and exit code 1.
        For Each s As String In args
            If s = "?" OrElse String.Compare(s, "help", True) = 0 OrElse s = "-?" OrElse s = "/?" Then
                DisplayHelp()
                valid = False
            End If
        Next

        If valid Then
            Console.WriteLine("Validating inputs...")
            Try
                ' Starts at 1 because GetCommandLineArgs puts the program path at index 0. Options
                ' that take a value advance c themselves, so the value is consumed and not read as
                ' an option. For example, with {exe, "-port", "587"}, c=1 matches -port, c becomes
                ' 2 and reads "587", then the loop moves c to 3 and ends.
                For c As Integer = 1 To args.Length - 1
                    ' Option names are trimmed and matched case-insensitively; their values are
                    ' used exactly as given.
                    Select Case args(c).Trim.ToLowerInvariant
                        Case "-smtp", "-host"
                            c += 1
                            ' If the option is the last argument, no value follows and the option
                            ' is reported as missing.
                            If c < args.Length Then
                                ms.SmtpHost = args(c)
                                hostSet = True
                            Else
                                Console.WriteLine("SMTP host not specified [C6SM-0001]")
                                valid = False
                            End If

                        Case "-port"
                            c += 1
                            If c < args.Length Then
                                Dim port As Integer = 0
                                ' Two separate checks: text that is not an integer gives
                                ' C6SM-0002, while an integer outside 1 to 65535, such as "0" or
                                ' "70000", gives C6SM-0003.
                                If Not Integer.TryParse(args(c), port) Then
                                    Console.WriteLine($"Illegal port value '{args(c)}'  [C6SM-0002]")
                                    valid = False
                                Else
                                    If port <= 0 OrElse port > 65535 Then
                                        Console.WriteLine($"Illegal port value '{args(c)}' [C6SM-0003]")
                                        valid = False
                                    Else
                                        ms.SmtpPort = port
                                    End If
                                End If
                            Else
                                Console.WriteLine("Port not specified [C6SM-0004]")
                                valid = False
                            End If

                        ' This only turns SSL on. The level options below take effect only
                        ' together with this flag, and their order relative to it does not matter.
                        Case "-enablessl", "-starttls"
                            ms.SmtpEnableSSL = True

                        ' When several level options are given, the last one on the command line
                        ' wins.
                        Case "-ssl3"
                            ms.SmtpTLSLevel = SecurityProtocolType.Ssl3

                        Case "-tls10"
                            ms.SmtpTLSLevel = SecurityProtocolType.Tls

                        Case "-tls11"
                            ms.SmtpTLSLevel = SecurityProtocolType.Tls11

                        Case "-tls12"
                            ms.SmtpTLSLevel = SecurityProtocolType.Tls12

                        ' Username and password together decide the credentials in Send: if both
                        ' stay empty, default credentials are used.
                        Case "-user"
                            c += 1
                            If c < args.Length Then
                                ms.SmtpNetworkCredentialUsername = args(c)
                            Else
                                Console.WriteLine("Username not specified [C6SM-0005]")
                                valid = False
                            End If

                        Case "-pwd"
                            c += 1
                            If c < args.Length Then
                                ms.SmtpNetworkCredentialPassword = args(c)
                            Else
                                Console.WriteLine("Password not specified [C6SM-0006]")
                                valid = False
                            End If

                        Case "-domain"
                            c += 1
                            If c < args.Length Then
                                ms.SmtpNetworkCredentialDomain = args(c)
                            Else
                                Console.WriteLine("Domain not specified [C6SM-0007]")
                                valid = False
                            End If

                        Case "-sub", "-subj", "-subject"
                            c += 1
                            If c < args.Length Then
                                ms.Subject = args(c)
                            Else
                                Console.WriteLine("Subject text not specified [C6SM-0008]")
                                valid = False
                            End If

                        Case "-body"
                            c += 1
                            If c < args.Length Then
                                ms.Body = args(c)
                                ' Replaces each literal $NL$ with the platform newline, so
                                ' "Hi$NL$Bye" becomes two lines.
                                If Not String.IsNullOrEmpty(ms.Body) Then ms.Body = ms.Body.Replace("$NL$", Environment.NewLine)
                            Else
                                Console.WriteLine("Body text not specified [C6SM-0009]")
                                valid = False
                            End If

                        Case "-fbody", "-bodyfile"
                            Dim s As String = ""
                            Dim fileContents As String = ""
                            c += 1
                            If c < args.Length Then
                                s = args(c)
                                ' ReadTextFile prints its own reason first, so a missing file
                                ' yields two messages: C6SM-0023, then C6SM-0010. A later -body or
                                ' -fbody replaces this body.
                                If ReadTextFile(s, fileContents) Then
                                    ms.Body = fileContents
                                Else
                                    Console.WriteLine($"Cannot read '{s}' [C6SM-0010]")
                                    valid = False
                                End If
                            Else
                                Console.WriteLine("Body file not specified [C6SM-0011]")
                                valid = False
                            End If

                        ' -from is not required at this stage, but Send needs a sender address, so
                        ' leaving it out fails only at send time, with exit code 2.
                        Case "-from"
                            c += 1
                            If c < args.Length Then
                                ms.Sender = args(c)
                            Else
                                Console.WriteLine("From/sender address not specified [C6SM-0012]")
                                valid = False
                            End If

                        Case "-to"
                            c += 1
                            If c < args.Length Then
                                ' Only the last -to is kept, so several recipients must go in one
                                ' comma-separated value.
                                ms.Recipients = args(c)
                                recipientSet = True
                            Else
                                Console.WriteLine("To/destination address not specified [C6SM-0013]")
                                valid = False
                            End If

                        Case "-a"
                            Dim s As String = ""
                            c += 1
                            If c < args.Length Then
                                s = args(c)
                                ' The file's existence is checked here, but the file is opened
                                ' only in Send. A file removed in between fails at send time.
                                If File.Exists(s) Then
                                    ms.Attachments.Add(s)
                                Else
                                    Console.WriteLine($"Cannot find attachment '{s}' [C6SM-0014]")
                                    valid = False
                                End If
                            Else
                                Console.WriteLine("Attachment file not specified [C6SM-0015]")
                                valid = False
                            End If

                        ' These options and the value that follows each one are skipped without
                        ' any effect.
                        Case "-unlock", "-log"
                            ' ignore
                            c += 1

                        ' An unknown option is reported but does not clear valid, so the run can
                        ' still go on to send.
                        Case Else
                            Console.WriteLine($"Unrecognized argument '{args(c)}' [C6SM-0016]")
                    End Select
                Next
            Catch ex As Exception
                WriteExceptionToConsole(ex)
                valid = False
                Environment.ExitCode = cExitCode_InputError
            End Try
        End If

        If valid Then
            ' hostSet alone is not enough: "-host" followed by a blank value sets the flag but
            ' still fails with C6SM-0018.
            If Not hostSet Then
                Console.WriteLine("Host not specified [C6SM-0017]")
                valid = False
            ElseIf String.IsNullOrEmpty(ms.SmtpHost) OrElse ms.SmtpHost.Trim.Length = 0 Then
                Console.WriteLine("Host not specified [C6SM-0018]")
                valid = False
            End If
            ' Only the presence of -to is checked here. An empty or malformed address fails later,
            ' when Send builds the message.
            If Not recipientSet Then
                Console.WriteLine("Recipient address(es) not specified [C6SM-0019]")
                valid = False
            End If
        End If

        If Not valid Then
            Console.WriteLine("Failed. [C6SM-0020]")
            Environment.ExitCode = cExitCode_InputError
        End If

        If valid Then
            Try
                Console.WriteLine("Sending...")
                ' Send(True) either returns True or throws, so the Catch is the only failure path.
                ' On success the exit code is set to 0 explicitly.
                If ms.Send(True) Then
                    Environment.ExitCode = cExitCode_Success
                    Console.WriteLine("Success. [C6SM-0021]")
                End If
            Catch ex As Exception
                ' The wrapped exception from Send is printed with its inner causes, so the
                ' underlying SMTP or file error appears beneath "Could not send email."
                Console.WriteLine("Failed. [C6SM-0022]")
                WriteExceptionToConsole(ex)
                Environment.ExitCode = cExitCode_SendError
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prints the option list and the exit-code meanings. The code numbers come from the constants,
    ''' so they match what Execute sets.
    ''' </summary>
    Public Sub DisplayHelp()
        Console.WriteLine("OPTIONS")
        Console.WriteLine("")
        Console.WriteLine("-smtp <hostname>")
        Console.WriteLine("-host <hostname>")
        Console.WriteLine("    SMTP server or hostname (required)")
        Console.WriteLine("")
        Console.WriteLine("-port <number>")
        Console.WriteLine("    SMTP port number (default is 25)")
        Console.WriteLine("")
        Console.WriteLine("-enablessl")
        Console.WriteLine("-starttls")
        Console.WriteLine("    Use SSL/TLS for the connection. Issues a STARTTLS command.")
        Console.WriteLine("")
        Console.WriteLine("-ssl3")
        Console.WriteLine("-tls10")
        Console.WriteLine("-tls11")
        Console.WriteLine("-tls12")
        Console.WriteLine("    Specifies the TLS/SSL level to use. Default is TLS 1.2.")
        Console.WriteLine("    Ignored if -enablessl/-starttls are not used.")
        Console.WriteLine("")
        Console.WriteLine("-user <login/account name>")
        Console.WriteLine("    SMTP login (optional)")
        Console.WriteLine("")
        Console.WriteLine("-pwd <password>")
        Console.WriteLine("    SMTP password (optional)")
        Console.WriteLine("")
        Console.WriteLine("-domain <domain name>")
        Console.WriteLine("    SMTP account domain (optional)")
        Console.WriteLine("")
        Console.WriteLine("-sub <subject>")
        Console.WriteLine("    Email subject")
        Console.WriteLine("")
        Console.WriteLine("-body <body text>")
        Console.WriteLine("    Email plain-text body")
        Console.WriteLine("    Newline placeholder $NL$ is allowed")
        Console.WriteLine("")
        Console.WriteLine("-fbody <text file>")
        Console.WriteLine("-bodyfile <text file>")
        Console.WriteLine("    Reads the email plain-text body from a file")
        Console.WriteLine("")
        Console.WriteLine("-from <email address>")
        Console.WriteLine("    From email address")
        Console.WriteLine("")
        Console.WriteLine("-to <email address list>")
        Console.WriteLine("    One or more recipients")
        Console.WriteLine("    Separate recipients with commas (,)")
        Console.WriteLine("")
        Console.WriteLine("-a <attachment file>")
        Console.WriteLine("    Adds an attachment to the email. Multiple -a arguments can be included.")
        Console.WriteLine("")
        Console.WriteLine("EXIT CODES")
        Console.WriteLine($"{cExitCode_Success} = mail was successfully sent")
        Console.WriteLine($"{cExitCode_InputError} = input or parsing error; could not send mail")
        Console.WriteLine($"{cExitCode_SendError} = communication or transmission error; could not send mail")
    End Sub

    ''' <summary>
    ''' Fills fileContents with the whole file and returns True, or prints the reason and returns
    ''' False, leaving fileContents unchanged. Existence is checked first, and read errors such as a
    ''' locked file are still caught.
    ''' </summary>
    Private Function ReadTextFile(filename As String, ByRef fileContents As String) As Boolean
        Try
            If Not File.Exists(filename) Then
                Console.WriteLine($"Cannot find file '{filename}' [C6SM-0023]")
                Return False
            Else
                fileContents = File.ReadAllText(filename)
                Return True
            End If
        Catch ex As Exception
            WriteExceptionToConsole(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Prints the message, then recurses into each InnerException with two more spaces of indent.
    ''' For example, a send failure prints "Could not send email. [ZZ-0190]" and, below it, the
    ''' cause's message indented by two spaces.
    ''' </summary>
    Private Sub WriteExceptionToConsole(ex As Exception, Optional prefix As String = "")
        Console.WriteLine(prefix & ex.Message)
        If Not (ex.InnerException Is Nothing) Then
            WriteExceptionToConsole(ex.InnerException, prefix & "  ")
        End If
    End Sub
End Module
