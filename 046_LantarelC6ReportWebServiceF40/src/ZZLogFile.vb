Option Explicit On

Imports System.IO
Imports System.Threading

''' <summary>
''' Each instance owns at most one open StreamWriter, guarded by mWriteLockObject. The Shared
''' WriteToLog overloads open and close their own writer per call and never touch instance state.
''' </summary>
Friend Class ZZLogFile : Implements IDisposable

    Const cDateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

    <Flags()>
    Friend Enum LogFileOptions
        None = 0
        ShowMilliseconds = 2 ^ 0
        ShowTimestamp = 2 ^ 1
        ShowThreadID = 2 ^ 2
    End Enum

    Public Shared Function BuildLogFilename(folderPath As String, baseFilename As String, Optional additionalLabel As String = Nothing) As String
        '
        ' This function builds a log filename by appending a timestamp, an optional label
        ' and the process id to the base filename, e.g. "LOG 2010-09-12 18.44.27.07348.log"
        ' if the base filename passed is 'LOG'
        '
        Dim strLogFileName As String = Nothing

        ' A label that is empty after trimming adds nothing, so no stray dot appears before the
        ' process id.
        If Not String.IsNullOrEmpty(additionalLabel) Then
            additionalLabel = additionalLabel.Trim()
            If additionalLabel.Length Then
                additionalLabel = "." & additionalLabel
            End If
        End If

        ' Dots replace colons in the time because colons are not allowed in Windows filenames.
        ' {3:00000} pads the process id to at least five digits, e.g. 7348 becomes 07348; longer
        ' ids are kept whole.
        strLogFileName =
            String.Format("{0} {1:yyyy-MM-dd HH.mm.ss}{2}.{3:00000}.log",
                baseFilename, Date.Now, additionalLabel, Process.GetCurrentProcess().Id)

        Return Path.Combine(folderPath, strLogFileName)
    End Function

    Public Shared Function WriteToLog(logPathAndFilename As String, strText As String, Optional options As LogFileOptions = LogFileOptions.ShowTimestamp, Optional maxRetryAttempts As Integer = 3, Optional logTitle As String = Nothing) As Boolean
        '
        ' This function is standalone and thread-safe. It can be called to add a line to
        ' the specified log file one time only. If multiple lines are to be added then
        ' consider instantiating a ZZLogFile object and calling the WriteToLog() method
        ' on that instance.
        '
        ' This method exists so that the log is not kept open, which will prevent other
        ' processes from reading it.
        '
        ' ** The logPathAndFilename parameter MUST be a fully qualified filename. **
        '
        Dim s As StreamWriter = WriteToLog_GetStreamWriter(logPathAndFilename, maxRetryAttempts)

        ' Returning Nothing from a Boolean function yields False.
        If s Is Nothing Then
            '
            ' The log file could not be opened (WriteToLog_GetStreamWriter)
            '
            Return Nothing

        ElseIf Not String.IsNullOrEmpty(logTitle) Then
            '
            ' We want to add a title to the start of the file
            '
            Try
                ' A title takes precedence: when logTitle is given, strText is not written. Close
                ' flushes the writer, so no forced flush is requested.
                Dim ok As Boolean = WriteToLogCore(s, GetTitleText(logPathAndFilename, logTitle), False, False, False, False, Nothing)
                s.Close()
                Return ok

            Catch ex As Exception
                '
                ' Eat it; at least we tried...
                '
                Return False
            End Try


        ElseIf Not String.IsNullOrEmpty(strText) Then
            '
            ' Call the Write routine
            '
            Try
                ' The text is written as a framed block from GetTitleText, not as a timestamped
                ' line.
                Dim ok As Boolean = WriteToLogCore(s, GetTitleText(logPathAndFilename, strText), False, False, False, False, Nothing)
                s.Close()
                Return ok

            Catch ex As Exception
                '
                ' Eat it; at least we tried...
                '
                Return False
            End Try

        Else
            '
            ' User didn't pass anything to write; just finish up
            '
            Try
                s.Close()
                Return True

            Catch ex As Exception
                '
                ' Eat it; at least we tried...
                '
                Return False
            End Try
        End If
    End Function

    Public Shared Function WriteToLog(logPathAndFilename As String, strText As String, ex As Exception, Optional options As LogFileOptions = LogFileOptions.ShowTimestamp, Optional maxRetryAttempts As Integer = 3) As Boolean
        '
        ' This function is standalone and thread-safe. It can be called to add a line to
        ' the specified log file one time only. If multiple lines are to be added then
        ' consider instantiating a ZZLogFile object and calling the WriteToLog() method
        ' on that instance.
        '
        ' This method exists so that the log is not kept open, which will prevent other
        ' processes from reading it.
        '
        ' ** The logPathAndFilename parameter MUST be a fully qualified filename. **
        '
        Dim s As StreamWriter = WriteToLog_GetStreamWriter(logPathAndFilename, maxRetryAttempts)

        If s Is Nothing Then
            '
            ' The log file could not be opened (WriteToLog_GetStreamWriter)
            '
            Return Nothing

        ElseIf Not String.IsNullOrEmpty(strText) Then
            '
            ' Call the Write routine
            '
            Try
                Dim ok As Boolean = WriteToLogCore(s, strText, False, (options And LogFileOptions.ShowMilliseconds) <> LogFileOptions.None, (options And LogFileOptions.ShowTimestamp) <> LogFileOptions.None, (options And LogFileOptions.ShowThreadID) <> LogFileOptions.None, Nothing)
                If ok AndAlso ex IsNot Nothing Then
                    WriteToLog_Exception(s, ex, (options And LogFileOptions.ShowMilliseconds) <> LogFileOptions.None, (options And LogFileOptions.ShowTimestamp) <> LogFileOptions.None, (options And LogFileOptions.ShowThreadID) <> LogFileOptions.None)
                End If
                s.Close()
                Return ok

            Catch ex2 As Exception
                '
                ' Eat it; at least we tried...
                '
                Return False
            End Try

        Else
            If ex IsNot Nothing Then
                ' Write failures are absorbed inside WriteToLogCore, so this call needs no Try of
                ' its own.
                WriteToLog_Exception(s, ex, (options And LogFileOptions.ShowMilliseconds) <> LogFileOptions.None, (options And LogFileOptions.ShowTimestamp) <> LogFileOptions.None, (options And LogFileOptions.ShowThreadID) <> LogFileOptions.None)
            End If

            '
            ' End of the line bucko...
            '
            Try
                s.Close()
                Return True

            Catch ex2 As Exception
                '
                ' Eat it; at least we tried...
                '
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing once the attempts run out. With maxRetryAttempts = 3 the open is tried 4
    ''' times, with a 50 ms pause after each failure, about 200 ms in all. Zero or a negative value
    ''' gives a single attempt.
    ''' </summary>
    Private Shared Function WriteToLog_GetStreamWriter(logPathAndFilename As String, maxRetryAttempts As Integer) As StreamWriter
        '
        ' Attempt to open the log file. The file will be appended to if it already
        ' exists; otherwise it is created.
        '
        ' The logPathAndFilename parameter MUST be a fully qualified filename.
        '
        Dim sw As StreamWriter
        Dim intRetryCount As Integer = 0

        Do
            Try
                ' Append mode creates the file if it is missing. ASCII encoding writes any
                ' non-ASCII character as '?'.
                sw = New StreamWriter(logPathAndFilename, True, Text.Encoding.ASCII)

            Catch ex As Exception
                '
                ' Oops, couldn't open 'er up.....try again in 50 ms
                '
                sw = Nothing
                intRetryCount += 1
                Thread.Sleep(50)
            End Try

            ' Checked after every attempt; a successful open leaves intRetryCount unchanged and ends the
            ' loop.
            If intRetryCount > maxRetryAttempts Then
                '
                ' Just give up...
                '
                Return Nothing
            End If
        Loop While sw Is Nothing

        Return sw
    End Function


#Region "Start and Stop Log"

    ''' <summary>
    '''   Returns whether the log file is active. An active log file will indicate
    '''   that the StartLog() function was successfully called and that it has not
    '''   been stopped.
    ''' </summary>
    ReadOnly Property IsActive As Boolean
        <DebuggerStepThrough()>
        Get
            ' mSW is set only by a successful StartLog, and cleared by StopLog or a failed open.
            Return mSW IsNot Nothing
        End Get
    End Property

    ''' <summary>
    '''   Configured log filename, set when the StartLog() function is passed
    '''   a filename.
    ''' </summary>
    ''' <returns>Log filename; possibly nothing</returns>
    ReadOnly Property FileName() As String
        <DebuggerStepThrough()>
        Get
            Return mFilename
        End Get
    End Property

    Private mFilename As String

    ''' <summary>
    '''   Any errors encountered during operations performed by this instance.
    ''' </summary>
    ''' <returns>Error message; possibly nothing</returns>
    ReadOnly Property LogError As String
        <DebuggerStepThrough()>
        Get
            Return mErrorMsg
        End Get
    End Property

    Private mErrorMsg As String

    ''' <summary>
    '''   Starts a new log file. The log file will be created, or appended to should
    '''   it already exist.
    ''' </summary>
    ''' <param name="logFilename">Path and filename of the log file</param>
    ''' <param name="logTitle">Optional paragraph that is logged to the file at the start of the log file to provide some context around the log file file contents.</param>
    ''' <returns>Returns TRUE if the log file is started; FALSE otherwise. If False is returned, check the LogError property for a detailed error message</returns>
    Function StartLog(logFilename As String, Optional logTitle As String = Nothing, Optional options As LogFileOptions = LogFileOptions.ShowTimestamp) As Boolean
        '
        ' Pick-up log filename configuration
        '
        SyncLock mWriteLockObject  ' Don't let anyone else call this function while we're doing our business
            ' SyncLock is re-entrant on the same thread, so StopLog can take the same lock here.
            ' The previous file receives its END line before it is closed.
            If IsActive Then
                '
                ' Ensure that logging is stopped and that any open data files are closed
                '
                StopLog()
            End If

            mFilename = logFilename
            ' Clearing the error here means LogError reports only problems since this start.
            mErrorMsg = Nothing
            mShowMS = ((options And LogFileOptions.ShowMilliseconds) <> LogFileOptions.None)
            mShowTStamp = ((options And LogFileOptions.ShowTimestamp) <> LogFileOptions.None)
            mShowThreadID = ((options And LogFileOptions.ShowThreadID) <> LogFileOptions.None)

            Try
                mSW = New StreamWriter(FileName, True, Text.Encoding.ASCII)
            Catch ex As Exception
                ' Arguments are positional: {1} is the filename and {0} the exception message.
                mErrorMsg = String.Format("[ZZ-0098] Can't create log file '{1}'. {0}", ex.Message, FileName)
                mSW = Nothing
                Return False
            End Try

            ' This marker uses a 12-hour clock with AM/PM, unlike the 24-hour cDateFormat of
            ' ordinary lines.
            mSW.WriteLine(String.Format("** START CeDAR log file  {0:yyyy-MM-dd hh:mm:ss tt} **", Date.Now))

            If logTitle Is Nothing OrElse logTitle.Length = 0 Then
                ' Don't write a title
                '
            Else
                ' Write a title
                '
                Try
                    ' Flushed at once so the title is on disk even if nothing else is written.
                    WriteToLogCore(mSW, GetTitleText(logFilename, logTitle), True, False, False, False, Nothing)
                Catch ex2 As Exception
                    ' A failed title is only recorded; the log stays active and StartLog still
                    ' returns True.
                    mErrorMsg = String.Format("[ZZ-0099] {0}", ex2.Message)
                End Try
            End If
        End SyncLock

        ' All done...
        '
        Return True
    End Function

    Private Shared Function GetTitleText(logFilename As String, logTitle As String) As String
        Dim Txt(0 To 14) As String
        Dim i As Integer
        Dim iMaxLen As Integer

        Txt(0) = ""
        Txt(1) = logTitle
        Txt(2) = Format(Date.Now, "Long Date") & " " & Format(Date.Now, "Long Time")
        Txt(3) = ""
        Txt(4) = "Installed CeDAR Releases:"
        Txt(5) = "    (todo)"
        Txt(6) = "    (todo)"
        Txt(7) = "    (todo)"
        Txt(8) = "Log Filename:       " & logFilename

        Dim exeAsm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Txt(9) = "Assembly Location:  " & exeAsm.Location
        Txt(10) = "Assembly Full Name: " & exeAsm.GetName().FullName
        exeAsm = Nothing

        Txt(11) = "Machine Name:       " & Environment.MachineName
        Txt(12) = "O/S:                " & Environment.OSVersion.ToString()
        Txt(13) = ""
        Txt(14) = ""

        '
        ' Surround text with * marks
        '
        For i = LBound(Txt) To UBound(Txt)
            If Txt(i).Length > iMaxLen Then iMaxLen = Txt(i).Length
        Next

        ' The border is the longest line plus 6, matching "** " + padded text + " **"; e.g. a
        ' 40-character longest line gives 46 stars.
        Txt(0) = New String("*"c, iMaxLen + Len("**  **"))
        Txt(UBound(Txt) - 1) = Txt(0)

        ' Runs over indices 1 to 12. Index 13 is the lower border and index 14 stays empty.
        For i = LBound(Txt) + 1 To UBound(Txt) - 2
            Txt(i) = String.Format("** {0}{1} **", Txt(i), New String(" "c, iMaxLen - Len(Txt(i))))
        Next

        Return String.Join(Environment.NewLine, Txt)
    End Function

    ''' <summary>
    '''   Stops writing to the log and permanently closes it (it is basically detached
    '''   from this instance). The StartLog method will need to be called to resume
    '''   log entries.
    ''' </summary>
    Sub StopLog()
        SyncLock mWriteLockObject
            If Not IsActive Then
                Exit Sub
            End If

            ' Finally closes the writer even when the END line cannot be written, so the file is
            ' released and IsActive becomes False.
            Try
                mSW.WriteLine(String.Format("** END CeDAR log file  {0:yyyy-MM-dd hh:mm:ss tt} **", Date.Now))
            Catch ex As Exception
                mErrorMsg = String.Format("[ZZ-0100] {0}", ex.Message)
            Finally
                Call mSW.Close()
                mSW = Nothing
            End Try
        End SyncLock
    End Sub
#End Region


#Region "Write To Log"

    Private mSW As StreamWriter
    Private mShowMS As Boolean
    Private mShowTStamp As Boolean
    Private mShowThreadID As Boolean

    ''' <summary>
    ''' Guards mSW and the display flags for StartLog, StopLog and all instance writes.
    ''' </summary>
    Dim mWriteLockObject As New Object

    Sub WriteToLog(strText() As String, Optional blnForceFlushToDisk As Boolean = False)
        SyncLock mWriteLockObject
            If Not IsActive Then
                '
                ' Not logging; just return
                '
                Exit Sub

            ElseIf strText Is Nothing Then
                Exit Sub
            End If

            ' The first failed line stops the log, and the remaining lines are dropped.
            For Each s As String In strText
                If Not WriteToLogCore(mSW, s, blnForceFlushToDisk, mShowMS, mShowTStamp, mShowThreadID, Nothing) Then
                    StopLog()
                    Exit For
                End If
            Next
        End SyncLock
    End Sub

    Sub WriteToLog(strText As String, Optional blnForceFlushToDisk As Boolean = False)
        SyncLock mWriteLockObject
            If Not IsActive Then
                '
                ' Not logging; just return
                '
                Exit Sub
            End If

            ' A failed write closes the log, so later calls return at once until StartLog is
            ' called again.
            If Not WriteToLogCore(mSW, strText, blnForceFlushToDisk, mShowMS, mShowTStamp, mShowThreadID, Nothing) Then
                StopLog()
            End If
        End SyncLock
    End Sub

    Sub WriteToLog(strText As String, ex As Exception)
        SyncLock mWriteLockObject
            If Not IsActive Then
                '
                ' Not logging; just return
                '
                Exit Sub
            End If

            If Not String.IsNullOrEmpty(strText) Then
                If Not WriteToLogCore(mSW, strText, False, mShowMS, mShowTStamp, mShowThreadID, Nothing) Then
                    StopLog()
                End If
            End If

            If ex IsNot Nothing Then
                WriteToLog_Exception(mSW, ex, mShowMS, mShowTStamp, mShowThreadID)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes each message of the InnerException chain on its own line, outermost first. Only the
    ''' innermost write is flushed, so the whole chain reaches disk with one flush. ex must not be
    ''' Nothing.
    ''' </summary>
    Private Shared Sub WriteToLog_Exception(sw As StreamWriter, ex As Exception, showMS As Boolean, showTStamp As Boolean, showThreadID As Boolean)
        WriteToLogCore(sw, ex.Message, (ex.InnerException Is Nothing), showMS, showTStamp, showThreadID, Nothing)

        If ex.InnerException IsNot Nothing Then
            '
            ' Attempt to write that one too...
            '
            WriteToLog_Exception(sw, ex.InnerException, showMS, showTStamp, showThreadID)
        End If
    End Sub

    ''' <summary>
    ''' Callers must either hold mWriteLockObject for the instance writer or own the writer
    ''' outright, as the Shared overloads do. With a timestamp and thread id 7, a line reads
    ''' "yyyy-MM-dd HH:mm:ss.fff t7    " followed by the text.
    ''' </summary>
    Private Shared Function WriteToLogCore(sw As StreamWriter, strText As String, blnForceFlushToDisk As Boolean, showMS As Boolean, showTStamp As Boolean, showThreadID As Boolean, ByRef errorMsg As String) As Boolean
        ' This is the common code that updates the log file; it does not
        ' lock the instance lock object and should not be called directly.
        '
        Try
            errorMsg = Nothing

            ' Doesn't do us much good to log an error (*to the log file*).
            '
            If showTStamp Then
                sw.Write(Format(Date.Now, cDateFormat))
                sw.Write(" "c)
            End If

            If showThreadID Then
                sw.Write(String.Format("t{0,-3} ", Thread.CurrentThread.ManagedThreadId()))
            End If

            ' One more space separates the prefix from the text whenever any display flag is set.
            If (showMS OrElse showTStamp) OrElse showThreadID Then
                sw.Write(" "c)
            End If

            sw.WriteLine(strText)

            If blnForceFlushToDisk Then
                sw.Flush()
            End If

            Return True

        Catch ex As Exception
            errorMsg = String.Format("[ZZ-0101] {0}", ex.Message)
            Return False

        End Try
    End Function

    Sub Flush()
        '
        ' Ensure the current log buffer is flushed to disk
        '
        SyncLock mWriteLockObject
            If Not IsActive Then
                '
                ' No log file
                '
                Exit Sub
            End If

            ' A failed flush is only recorded in LogError; the writer stays open and the log stays
            ' active.
            Try
                mSW.Flush()

            Catch ex As Exception
                mErrorMsg = String.Format("[ZZ-0161] {0}", ex.Message)
            End Try
        End SyncLock
    End Sub

#End Region

#Region "IDisposable Support"

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If IsActive Then
                    ' Written while the log is still active. The lock taken by WriteToLog is
                    ' released before StopLog takes it again.
                    WriteToLog("Stopping log (log instance is being disposed)")
                    StopLog()
                End If
            End If
        End If

        ' Set on every call, so later Dispose calls do nothing.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
