' Sets up the Visual Basic application framework so frmMain is the main form and the program ends
' when that form closes, then checks command-line arguments at startup. Any argument containing a
' question mark shows a help box and cancels startup, so the main form never opens.
Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThrough()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' False lets several copies run at the same time.
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThrough()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.frmMain
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As System.Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup

            'Check sent parameters
            If My.Application.CommandLineArgs.Count <> 0 Then
                ' Only the help switch is acted on in this loop.
                For Each strArg As String In My.Application.CommandLineArgs

                    ' Contains matches "?" anywhere, so both "?" and "/?" trigger help.
                    If strArg.Contains("?") Then

                        'Show help
                        ShowHelpMsgBox()

                        'Close the app
                        e.Cancel = True

                        ' Stops after the first match so the help box appears only once.
                        Return

                    End If

                Next

            End If

        End Sub


        Private Sub ShowHelpMsgBox()
            Dim strMessage As New System.Text.StringBuilder

            strMessage.AppendLine("?             Help")
            strMessage.AppendLine("/AUTO         Automatically generate report to ftp site for yesterday")
            strMessage.AppendLine("/DAHS=        DAHS ID")
            ' The title comes from the assembly's product name.
            MsgBox(strMessage.ToString, MsgBoxStyle.Information, My.Application.Info.ProductName & " Command Lines")
        End Sub

    End Class

End Namespace
