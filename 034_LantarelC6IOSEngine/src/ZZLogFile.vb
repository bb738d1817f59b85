' Appends ASCII text lines to log files in two ways. The shared WriteToLog overloads open, write
' and close the file on every call, while an instance keeps one StreamWriter open from StartLog
' until StopLog or Dispose. Both paths format lines in WriteToLogCore, which adds the optional
' timestamp and thread-ID prefix. Exceptions are written by WriteToLog_Exception, one line per
' message down the InnerException chain. Instance members share the writer, format flags and last
' error under one lock; writes do nothing until StartLog has opened a file, and a failed write
' closes the log.
Imports System.IO
Imports System.Threading
Friend Class ZZLogFile : Implements IDisposable
  ''' <summary>
  ''' Per-line timestamp format, using a 24-hour clock with milliseconds; the START and END banners
  ''' use their own 12-hour format.
  ''' </summary>
  Const cDateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

  ''' <summary>
  ''' The values are powers of two so they combine with Or; ShowTimestamp Or ShowThreadID is 6. Each
  ''' flag is tested with And plus CBool, which is True for any nonzero result.
  ''' </summary>
  <Flags()> _
  Friend Enum LogFileOptions As Integer
    None = 0
    ShowMilliseconds = 1
    ShowTimestamp = 2
    ShowThreadID = 4
  End Enum

  ''' <summary>
  ''' Builds "&lt;base&gt; &lt;local time&gt;[.&lt;label&gt;].&lt;pid&gt;.log" inside folderPath,
  ''' with dots in the time because colons are not allowed in Windows file names. The process ID is
  ''' padded to at least five digits, so label " run " and process 42 end the name in
  ''' ".run.00042.log".
  ''' </summary>
  Public Shared Function BuildLogFilename(ByVal folderPath As String, ByVal baseFilename As String, Optional ByVal additionalLabel As String = Nothing) As String
    Dim strRetVal As String = Nothing

    ' A label that is Nothing, empty or all spaces adds nothing to the name, because String.Format
    ' renders Nothing as empty; any other label is trimmed and given a leading dot.
    If Not String.IsNullOrEmpty(additionalLabel) Then
      additionalLabel = additionalLabel.Trim
      If additionalLabel.Length = 0 Then
      Else
        additionalLabel = "." & additionalLabel
      End If
    End If

    strRetVal = String.Format("{0} {1:yyyy-MM-dd HH.mm.ss}{2}.{3:00000}.log", baseFilename, DateTime.Now, additionalLabel, System.Diagnostics.Process.GetCurrentProcess.Id)
    Return Path.Combine(folderPath, strRetVal)
  End Function


  ''' <summary>
  ''' Writes a framed GetTitleText banner, never a plain line: logTitle wins when given and strText
  ''' is then ignored, otherwise strText itself is framed. Returns False when the file could not be
  ''' opened or the close threw.
  ''' </summary>
  Public Shared Function WriteToLog(ByVal logPathAndFilename As String, ByVal strText As String, Optional ByVal options As LogFileOptions = LogFileOptions.ShowTimestamp, _
                                    Optional ByVal maxRetryAttempts As Integer = 3, Optional ByVal logTitle As String = Nothing) As Boolean
    'If strText Is Nothing then, the method will simply close the file
    Dim errMsg As String = Nothing
    Dim swLog As StreamWriter = WriteToLog_GetStreamWriter(logPathAndFilename, maxRetryAttempts)

    If swLog Is Nothing Then
      Return False
    End If


    If Not String.IsNullOrEmpty(logTitle) Then
      Try
        Dim ok As Boolean = WriteToLogCore(swLog, GetTitleText(logPathAndFilename, logTitle), False, False, False, False, errMsg)
        swLog.Close()

        Return ok
      Catch ex As Exception
        Return False
      End Try
    Else

      If Not String.IsNullOrEmpty(strText) Then
        Try
          Dim ok As Boolean = WriteToLogCore(swLog, GetTitleText(logPathAndFilename, strText), False, False, False, False, errMsg)
          swLog.Close()

          Return ok
        Catch ex As Exception
          Return False
        End Try
      Else
        Try
          swLog.Close()

          Return True
        Catch ex As Exception
          Return False
        End Try
      End If
    End If

  End Function

  ''' <summary>
  ''' Writes strText as one formatted line, followed by the exception's messages when ex is given.
  ''' </summary>
  Public Shared Function WriteToLog(ByVal logPathAndFilename As String, ByVal strText As String, ByVal ex As Exception, _
                                    Optional ByVal options As LogFileOptions = LogFileOptions.ShowTimestamp, _
                                    Optional ByVal maxRetryAttempts As Integer = 3) As Boolean
    'If strText Is Nothing then, the method will simply close the file
    Dim errMsg As String = Nothing
    Dim swLog As StreamWriter = WriteToLog_GetStreamWriter(logPathAndFilename, maxRetryAttempts)

    If swLog Is Nothing Then
      Return False
    ElseIf Not String.IsNullOrEmpty(strText) Then

      Try
        Dim ok As Boolean = WriteToLogCore(swLog, strText, False, _
                       CBool(options And LogFileOptions.ShowMilliseconds), _
                       CBool(options And LogFileOptions.ShowTimestamp), _
                       CBool(options And LogFileOptions.ShowThreadID), _
                       errMsg)
        ' The exception chain follows only a successful text line, so a failed text write returns
        ' False without writing the chain.
        If ok AndAlso ex IsNot Nothing Then
          WriteToLog_Exception(swLog, ex, _
                       CBool(options And LogFileOptions.ShowMilliseconds), _
                       CBool(options And LogFileOptions.ShowTimestamp), _
                       CBool(options And LogFileOptions.ShowThreadID))
        End If
        swLog.Close()
        Return ok
      Catch ex2 As Exception
        Return False
      End Try
    Else
      If ex IsNot Nothing Then
        WriteToLog_Exception(swLog, ex, _
                       CBool(options And LogFileOptions.ShowMilliseconds), _
                       CBool(options And LogFileOptions.ShowTimestamp), _
                       CBool(options And LogFileOptions.ShowThreadID))
      End If
      Try
        swLog.Close()

        Return True
      Catch ex2 As Exception
        Return False
      End Try
    End If
  End Function


  ''' <summary>
  ''' Opens the file in append mode, which creates it if missing; ASCII encoding writes non-ASCII
  ''' characters as "?". Each failed open adds one to the count and sleeps 50 ms, and the loop quits
  ''' once the count exceeds maxRetryAttempts. The default of 3 therefore allows four opens, and 0
  ''' allows one.
  ''' </summary>
  Private Shared Function WriteToLog_GetStreamWriter(ByVal logPathAndFilename As String, ByVal maxRetryAttempts As Integer) As StreamWriter
    Dim sw As StreamWriter
    Dim intRetryCount As Integer = 0

    Do
      Try
        sw = New StreamWriter(logPathAndFilename, True, System.Text.Encoding.ASCII)
      Catch ex As Exception
        sw = Nothing

        intRetryCount += 1
        Thread.Sleep(50)
      End Try

      If intRetryCount > maxRetryAttempts Then
        Return Nothing
      End If
    Loop While sw Is Nothing

    Return sw
  End Function

