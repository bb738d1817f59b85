Imports System.ComponentModel
''' <summary>
''' Runs a batch file as a hidden child process and appends everything it prints to the caller's
''' log file. Afterwards the file is handed back to the LogFile object.
''' </summary>
Public Class ShellOps

    ' The background process for the batch file. The process will execute the batch file and exit the cmd line window automatically. 
    Private WithEvents mBatchFileProcess As Process
    Private mLogFileWriter As System.IO.StreamWriter

    <System.Runtime.InteropServices.DllImport("kernel32", _
        CharSet:=System.Runtime.InteropServices.CharSet.Ansi, _
        ExactSpelling:=True, EntryPoint:="WaitForSingleObject", _
        SetLastError:=True)> _
    Private Shared Function WaitForSingleObject( _
                    ByVal hHandle As Long, _
                    ByVal dwMilliseconds As Long) _
                    As Long
    End Function

    <System.Runtime.InteropServices.DllImport("kernel32", _
        CharSet:=System.Runtime.InteropServices.CharSet.Ansi, _
        ExactSpelling:=True, EntryPoint:="OpenProcess", _
        SetLastError:=True)> _
    Private Shared Function OpenProcess( _
                    ByVal dwDesiredAccess As Long, _
                    ByVal bInheritHandle As Long, _
                    ByVal dwProcessId As Long) _
                    As Long
    End Function

    ''' <summary>
    ''' Returns False when logFile is Nothing, when the process exits with a nonzero code, or
    ''' when it cannot be started. On return the log has been reopened with the StartLog
    ''' defaults, so any millisecond or title settings the caller chose are gone.
    ''' </summary>
    Public Function ShellandWait(ByVal cmdLine As String, ByRef logFile As LogFile) As Boolean

        Dim mLogFile As New LogFile
        Dim success As Boolean = True

        Try
            If logFile Is Nothing Then
                Return False
            End If
            ' Replaces the placeholder instance created above, so all later calls act on the
            ' caller's object.
            mLogFile = logFile ' To store the object, logFile, in the class memory
            mLogFile.WriteToLog(vbCrLf & "=========================================")
            mLogFile.WriteToLog("In ShellandWait function - executing command lines" & vbCrLf)

            Dim loggingFileName As String = mLogFile.FileName
            ' The log's own writer must be released first. A second StreamWriter opened for
            ' append on a file that another writer still holds fails with a sharing error.
            mLogFile.StopLog()
            ' Open the log file 
            mLogFileWriter = New System.IO.StreamWriter(loggingFileName, True)
            mLogFileWriter.WriteLine()

            mBatchFileProcess = New Process

            'Start to run the batch file 
            With mBatchFileProcess
                ' Redirecting standard output and error requires UseShellExecute to be False.
                .StartInfo.UseShellExecute = False
                .StartInfo.RedirectStandardOutput = True
                .StartInfo.RedirectStandardError = True

                .StartInfo.FileName = cmdLine
                .StartInfo.Arguments = Nothing
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.CreateNoWindow = True
                .Start()
                ' The async readers raise the DataReceived events below from other threads.
                ' That is why mLogFileWriter is opened before these calls and only closed
                ' after the wait.
                .BeginErrorReadLine()
                .BeginOutputReadLine()

                ' Wait the batch file to run until it is complete. 
                If Not .WaitForExit(43200000) Then ' Time out after 12 hours; 12hrs*60min/hr*60sec/min*1000mili-sec/sec = 43,200,000 mili-secs
                    .Kill()
                End If
                ' Waits for the redirected output to be fully delivered to the handlers.
                .WaitForExit()
            End With

            mLogFileWriter.Close()
            mLogFileWriter = Nothing
            ' StartLog writes a new START banner and restores the default timestamp options.
            mLogFile.StartLog(loggingFileName)
            ' Write the result to the login file 
            mLogFile.WriteToLog("Finished execution. The exit code is " & mBatchFileProcess.ExitCode & vbCrLf)
            mLogFile.WriteToLog("Executing commandlines is complete.")

            ' The batch files built by Extract end with "exit %FOUNDERROR%", so any failed bcp
            ' step shows up here as exit code 1.
            If (mBatchFileProcess.ExitCode <> 0) Then
                mLogFile.WriteToLog("Problem occurred during executing bcp utility command lines [DBUTILS-042].")
                success = False
            End If

            ' Free the associated system resources.

            mBatchFileProcess.Close()

        Catch ex As System.ComponentModel.Win32Exception
            ' Reopen the log so that the error can be recorded.
            If mLogFileWriter IsNot Nothing Then
                mLogFileWriter.Close()
                mLogFileWriter = Nothing
                mLogFile.StartLog(mLogFile.FileName)
            End If
            ' Win32 codes 2 and 5 are file-not-found and access-denied.
            Select Case ex.NativeErrorCode
                Case 2
                    mLogFile.WriteToLog(ex.Message & ". Check the path [DBUTILS-043].")
                Case 5
                    mLogFile.WriteToLog(ex.Message & ". You do not have permission to run the process [DBUTILS-044].")
                Case Else
                    mLogFile.WriteToLog(ex.Message & ". Unable to execute the batch file [DBUTILS-045].")
            End Select
            success = False
        Finally
            If mLogFileWriter IsNot Nothing Then
                mLogFileWriter.Close()
            End If
            If mBatchFileProcess IsNot Nothing Then
                mBatchFileProcess.Close()
            End If
        End Try

        ' Placed outside the Try so it also closes the section after a start failure.
        mLogFile.WriteToLog(vbCrLf & "=========================================" & vbCrLf)
        Return success
    End Function

    ' This event handler will print the standard error generated by the batch file called by the background process.
    Private Sub mBatchFileProcess_ErrorDataReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs) _
    Handles mBatchFileProcess.ErrorDataReceived
        Try
            ' e.Data is Nothing at end of stream, which writes an empty line. Lines that
            ' arrive while no writer is open are dropped.
            If mLogFileWriter IsNot Nothing Then
                mLogFileWriter.WriteLine(e.Data)
            End If
        Catch ex As Exception
            ' Only fires in debug builds. In release a failed write is swallowed, so reading
            ' the output carries on.
            Debug.Assert(False)
        End Try
    End Sub
    ' This event handler will print the standard output produced by the batch file called by the background process.
    Private Sub mBatchFileProcess_OutputDataReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs) _
    Handles mBatchFileProcess.OutputDataReceived
        Try
            If mLogFileWriter IsNot Nothing Then
                mLogFileWriter.WriteLine(e.Data)
            End If
        Catch ex As Exception
            Debug.Assert(False)
        End Try
    End Sub

End Class
