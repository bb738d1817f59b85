Imports System.IO
Imports System.Threading

Imports System.Runtime.InteropServices

'===================================================================================================
Friend Class ZZLogFile : Implements IDisposable

   '##################################################################################################
#Region "Local utilities"

   '==================================================================================================
   <Flags()> _
   Friend Enum LogFileOptions
      ''' <summary>
      ''' Flags enum, so options are combined with Or; for example, ShowTimestamp Or ShowThreadID =
      ''' 6. ShowMilliseconds on its own adds only the separating space in WriteToLogCore, because
      ''' milliseconds come from cDateFormat whenever ShowTimestamp is set.
      ''' </summary>
      None = 0 ' e.g., no extra columns shown.
      ShowMilliseconds = 1
      ShowTimestamp = 2
      ShowThreadID = 4
   End Enum

   ''' <summary>
   ''' Uses a 24-hour clock with three-digit milliseconds; the START and END lines use their own
   ''' 12-hour format with AM/PM.
   ''' </summary>
   Const cDateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

#End Region
   '################################################################################################## Local utilities

   '##################################################################################################
#Region "File utilities"

   '==================================================================================================
   ' Build a log filename in canonical format.
   '
   ' Parameters:
   '    folderPath -   The folder path to write the log file to.
   '    baseFilename - The base filename (no path; no file extension)
   '    
   ' Notes: The process ID is included so that multiple instances of a program
   '    can write to separate log files.
   '
   '    The goal is to deadlock only one instance if multiple instances attempt
   '    to create similar-named log files (e.g., identical timestamp).
   '
   '    additionalLabel can be used to distinguish log files (e.g., "alarms")
   Public Overloads Shared Function BuildLogFilename(ByVal folderPath As String, _
      ByVal baseFilename As String, _
      Optional ByVal additionalLabel As String = Nothing) As String

      ' The time is written with dots instead of colons because Windows does not allow ":" in file
      ' names. The process ID is zero-padded to at least five digits, so for example ID 412 prints
      ' as "00412" and larger IDs print in full.
      Dim strFilename As String = Nothing

      ' Fix up additionalLabel, if passed by caller.
      If String.IsNullOrEmpty(additionalLabel) = False Then
         ' A label that is only whitespace trims to empty and gets no leading dot, so the name
         ' looks the same as when no label is passed.
         additionalLabel = additionalLabel.Trim()
         If additionalLabel.Length <> 0 Then
            additionalLabel = "." & additionalLabel
         End If
      End If

      ' Build a filename in canonical format.
      strFilename = String.Format("{0} {1:yyyy-MM-dd HH.mm.ss}{2}.{3:00000}.log", _
            baseFilename, _
            DateTime.Now, _
            additionalLabel, _
            System.Diagnostics.Process.GetCurrentProcess.Id)

      ' The returned path is not created or checked here; the file only comes into existence when
      ' a writer opens it.
      Return System.IO.Path.Combine(folderPath, strFilename)
   End Function

#End Region
   '################################################################################################## File utilities

   '##################################################################################################
#Region "Global write methods that allow multiple threads and use of a common log file"

   '==================================================================================================
   ' Open a log file, write text, close the log file. Usable in multithreaded scenarios
   ' (i.e., everything is in a single call and synchronized by .NET).
   '
   ' Parameters:
   '    strText - The text to write, framed as a title.
   '
   '    logTitle - A multi-line (embedded crlf's) title to write. The title
   '       can be multiline. If specified, strText is ignored.
   '
   Public Overloads Shared Function WriteToLog(ByVal logPathAndFilename As String, _
                                               ByVal strText As String, _
                                               Optional ByVal options As LogFileOptions = LogFileOptions.ShowTimestamp, _
                                               Optional ByVal maxRetryAttempts As Integer = 3, _
                                               Optional ByVal logTitle As String = Nothing) As Boolean

      ' Each call opens, writes and closes the file, so separate processes or threads can share
      ' one log file. Returns False when the file cannot be opened within the retry limit or when
      ' the write fails.
      Dim sw As StreamWriter

      ' Retry requesting a StreamWriter if it gets locked.
      sw = WriteToLog_GetStreamWriter(logPathAndFilename, maxRetryAttempts)
      If sw Is Nothing Then
         Return False
      End If

      ' logTitle takes precedence; when it is given, strText is not written at all.
      If String.IsNullOrEmpty(logTitle) = False Then
         Try
            ' All prefix flags are False, so the framed block has no timestamp or thread column.
            ' Close writes out the buffered text.
            If WriteToLogCore(sw, GetTitleText(logPathAndFilename, logTitle), False, False, False, False, Nothing) = False Then
               sw.Close()
               Return False
            End If
            sw.Close()
         Catch ex1 As Exception
            Return False
         End Try

      ElseIf String.IsNullOrEmpty(strText) = False Then
         Try
            If WriteToLogCore(sw, GetTitleText(logPathAndFilename, strText), False, False, False, False, Nothing) = False Then
               sw.Close()
               Return False
            End If
            sw.Close()
         Catch ex As Exception
            Return False
         End Try

      Else
         Try
            sw.Close()
         Catch ex As Exception
            Return False
         End Try

      End If

      Return True
   End Function

   '==================================================================================================
   ' Open a log file, write text, close the log file. Usable in multithreaded scenarios
   ' (i.e., everything is in a single call and synchronized by .NET).
   '
   ' Parameters:
   '    strText - The text to write (usually one or two lines of text); can be Nothing.
   '
   ' Retry requesting a StreamWriter if it gets locked.
   Public Overloads Shared Function WriteToLog(ByVal logPathAndFilename As String, _
                                               ByVal strText As String, _
                                               ByVal ex As Exception, _
                                               Optional ByVal options As LogFileOptions = LogFileOptions.ShowTimestamp, _
                                               Optional ByVal maxRetryAttempts As Integer = 3) As Boolean

      ' The file is reopened on every call, so each call pays the cost of opening it and may have
      ' to wait through lock retries.
      Dim sw As StreamWriter

      ' Retry requesting a StreamWriter if it gets locked.
      sw = WriteToLog_GetStreamWriter(logPathAndFilename, maxRetryAttempts)
      If sw Is Nothing Then
         Return False
      End If

      ' Write the text, if any.
      If String.IsNullOrEmpty(strText) = False Then
         Try
            ' The options flags are applied here, unlike the title overload, so each line gets the
            ' requested timestamp and thread prefix.
            Dim ok As Boolean = WriteToLogCore(sw, strText, _
              False, _
              ((options And LogFileOptions.ShowMilliseconds) <> 0), _
              ((options And LogFileOptions.ShowTimestamp) <> 0), _
              ((options And LogFileOptions.ShowThreadID) <> 0), _
              Nothing)
            If ok AndAlso ex IsNot Nothing Then WriteToLog_Exception(sw, ex, _
              ((options And LogFileOptions.ShowMilliseconds) <> 0), _
              ((options And LogFileOptions.ShowTimestamp) <> 0), _
              ((options And LogFileOptions.ShowThreadID) <> 0))
            sw.Close()
            If ok = False Then Return False
         Catch ex1 As Exception
            Return False
         End Try

      Else
         ' No text: if there is an exception, must write it here.
         If ex IsNot Nothing Then WriteToLog_Exception(sw, ex, _
              ((options And LogFileOptions.ShowMilliseconds) <> 0), _
              ((options And LogFileOptions.ShowTimestamp) <> 0), _
              ((options And LogFileOptions.ShowThreadID) <> 0))

         Try
            sw.Close()
         Catch ex2 As Exception
            Return False
         End Try

      End If

      Return True
   End Function

   ''' <summary>
   ''' Makes up to maxRetryAttempts + 1 attempts to open, sleeping 50 ms after each failure. With
   ''' the default of 3, that is up to 4 opens and about 200 ms of waiting before Nothing is
   ''' returned; 0 gives a single attempt.
   ''' </summary>
   Private Shared Function WriteToLog_GetStreamWriter(ByVal logPathAndFilename As String, ByVal maxRetryAttempts As Integer) As StreamWriter

      Dim sw As StreamWriter = Nothing
      Dim retryAttempt As Integer = 0

      Do
         Try
            ' Opens in append mode, creating the file if needed. ASCII encoding turns any
            ' non-ASCII character into "?".
            sw = New StreamWriter(logPathAndFilename, True, System.Text.Encoding.ASCII)

         Catch ex1 As Exception
            sw = Nothing
            retryAttempt += 1
            Thread.Sleep(50)
         End Try

         If retryAttempt > maxRetryAttempts Then
            Return Nothing
         End If
      Loop While sw Is Nothing

      Return sw
   End Function