#Region " Instance methods and properties "

  Public ReadOnly Property IsActive() As Boolean
    <DebuggerStepThrough()> Get
      Return (Not mSW Is Nothing)
    End Get
  End Property

  Public ReadOnly Property FileName() As String
    <DebuggerStepThrough()> Get
      Return mFilename
    End Get
  End Property

  ''' <summary>
  ''' Holds the last failure recorded by StartLog, StopLog or Flush. Failed instance writes do not
  ''' set it: they pass Nothing for WriteToLogCore's error output and only stop the log.
  ''' </summary>
  Public ReadOnly Property LogError() As String
    <DebuggerStepThrough()> Get
      Return mErrorMsg
    End Get
  End Property

  Private mFilename As String
  Private mErrorMsg As String
  Private mShowMS As Boolean
  Private mShowTStamp As Boolean
  Private mShowThreadID As Boolean

  Private mSW As StreamWriter
  ''' <summary>
  ''' Guards mSW and the option flags in every instance member. SyncLock is re-entrant on one
  ''' thread, so members that already hold it can call StopLog without deadlocking.
  ''' </summary>
  Private mWriteLockObject As New Object


  ''' <summary>
  ''' Stops any open log first, which writes its END banner, then opens the new file for append with
  ''' the new flags. A failed open records ZZ-0098 and returns False, leaving IsActive False while
  ''' FileName keeps the attempted path.
  ''' </summary>
  Public Function StartLog(ByVal logFilename As String, Optional ByVal logTitle As String = Nothing, Optional ByVal options As LogFileOptions = LogFileOptions.ShowTimestamp) As Boolean
    SyncLock mWriteLockObject

      If Me.IsActive Then
        Me.StopLog()
      End If

      mFilename = logFilename
      mErrorMsg = Nothing

      Me.mShowMS = CBool(options And LogFileOptions.ShowMilliseconds)
      Me.mShowTStamp = CBool(options And LogFileOptions.ShowTimestamp)
      Me.mShowThreadID = CBool(options And LogFileOptions.ShowThreadID)

      Try
        mSW = New StreamWriter(Me.FileName, True, System.Text.Encoding.ASCII)
      Catch ex As Exception
        mErrorMsg = String.Format("[ZZ-0098] Can't create log file '{1}'. {0}", ex.Message, Me.FileName)
        mSW = Nothing
        Return False
      End Try

      mSW.WriteLine(String.Format("** START CeDAR log file  {0:yyyy-MM-dd hh:mm:ss tt} **", DateTime.Now))

      ' The title block is flushed at once. If it cannot be written, the error is recorded, but
      ' the log stays open and StartLog still returns True.
      If Not logTitle Is Nothing AndAlso logTitle.Length > 0 Then
        Try
          WriteToLogCore(mSW, GetTitleText(logFilename, logTitle), True, False, False, False, Nothing)
        Catch ex As Exception
          mErrorMsg = String.Format("[ZZ-0099] {0}", ex.Message)
        End Try

      End If
    End SyncLock

    Return True
  End Function

  ''' <summary>
  ''' Frames a 15-line banner. The border is a row of asterisks six longer than the longest line,
  ''' and each inner line becomes "** " + text + padding + " **", exactly as wide; a longest line of
  ''' 40 gives 46-character rows. logTitle must not be Nothing, or the length scan throws.
  ''' </summary>
  Private Shared Function GetTitleText(ByVal logFilename As String, ByVal logTitle As String) As String
    Dim strLines(14) As String
    Dim intMaxLen As Integer
    Dim i As Integer

    strLines(0) = ""
    strLines(1) = logTitle
    strLines(2) = Format(DateTime.Now(), "Long Date") & " " & Format(DateTime.Now(), "Long Time")
    strLines(3) = ""
    strLines(4) = "Installed CeDAR Releases:"
    strLines(5) = "    (todo)"
    strLines(6) = "    (todo)"
    strLines(7) = "    (todo)"
    strLines(8) = "Log Filename:       " & logFilename

    Dim thisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
    strLines(9) = "Assembly Location:  " & thisAssembly.Location

    strLines(10) = "Assembly Full Name: " & thisAssembly.GetName.FullName
    thisAssembly = Nothing
    strLines(11) = "Machine Name:       " & Environment.MachineName
    strLines(12) = "O/S:                " & Environment.OSVersion.ToString()

    strLines(13) = ""
    strLines(14) = ""

    'determine length of longest field
    intMaxLen = 0
    For i = LBound(strLines) To UBound(strLines)
      If strLines(i).Length > intMaxLen Then intMaxLen = strLines(i).Length
    Next i
    strLines(0) = New String("*"c, intMaxLen + Len("**  **"))
    ' The second-to-last entry becomes the bottom border and the last stays empty. The joined text
    ' therefore ends in a line break, and WriteLine leaves one blank line after the box.
    strLines(UBound(strLines) - 1) = strLines(0)
    For i = LBound(strLines) + 1 To UBound(strLines) - 2
      strLines(i) = String.Format("** {0}{1} **", strLines(i), New String(" "c, intMaxLen - Len(strLines(i))))
    Next i

    Return String.Join(Environment.NewLine, strLines)


  End Function

  ''' <summary>
  ''' The Finally block closes and clears the writer even when the END line fails, so IsActive is
  ''' always False afterwards. A failed END line is kept as ZZ-0100.
  ''' </summary>
  Public Sub StopLog()
    SyncLock mWriteLockObject
      If Not Me.IsActive Then Return
      Try
        mSW.WriteLine(String.Format("** END CeDAR log file  {0:yyyy-MM-dd hh:mm:ss tt} **", DateTime.Now))
      Catch ex As Exception
        mErrorMsg = String.Format("[ZZ-0100] {0}", ex.Message)
      Finally
        mSW.Close()
        mSW = Nothing
      End Try
    End SyncLock
  End Sub

  ''' <summary>
  ''' Each element goes out as its own prefixed line. The first failure stops the log and drops the
  ''' rest, and later calls return at once.
  ''' </summary>
  Public Sub WriteToLog(ByVal strText() As String, Optional ByVal blnForceFlushToDisk As Boolean = False)
    SyncLock mWriteLockObject
      If Not Me.IsActive Then Return
      If strText Is Nothing Then Return

      For Each s In strText
        If Not WriteToLogCore(mSW, s, blnForceFlushToDisk, mShowMS, mShowTStamp, mShowThreadID, Nothing) Then
          Me.StopLog()
          Exit For
        End If
      Next
    End SyncLock
  End Sub

  Public Sub WriteToLog(ByVal strText As String, Optional ByVal blnForceFlushToDisk As Boolean = False)
    SyncLock mWriteLockObject
      If Not Me.IsActive Then Return
      If Not WriteToLogCore(mSW, strText, blnForceFlushToDisk, mShowMS, mShowTStamp, mShowThreadID, Nothing) Then
        Me.StopLog()
        Exit Sub
      End If

    End SyncLock
  End Sub

  ''' <summary>
  ''' The text line is never flushed on its own; the flush comes from the innermost exception line.
  ''' When ex is Nothing, the text stays buffered until Flush or StopLog.
  ''' </summary>
  Public Sub WriteToLog(ByVal strText As String, ByVal ex As Exception)
    SyncLock mWriteLockObject
      If Not Me.IsActive Then Return

      If Not String.IsNullOrEmpty(strText) Then
        If Not WriteToLogCore(mSW, strText, False, mShowMS, mShowTStamp, mShowThreadID, Nothing) Then
          Me.StopLog()
        End If
      End If


      If ex IsNot Nothing Then
        WriteToLog_Exception(mSW, ex, mShowMS, mShowTStamp, mShowThreadID)
      End If

    End SyncLock
  End Sub

  ''' <summary>
  ''' Recurses from the outermost exception to the innermost, one line per message. Only the
  ''' innermost line flushes, so the whole chain is flushed together. ex must not be Nothing.
  ''' </summary>
  Private Shared Sub WriteToLog_Exception(ByVal sw As StreamWriter, ByVal ex As Exception, ByVal showMS As Boolean, ByVal showTStamp As Boolean, ByVal showThreadID As Boolean)
    WriteToLogCore(sw, ex.Message, (ex.InnerException Is Nothing), showMS, showTStamp, showThreadID, Nothing)
    If ex.InnerException IsNot Nothing Then
      WriteToLog_Exception(sw, ex.InnerException, showMS, showTStamp, showThreadID)
    End If
  End Sub


  ''' <summary>
  ''' Line layout is: optional timestamp and a space, then optional "t" plus the thread ID
  ''' left-aligned in three columns and a space, then one extra space if any flag is set, then the
  ''' text. Thread 12 with both prefixes gives "&lt;timestamp&gt; t12   text". Failures are returned
  ''' as False with ZZ-0101 in errorMsg, never thrown.
  ''' </summary>
  Private Shared Function WriteToLogCore(ByVal sw As StreamWriter, ByVal strText As String, ByVal blnForceFlushToDisk As Boolean, _
                                         ByVal showMS As Boolean, ByVal showTStamp As Boolean, ByVal showThreadID As Boolean, _
                                         ByRef errorMsg As String) As Boolean
    Try
      errorMsg = Nothing
      If showTStamp Then
        sw.Write(Format(DateTime.Now(), cDateFormat))
        sw.Write(" "c)
      End If
      If showThreadID Then
        sw.Write(String.Format("t{0,-3} ", Thread.CurrentThread.ManagedThreadId)) 'Thread
      End If

      ' showMS has effect only here: it adds this space but does not change the timestamp, which
      ' always has milliseconds.
      If showMS OrElse showTStamp OrElse showThreadID Then sw.Write(" "c)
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

  ''' <summary>
  ''' A failed flush is kept as ZZ-0161, and the log stays open.
  ''' </summary>
  Public Sub Flush()
    SyncLock mWriteLockObject
      If Not Me.IsActive Then Return
      Try
        mSW.Flush()
      Catch ex As Exception
        mErrorMsg = String.Format("[ZZ-0161] {0}", ex.Message)
      End Try
    End SyncLock
  End Sub

  Private disposedValue As Boolean = False        ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' Dispose() passes True. An active log then gets a closing note and its END banner before the
    ' writer closes, and later calls do nothing.
    If Not Me.disposedValue Then
      If disposing Then
        If Me.IsActive Then
          Me.WriteToLog("Stopping log (log instance is being disposed)", False)
          StopLog()
        End If

      End If

    End If
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#End Region


End Class
