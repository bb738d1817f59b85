' Runs the I/O engine as a long-lived worker and reports its lifecycle to the Windows event log.
' CreateEventLogSource and DeleteEventLogSource register and remove the source that
' WriteToEventLog writes under. StartIOS builds the engine from the process command line. It then
' blocks, polling ServiceShouldRun, until another thread clears that flag, and then disposes the
' engine.
Imports Lantarel.C6.IOS.Engine
Imports Lantarel.C6.Messages

Public Class IOSWorker

  Public Const EventLogSource As String = "Cedar 6 I/O Service"
  Public Const EventLogName As String = "Cedar 5 Services"

  Protected mIOSEngineMain As IOSMain

  ''' <summary>
  ''' Another thread clears this flag to end the wait loop in StartIOS.
  ''' </summary>
  Public ServiceShouldRun As Boolean = True

  Public Shared Sub CreateEventLogSource()

    Try
      ' Checking or creating a source can throw without sufficient rights; the failure is shown
      ' only when running interactively and is otherwise ignored.
      If Not EventLog.SourceExists(EventLogSource) Then
        EventLog.CreateEventSource(EventLogSource, EventLogName)
      End If
    Catch ex As Exception
      If Environment.UserInteractive Then
        MsgBox("Can't create event log source. [C6IOSVC-0001] " & GetExceptionMessages(ex), MsgBoxStyle.Exclamation, My.Application.Info.Title)
      End If
    End Try

  End Sub

  Public Shared Sub DeleteEventLogSource()

    Try
      If EventLog.SourceExists(EventLogSource) Then
        EventLog.DeleteEventSource(EventLogSource)
      End If
    Catch ex As Exception
      If Environment.UserInteractive Then
        MsgBox("Can't delete event log source. [C6IOSVC-0002] " & GetExceptionMessages(ex), MsgBoxStyle.Exclamation, My.Application.Info.Title)
      End If
    End Try

  End Sub

  Public Sub StartIOS()

    ' Use elevated priority
    System.Diagnostics.Process.GetCurrentProcess.PriorityClass = System.Diagnostics.ProcessPriorityClass.AboveNormal

    ' The engine is only built when none exists. If construction fails the process ends with exit
    ' code 1, so the service is not left reporting Running without an engine.
    If mIOSEngineMain Is Nothing Then
      Try

        ' GetCommandLineArgs puts the executable path first, so it is included; arguments
        ' containing spaces lose their quoting when joined.
        Dim args As String = String.Join(" ", Environment.GetCommandLineArgs)
        mIOSEngineMain = New IOSMain(args)

      Catch ex As Exception
        WriteToEventLog("Can't instantiate Lantarel.C6.IOS.Engine.IOSMain class. [C6IOSVC-0003] " & GetExceptionMessages(ex), EventLogEntryType.Error)
        mIOSEngineMain = Nothing
        Environment.Exit(1)
      End Try

    End If

    If mIOSEngineMain IsNot Nothing Then

      WriteToEventLog("IOS instance setup succeeded. [C6IOSVC-0004]", EventLogEntryType.Information)
      MessageRaising.RaiseMessage(SeverityLevel.Info, "C6IOSVC-0005", "Service setup succeeded.")

      ' The flag is checked once a second, so a stop request can wait up to about a second before
      ' disposal begins.
      Do While ServiceShouldRun
        Threading.Thread.Sleep(1000)
      Loop

      MessageRaising.RaiseMessage(SeverityLevel.Info, "C6IOSVC-0006", "===== Service is stopping... ==============================")
      WriteToEventLog("IOS stopping... [C6IOSVC-0007]", EventLogEntryType.Information)

      ' The Finally clears the field even if disposal throws, so a later StartIOS call builds a
      ' fresh engine.
      Try
        Try
          mIOSEngineMain.Dispose()
        Catch ex As Exception
          WriteToEventLog("Exception occured while disposing IOS instance. [C6IOSVC-0008] " & GetExceptionMessages(ex), EventLogEntryType.Error)
        End Try
      Finally
        mIOSEngineMain = Nothing
      End Try

    End If

  End Sub

  Friend Sub WriteToEventLog(
      ByVal eventMsg As String,
      ByVal eventType As EventLogEntryType,
      Optional ByVal eventID As Integer = 0)

    Try
      ' Any exception is swallowed so logging cannot stop the caller.
      EventLog.WriteEntry(EventLogSource, eventMsg, eventType, eventID)
    Catch ex As Exception
      ' ignore
    End Try

  End Sub

  ''' <summary>
  ''' Joins messages down the inner-exception chain with no separator, e.g. outer "A." with inner
  ''' "B." gives "A.B.".
  ''' </summary>
  Protected Shared Function GetExceptionMessages(ByVal ex As Exception) As String

    Dim msg As String = ex.Message
    If ex.InnerException IsNot Nothing Then msg &= GetExceptionMessages(ex.InnerException)

    Return msg

  End Function

End Class