#End Region
   '################################################################################################## Global write methods that allow multiple threads and use of a common log file

   '##################################################################################################
#Region "Local methods for file-based logs"

   '==================================================================================================
   ' The path and file for this instance (which is assumed to be file-based).
   Private mFilename As String

   ' An error message to report.
   Private mErrorMsg As String

   '==================================================================================================
   ' True if log is open, else false.
   Public ReadOnly Property IsActive() As Boolean
      <DebuggerStepThrough()> Get
         ' A log is active exactly while mSW is set; StopLog and a failed StartLog both clear it.
         Return (mSW IsNot Nothing)
      End Get
   End Property

   '==================================================================================================
   ' The name of the current log file. 
   Public ReadOnly Property [FileName]() As String
      <DebuggerStepThrough()> Get
         Return mFilename
      End Get
   End Property

   '==================================================================================================
   ' The current error message, or Nothing.
   Public ReadOnly Property LogError() As String
      <DebuggerStepThrough()> Get
         Return mErrorMsg
      End Get
   End Property

   '==================================================================================================
   Private mShowMS As Boolean
   Private mShowTStamp As Boolean
   Private mShowThreadID As Boolean

   Private mSW As System.IO.StreamWriter

   ' A lock object to properly synchronize write operations.
   Private mWriteLockObject As New Object

   '==================================================================================================
   ' Start logging to the specified file.
   '
   ' Parameters:
   '    logFilename -   The fully qualified file name.
   '
   '    logTitle - A multi-line (with embedded CRLFs, as from text IO) title to write.
   '
   Public Function StartLog(ByVal logFilename As String, _
       Optional ByVal logTitle As String = Nothing, _
       Optional ByVal options As LogFileOptions = LogFileOptions.ShowTimestamp) _
                        As Boolean

      ' SyncLock is reentrant on the same thread, so the StopLog call below (which takes the same
      ' lock) does not deadlock, and restarting ends the previous file with its END line.
      SyncLock mWriteLockObject
         If IsActive Then StopLog()

         mFilename = logFilename
         mErrorMsg = Nothing


         ' Set up options variables.
         mShowMS = ((options And LogFileOptions.ShowMilliseconds) <> 0)
         mShowTStamp = ((options And LogFileOptions.ShowTimestamp) <> 0)
         mShowThreadID = ((options And LogFileOptions.ShowThreadID) <> 0)

         ' Start log.
         Try
            ' Reads FileName, which is why mFilename must be assigned before this line.
            mSW = New System.IO.StreamWriter(FileName, True, System.Text.Encoding.ASCII)
         Catch ex As Exception
            ' The arguments are in message, filename order, but the text shows the filename first.
            mErrorMsg = String.Format("[ZZ-0098] Can't create log file '{1}'. {0}", ex.Message, FileName)
            mSW = Nothing
            Return False
         End Try

         ' The START line is written outside any Try; if it throws, the exception reaches the
         ' caller with the log still open.
         mSW.WriteLine(String.Format("** START CeDAR log file  {0:yyyy-MM-dd hh:mm:ss tt} **", DateTime.Now))
         If logTitle IsNot Nothing AndAlso logTitle.Length > 0 Then
            Try
               ' A failed title write is recorded in LogError only; the log stays open and
               ' StartLog still returns True.
               WriteToLogCore(mSW, GetTitleText(logFilename, logTitle), True, False, False, False, Nothing)
            Catch ex As Exception
               mErrorMsg = String.Format("[ZZ-0099] {0}", ex.Message)
            End Try
         End If
      End SyncLock

      Return True

   End Function

   Private Shared Function GetTitleText(ByVal logFilename As String, ByVal logTitle As String) As String

      ' Fifteen slots: 0 and 13 become the star rules, 1 to 12 are framed, and 14 stays empty so
      ' the block ends with a blank line.
      Dim ary(14) As String

      ' The title can be multiline or provided by a list of strings.
      ' We're going to multiline if needed.

      ary(0) = ""
      ary(1) = logTitle
      ary(2) = Format(DateTime.Now, "Long Date") & " " & Format(DateTime.Now, "Long Time")
      ary(3) = ""

      ary(4) = "Installed CeDAR Releases:"
      ary(5) = "    (todo)"
      ary(6) = "    (todo)"
      ary(7) = "    (todo)"

      ary(8) = "Log Filename:       " & logFilename

      Dim thisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
      ary(9) = "Assembly Location:  " & thisAssembly.Location
      ary(10) = "Assembly Full Name: " & thisAssembly.GetName.FullName
      thisAssembly = Nothing

      ary(11) = "Machine Name:       " & System.Environment.MachineName
      ary(12) = "O/S:                " & System.Environment.OSVersion.ToString


      ary(13) = ""
      ary(14) = ""

      ' Line up the *'s on the right.
      ' Find the longest line.
      Dim i As Integer
      Dim longest As Integer = 0
      ' Slots 0, 13 and 14 are still empty at this point, so the longest line always comes from
      ' slots 1 to 12.
      For i = LBound(ary) To UBound(ary)
         If ary(i).Length > longest Then
            longest = ary(i).Length
         End If
      Next

      ' Insert a line of *'s before and after the longest line.
      ary(0) = New String("*"c, longest + Len("**  **"))
      ary(UBound(ary) - 1) = ary(0)

      ' Fill all remaining lines start/end with **'s, and pad to the right
      ' to align the ***'s at the end.
      For i = LBound(ary) + 1 To UBound(ary) - 2
         ' Each line becomes "** " + text + padding + " **", padded to the longest line, so for a
         ' longest line of 40 every framed line is also 46 characters.
         ary(i) = String.Format("** {0}{1} **", ary(i), New String(" "c, longest - Len(ary(i))))
      Next

      Return String.Join(Environment.NewLine, ary)

   End Function

   '==================================================================================================
   ' Stop logging to file.
   Public Sub StopLog()
      SyncLock mWriteLockObject
         ' Calling this on a stopped log is a no-op, so it can be called more than once.
         If IsActive = False Then Return

         Try
            mSW.WriteLine(String.Format("** END CeDAR log file  {0:yyyy-MM-dd hh:mm:ss tt} **", DateTime.Now))

         Catch ex As Exception
            mErrorMsg = String.Format("[ZZ-0100] {0}", ex.Message)

         Finally
            ' The writer is closed and cleared even if the END line fails, so IsActive is False
            ' afterward.
            mSW.Close()
            mSW = Nothing
         End Try
      End SyncLock
   End Sub

   '==================================================================================================
   ' Write to the current log file; does nothing if log is not active.
   ' If an error occurs, the log will be closed.
   Public Overloads Sub WriteToLog(ByVal strText() As String, _
         Optional ByVal blnForceFlushToDisk As Boolean = False)

      ' A Nothing array writes nothing. A Nothing element is written as an empty line with its
      ' prefix.
      SyncLock mWriteLockObject
         If IsActive = False Then Return
         If strText Is Nothing Then Return

         Dim s As String
         For Each s In strText
            ' The first failing element stops the log; the remaining elements are not written.
            If WriteToLogCore(mSW, s, blnForceFlushToDisk, mShowMS, mShowTStamp, mShowThreadID, Nothing) = False Then
               StopLog()
               Return
            End If
         Next
      End SyncLock
   End Sub

   '==================================================================================================
   ' Write a line to the current log file; does nothing if log is not active.
   ' The Text MAY have embedded CR/LFs.
   '
   ' If an error occurs, the log will be closed.
   Public Overloads Sub WriteToLog(ByVal strText As String, _
         Optional ByVal blnForceFlushToDisk As Boolean = False)

      SyncLock mWriteLockObject
         If IsActive = False Then Return

         ' The failure text is not returned from WriteToLogCore, so the only trace of a failed
         ' write is that the log becomes inactive.
         If WriteToLogCore(mSW, strText, blnForceFlushToDisk, mShowMS, mShowTStamp, mShowThreadID, Nothing) = False Then
            StopLog()
         End If
      End SyncLock
   End Sub

   '==================================================================================================
   ' Write to the current log file; does nothing if log is not active.
   ' An exception, if passed as non-null, will be written immediately after the (optional) preceding strText.
   ' The Text MAY have embedded CR/LFs.
   '
   ' The exception will be repeated as needed to show inner exceptions.
   '
   ' Both text and ex can be null. At least one must be provided.
   '
   ' If writing the text fails, the log is stopped.
   '
   Public Overloads Sub WriteToLog(ByVal strText As String, ByVal ex As Exception)

      SyncLock mWriteLockObject
         If IsActive = False Then Return

         ' If text was passed, write it.
         If String.IsNullOrEmpty(strText) = False Then
            If WriteToLogCore(mSW, strText, False, mShowMS, mShowTStamp, mShowThreadID, Nothing) = False Then
               StopLog()
            End If
         End If

         ' Write the exception, if any.
         If ex IsNot Nothing Then WriteToLog_Exception(mSW, ex, mShowMS, mShowTStamp, mShowThreadID)
      End SyncLock
   End Sub

   '==================================================================================================
   ' Write an exception to the log file.
   '
   Private Shared Sub WriteToLog_Exception(ByVal sw As StreamWriter, ByVal ex As Exception, ByVal showMS As Boolean, ByVal showTStamp As Boolean, ByVal showThreadID As Boolean)

      ' Only the innermost exception forces a flush, so the whole chain is written out once at the
      ' end. Messages run from the outermost to the innermost exception, one line each.
      WriteToLogCore(sw, ex.Message, ex.InnerException Is Nothing, showMS, showTStamp, showThreadID, Nothing)

      If ex.InnerException IsNot Nothing Then
         WriteToLog_Exception(sw, ex.InnerException, showMS, showTStamp, showThreadID)
      End If

   End Sub

   '==================================================================================================
   ' Returns true if write was successful, or false and sets errorMsg if write failed.
   Private Shared Function WriteToLogCore(ByVal sw As System.IO.StreamWriter, ByVal strText As String, _
        ByVal blnForceFlushToDisk As Boolean, ByVal showMS As Boolean, ByVal showTStamp As Boolean, ByVal showThreadID As Boolean, _
        ByRef errorMsg As String) As Boolean

      Try
         errorMsg = Nothing

         ' Line layout: timestamp and a space, then "t" plus the thread ID left-aligned in 3
         ' columns and a space, then one more space before the text. For example, thread 7 gives
         ' "t7   " and the text follows after the extra space.
         If showTStamp Then
            sw.Write(Format(DateTime.Now, cDateFormat))
            sw.Write(" "c)
         End If

         If showThreadID Then
            sw.Write(String.Format("t{0,-3} ", Thread.CurrentThread.ManagedThreadId))
         End If

         ' With no prefix options, the text starts in column 0 with no leading space.
         If showMS OrElse showTStamp OrElse showThreadID Then sw.Write(" "c)

         sw.WriteLine(strText)

         ' Without a flush, the text stays in the writer's buffer until Flush, StopLog or Close.
         If blnForceFlushToDisk Then sw.Flush()

         Return True

      Catch ex As Exception
         errorMsg = String.Format("[ZZ-0101] {0}", ex.Message)
         Return False
      End Try
   End Function

   '==================================================================================================
   Public Sub [Flush]()
      ' Errors are recorded in LogError only; the log stays open.
      SyncLock mWriteLockObject
         If IsActive = False Then Return

         Try
            mSW.Flush()
         Catch ex As Exception
            mErrorMsg = String.Format("[ZZ-0161] {0}", ex.Message)
         End Try
      End SyncLock
   End Sub

   '==================================================================================================
   ' Local constructor.
   Public Sub New()
   End Sub

   '==================================================================================================
   Private disposedValue As Boolean = False        ' To detect redundant calls

   ' IDisposable
   Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      ' Only an explicit Dispose does any work; there is no finalizer, so disposing False never
      ' writes anything.
      If Not Me.disposedValue Then
         If disposing Then
            If Me.IsActive Then
               ' This line is written before StopLog adds the END line, so a disposed log ends
               ' with both lines.
               Me.WriteToLog("Stopping log (log instance is being disposed)", False)
               Me.StopLog()
            End If
         End If
      End If
      ' Set outside the If, so later calls to Dispose do nothing.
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
   '################################################################################################## Local methods for file-based logs

End Class

'=================================================================================================== class ZZLogFile
