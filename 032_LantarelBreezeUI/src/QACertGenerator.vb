' Turns the settings in InputOptions into one QA/Cert XML file and a plain-text log by chaining
' two phases. The first phase runs the loading and preparation steps of EmissionsMain.Main. The
' second runs the QA/Cert checks of QACertMain.Main, which read the monitor plan, hourly data and
' history folder that the first phase left behind. GenerateQAFile owns the whole run: it makes the
' folders, opens the log, runs both phases, merges their results and then tears down everything it
' set up. Every step goes through UpdateProgress, which logs progress, turns a subscriber's Cancel
' into CancelRequested, and summarises and restarts the per-source message counters. The log
' writer, EmissionsMain instance and counters are fields that exist only during a run, so one
' instance carries one run at a time.
Option Explicit On
Option Infer Off
Option Strict On


Imports Lantarel.Common.General
Imports Lantarel.Common.General.ExceptionHelper
Imports Lantarel.Common.General.MessageRaising
Imports Lantarel.Common.General.CalendarRoutines

Imports System.Text

Imports Lantarel.Breeze.EmissionsMain

Imports Lantarel.Breeze.QACertMain

Namespace Lantarel.Breeze.UI
''' <summary>
''' Runs the emissions data loading steps and then the QA/Cert checks for one unit and quarter,
''' writing the XML file and a log. One GenerateQAFile call does the whole job: for its duration it
''' hooks the LantarelMessage event and routes every message into the log.
''' </summary>
Public Class QACertGenerator

    ''' <summary>
    ''' Provides track progress events to interested parties.
    ''' </summary>
    ''' <remarks>
    ''' Can be used by only one event subscriber at a time.
    ''' </remarks>
    Public Event ReportProgress(ByVal sender As Object, ByVal e As ProgressEventArgs)

    ''' <summary>
    ''' Event data for ReportProgress. UpdateProgress passes one instance to the event and reads
    ''' Cancel back once RaiseEvent returns, so a handler asks for cancellation by setting Cancel
    ''' rather than by throwing. If several handlers are attached they all receive the same object,
    ''' and any one of them setting Cancel is enough.
    ''' </summary>
    Public Class ProgressEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The percentage complete
        ''' </summary>
        ''' <remarks>
        ''' Valid range is 0 - 100.
        ''' Note that this is the most reliable way to detect new events or changes in progress, 
        ''' since the <see cref="Description"/> text may remain the same across events, unlike the percentage, which
        ''' only increases.
        ''' </remarks>
        Public PercentDone As Integer

        ''' <summary>
        ''' An optional short description of progress.
        ''' </summary>
        ''' <remarks>
        ''' May be used in simple progress displays.
        ''' If null, then the description hasn't changed.
        ''' </remarks>
        Public Description As String

        ''' <summary>
        ''' An event subscriber can set this to True to request cancellation of this process.
        ''' </summary>
        Public Cancel As Boolean

        ''' <summary>
        ''' Friend, so only this assembly creates these, and Cancel starts False. UpdateProgress is
        ''' the only caller here. It passes percentages from 1 to 100, and its description is
        ''' Nothing for the checkpoint events raised between steps.
        ''' </summary>
        Friend Sub New(ByVal percent As Integer, ByVal desc As String)
            Me.PercentDone = percent
            Me.Description = desc
        End Sub

        'For simple textbox UI
        Public Overrides Function ToString() As String
            ' Returns Nothing for the checkpoint events that carry no description, so a display
            ' bound to this should keep its previous text in that case.
            Return Me.Description
        End Function
    End Class

    ' ------------------------------------------------------------------------------------

    Public Enum QACertGenerationResult
        ''' <summary>
        ''' The process was cancelled by the user.
        ''' </summary>
        ''' <remarks>
        ''' The QA/Cert file is not written.
        ''' </remarks>
        Cancelled

        ''' <summary>
        ''' The process had to be aborted because of some unhandled exception thrown by external code.
        ''' </summary>
        ''' <remarks>
        ''' The QA/Cert file is not written.
        ''' </remarks>
        FailedWithUnhandledException

        ''' <summary>
        ''' The process could not be completed because of internal consistency errors.
        ''' InputOptions.StopForErrors was true.
        ''' </summary>
        ''' <remarks>
        ''' The QA/Cert file is not written.
        ''' </remarks>
        Failed

        ''' <summary>
        ''' The QA/Cert file was written, but there were consistency errors. 
        ''' However, the InputOptions.StopForErrors was false,
        ''' so the errors were ignored and did not halt processing.
        ''' </summary>
        ''' <remarks>
        ''' The QA/Cert file is written.
        ''' </remarks>
        SuccessWithErrors

        ''' <summary>
        ''' The QA/Cert file was written, with no internal consistency errors.
        ''' </summary>
        ''' <remarks>
        ''' The QA/Cert file is written.
        ''' </remarks>
        SuccessNoErrors
    End Enum

    ' ------------------------------------------------------------------------------------

    Private mInputOptions As New InputOptions

    ''' <summary>
    ''' Holds the loaded emissions data between the two phases. DoTheBackGroundWork replaces this
    ''' initial instance with a fresh one on every run. DoTheRealWork then reads its MonPlan,
    ''' RawHourlyData, ReportHourlyData and HistoryData, and the Finally block of GenerateQAFile
    ''' sets it to Nothing.
    ''' </summary>
    Private mEmissionsMain As New EmissionsMain.Main

    Private mLogFilename As String
    ''' <summary>
    ''' Open only between the log being created in GenerateQAFile and its Finally block. At other
    ''' times it is Nothing, and the WriteLogFile helpers then skip writing.
    ''' </summary>
    Private mLogFileStreamWriter As IO.StreamWriter
    ''' <summary>
    ''' Last description handed to UpdateProgress. It is quoted in the log when GenerateQAFile
    ''' catches an exception, so the log tells which stage was running. Checkpoint calls set it to
    ''' Nothing.
    ''' </summary>
    Private mCurrentProgressDescription As String

    ''' <summary>
    ''' Read before every step of both phases. A caller may set it directly, and UpdateProgress sets
    ''' it when a ReportProgress subscriber sets Cancel. Nothing in this class sets it back to
    ''' False, so once it is True a later run on this instance stops at the first cancellation check
    ''' in DoTheBackGroundWork.
    ''' </summary>
    Public CancelRequested As Boolean

    ''' <summary>
    ''' Reduce repetitive messages
    ''' </summary>
    Public SuppressSimilarMessages As Boolean = True

    ''' <summary>
    ''' Number of times message can be repeated before suppression
    ''' </summary>
    Private Const cMaxMsgs As Integer = 200

    ''' <summary>
    ''' Counts messages per SourceLocation for the current progress stage only. UpdateProgress
    ''' writes the summary, sets this to Nothing and then creates a new empty dictionary, so a
    ''' source may write up to cMaxMsgs messages in each stage. While SuppressSimilarMessages is
    ''' True the message handler needs this to be non-Nothing, which the first UpdateProgress call
    ''' in GenerateQAFile provides.
    ''' </summary>
    Private mMsgSuppressionCounters As Dictionary(Of String, MsgSuppressionCounter)

    ''' <summary>
    ''' Most recently used message suppression counter
    ''' </summary>
    Private mMRUMsgCounter As MsgSuppressionCounter

    ' ************************************************************************************

    ''' <summary>
    ''' All the info needed to create the monitor plan.
    ''' </summary>
    ''' <remarks>
    ''' After instantiation, the value in this field must be scanned for
    ''' problems <see cref="ValidationError"/>, and these must be either fixed
    ''' by the user or at least acknowledged as acceptable errors.
    ''' </remarks>
    Public Property InputOptions() As InputOptions
        <DebuggerStepThrough()> Get
            Return Me.mInputOptions
        End Get
        Set(ByVal value As InputOptions)
            ' Replaces the options object for the next run, with no validation here.
            ' DoTheBackGroundWork hands it to EmissionsMain.Main, and DoTheRealWork reads the
            ' unit, quarter, QA data and file names from it.
            Me.mInputOptions = value
        End Set
    End Property

    ''' <summary>
    ''' Runs one complete generation and reports its outcome through the return value and the log
    ''' named in InputOptions.LogFile. Exceptions thrown in the Try body are caught, logged and
    ''' turned into FailedWithUnhandledException. If any folder can't be created, the method returns
    ''' Failed without creating a log.
    ''' </summary>
    Public Function GenerateQAFile() As QACertGenerationResult
        ' Starts as Failed, which the method returns when a folder can't be created.
        Dim result As QACertGenerationResult = QACertGenerationResult.Failed

        ' Declared outside the Try so the Finally block can close it. It stays Nothing unless the
        ' log was opened, which is how Finally knows whether there is a log to finish.
        Dim fileStream As IO.FileStream = Nothing

        Try

            ' The event is reached through its type rather than through this instance, so the
            ' handler must be removed again in the Finally block. Otherwise messages from later,
            ' unrelated work would keep arriving here and keep this object reachable.
            AddHandler Lantarel.Common.General.MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler

            'Do this to check the path early on.  [999]
            UpdateProgress(1, "Checking paths...")

            ' AndAlso stops at the first folder that can't be created. For example, a failing
            ' working folder means the candidate and log folders are not attempted.
            ' CreateDirectoryIfNeeded raises its own error message, and result keeps its initial
            ' value.
            Dim pathOK As Boolean = True
            pathOK = pathOK AndAlso CreateDirectoryIfNeeded(Me.InputOptions.BreezeWorkingFolder)
            pathOK = pathOK AndAlso CreateDirectoryIfNeeded(Me.InputOptions.BreezeCandidateEDRsFolder)
            pathOK = pathOK AndAlso CreateDirectoryIfNeeded(IO.Path.GetDirectoryName(Me.InputOptions.LogFile))

            If pathOK Then

                UpdateProgress(2, "Creating log file...")

                ' FileMode.Create overwrites an existing file with this name rather than appending
                ' to it.
                fileStream = New IO.FileStream(Me.InputOptions.LogFile, IO.FileMode.Create)
                ' ASCII encoding writes any character outside 7-bit ASCII as a question mark, so
                ' non-ASCII text in messages or paths appears altered in the log.
                Me.mLogFileStreamWriter = New IO.StreamWriter(fileStream, System.Text.Encoding.ASCII)

                ' Written before the first progress banner, so the framed header sits at the top
                ' of the file.
                WriteLogFileHeader()

                Dim backgroundWorkResult As QACertGenerationResult
                ' Phase one, which also creates the EmissionsMain instance that phase two reads.
                backgroundWorkResult = Me.DoTheBackGroundWork()
                ' Every background result except Cancelled and Failed still runs DoTheRealWork. It reads the
                ' monitor plan, hourly data and history folder left in mEmissionsMain. The Finally
                ' block clears that field, so the real work has to run here, inside the Try.
                If backgroundWorkResult <> QACertGenerationResult.Cancelled AndAlso backgroundWorkResult <> QACertGenerationResult.Failed Then
                    Dim realWorkResult As QACertGenerationResult = Me.DoTheRealWork()

                    ' Merges the two outcomes so that errors in phase one are not hidden by a
                    ' clean phase two. For example, phase one SuccessWithErrors and phase two
                    ' SuccessNoErrors gives SuccessWithErrors. A phase two result of Cancelled or
                    ' Failed is returned as is, whatever phase one reported.
                    Select Case backgroundWorkResult

                        Case QACertGenerationResult.FailedWithUnhandledException, QACertGenerationResult.Failed, QACertGenerationResult.SuccessWithErrors
                            If realWorkResult = QACertGenerationResult.SuccessNoErrors Then
                                result = QACertGenerationResult.SuccessWithErrors
                            Else
                                result = realWorkResult
                            End If

                        ' Phase one ended with SuccessNoErrors, so the result is simply phase
                        ' two's; for example, SuccessNoErrors stays SuccessNoErrors.
                        Case Else
                            result = realWorkResult
                    End Select

                Else
                    ' Phase one was cancelled or stopped as Failed, so the checks and the XML
                    ' write never run and its result is returned unchanged.
                    result = backgroundWorkResult
                End If

            End If


        Catch ex As Exception

            ' Reached for any exception thrown inside the Try, including from either phase. The
            ' log lines below are written only if the log is already open; before that,
            ' WriteLogFileLine drops them.
            result = QACertGenerationResult.FailedWithUnhandledException
            Me.WriteLogFileLine("Attempt to create the QA/Cert file failed.  [BUI-0021]")
            ' The description comes from the last UpdateProgress call, so it names the step that
            ' was running. It is empty when the last call was a checkpoint with no description.
            Me.WriteLogFileLine(String.Format("Error occurred while '{0}'.  [BUI-0022]", Me.mCurrentProgressDescription))
            Me.WriteLogFileLine(ex.Message & " [BUI-0023]")

            ' Walks the InnerException chain and indents each level by four more spaces. The first
            ' inner message gets 4 spaces, its own inner message 8, and so on until an exception
            ' has no inner one.
            Dim i As Integer = 0
            Dim subException As Exception = ex.InnerException
            Do While subException IsNot Nothing
                i += 1
                Me.WriteLogFilePartialLine(New String(" "c, 4 * i))
                Me.WriteLogFileLine(subException.Message)
                subException = subException.InnerException
            Loop

        Finally
            ' Drops the loaded emissions data so it can be collected whether the run succeeded,
            ' failed or threw.
            Me.mEmissionsMain = Nothing

            ' The summary must come before the reset, because resetting discards the counts.
            ' Reversing these two lines would lose the suppression note for the last stage.
            WriteSummaryOfSuppressedMsgsToLog()
            Me.ResetMsgSuppressionCounters()

            ' Detaches from the message event before the log closes, so no message arrives after
            ' the writer is gone.
            RemoveHandler Lantarel.Common.General.MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
            ' Only finishes the log when one was opened; a run stopped at the folder check has no
            ' log to close.
            If fileStream IsNot Nothing Then
                Try
                    Me.WriteLogFileLine("--")
                    Me.WriteLogFileLine("--DONE.")
                    ' The final result is the last recorded line, so the tail of the log shows how
                    ' the run ended.
                    Me.WriteLogFileLine("--Result=" & result.ToString)
                    ' The counts were reset just above, so the net effect of this call is to set
                    ' both counter fields back to Nothing at the end of the run.
                    WriteSummaryOfSuppressedMsgsToLog()

                Finally
                    ' Inner Finally: the writer and stream are closed even if writing the closing
                    ' lines throws. Closing the writer flushes its buffered text before the stream
                    ' itself is closed.
                    Me.mLogFileStreamWriter.Close()
                    ' With the field back to Nothing, any later log write from this instance does
                    ' nothing.
                    Me.mLogFileStreamWriter = Nothing
                    fileStream.Close()
                End Try

            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Create a path.
    ''' </summary>
    ''' <returns>
    ''' True if the path exists, else False.
    ''' </returns>
    Private Function CreateDirectoryIfNeeded(ByVal path As String) As Boolean
        ' Returns True when the folder already exists or was created; IO.Directory.CreateDirectory
        ' also creates any missing parent folders. Any exception, such as an invalid path or
        ' missing permissions, becomes a BUI-0024 error message and a False result, so
        ' GenerateQAFile can stop without handling an exception.
        Dim success As Boolean
        Try

            If Not IO.Directory.Exists(path) Then
                IO.Directory.CreateDirectory(path)
            End If
            success = True

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Normal, "BUI-0024", _
                              String.Format("Can't create folder '{0}'.", path), ex.Message)
            success = False

        End Try
        Return success
    End Function

    ''' <summary>
    ''' Does all the messy backgroundwork
    ''' </summary>
    Private Function DoTheBackGroundWork() As QACertGenerationResult

        ' Runs the emissions loading and preparation steps in a fixed order. Before each step it
        ' calls UpdateProgress with Nothing as a checkpoint, checks CancelRequested, then logs the
        ' step's description. It returns Cancelled at the first cancellation, and Failed when a
        ' step fails while StopForErrors is True. Otherwise it returns SuccessNoErrors or
        ' SuccessWithErrors, depending on whether every step succeeded.
        Dim result As QACertGenerationResult = QACertGenerationResult.Failed

        ' A fresh instance for each run, so nothing loaded in a previous run carries into this
        ' one.
        Me.mEmissionsMain = New EmissionsMain.Main

        Dim success As Boolean
        Dim isOKSoFar As Boolean = True

        'Check for cancelation from the thread or whatever task made this object.
        If Me.CancelRequested Then
            result = QACertGenerationResult.Cancelled
        Else

            ' Percentages in this phase run from 3 to 64. DoTheRealWork continues from 64 to 100,
            ' so the two phases share one progress scale.
            UpdateProgress(3, "Initializing...")

            ' The steps read their settings, including StopForErrors, through
            ' mEmissionsMain.InputOptions, which is set here from Me.InputOptions before the first
            ' step.
            Me.mEmissionsMain.InputOptions = Me.InputOptions

            ' Checkpoint event. Repeating the percentage with a Nothing description lets a
            ' subscriber cancel before the next step starts, without changing the displayed text.
            ' Every later step is guarded the same way.
            UpdateProgress(4, Nothing)
            If Me.CancelRequested Then
                result = QACertGenerationResult.Cancelled
            Else

                UpdateProgress(4, "Loading CeDAR...")
                ' Each step follows one pattern: success holds this step's outcome, and isOKSoFar
                ' stays True only while every step so far has succeeded. With StopForErrors False
                ' a failure is remembered but the run goes on. For example, if only this step
                ' fails, the phase ends as SuccessWithErrors.
                success = Me.mEmissionsMain.Step01_LoadCedarDI() : isOKSoFar = isOKSoFar AndAlso success
                ' With StopForErrors True the first failing step ends the phase as Failed. That
                ' result also makes GenerateQAFile skip the QA/Cert checks.
                If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                    result = QACertGenerationResult.Failed
                Else

                    UpdateProgress(10, Nothing)
                    If Me.CancelRequested Then
                        result = QACertGenerationResult.Cancelled
                    Else

                        UpdateProgress(10, "Loading monitor plan...")
                        success = Me.mEmissionsMain.Step02_LoadMonPlan() : isOKSoFar = isOKSoFar AndAlso success
                        If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                            result = QACertGenerationResult.Failed
                        Else

                            UpdateProgress(15, Nothing)
                            If Me.CancelRequested Then
                                result = QACertGenerationResult.Cancelled
                            Else

                                UpdateProgress(15, "Verifying input options...")
                                success = Me.mEmissionsMain.Step03_VerifyInputOptions() : isOKSoFar = isOKSoFar AndAlso success
                                If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                    result = QACertGenerationResult.Failed
                                Else

                                    UpdateProgress(16, Nothing)
                                    If Me.CancelRequested Then
                                        result = QACertGenerationResult.Cancelled
                                    Else
                                        ' No descriptive progress call precedes this step, so it
                                        ' runs under the Nothing description of the checkpoint
                                        ' above. An exception here is logged with an empty stage
                                        ' name.
                                        success = Me.mEmissionsMain.Step04_CopyInputOptions() : isOKSoFar = isOKSoFar AndAlso success
                                        If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                            result = QACertGenerationResult.Failed
                                        Else

                                            UpdateProgress(17, Nothing)
                                            If Me.CancelRequested Then
                                                result = QACertGenerationResult.Cancelled
                                            Else

                                                UpdateProgress(17, "Loading Breeze hourly configuration...")
                                                success = Me.mEmissionsMain.Step05_LoadBreezeHourlyConfig() : isOKSoFar = isOKSoFar AndAlso success
                                                If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                    result = QACertGenerationResult.Failed
                                                Else

                                                    UpdateProgress(20, Nothing)
                                                    If Me.CancelRequested Then
                                                        result = QACertGenerationResult.Cancelled
                                                    Else

                                                        UpdateProgress(20, "Loading raw hourly data...")
                                                        success = Me.mEmissionsMain.Step06_ImportRawHourlyData() : isOKSoFar = isOKSoFar AndAlso success
                                                        If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                            result = QACertGenerationResult.Failed
                                                        Else

                                                            UpdateProgress(35, Nothing)
                                                            If Me.CancelRequested Then
                                                                result = QACertGenerationResult.Cancelled
                                                            Else

                                                                UpdateProgress(35, "Inserting like-kind (LK) component IDs for hourly data...")
                                                                success = Me.mEmissionsMain.Step07_InsertLKComponentIDsForHourlyData() : isOKSoFar = isOKSoFar AndAlso success
                                                                If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                    result = QACertGenerationResult.Failed
                                                                Else

                                                                    UpdateProgress(37, Nothing)
                                                                    If Me.CancelRequested Then
                                                                        result = QACertGenerationResult.Cancelled
                                                                    Else

                                                                        UpdateProgress(37, "Processing calibration data...")
                                                                        success = Me.mEmissionsMain.Step08_CreateCalRecords() : isOKSoFar = isOKSoFar AndAlso success
                                                                        If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                            result = QACertGenerationResult.Failed
                                                                        Else

                                                                            UpdateProgress(42, Nothing)
                                                                            If Me.CancelRequested Then
                                                                                result = QACertGenerationResult.Cancelled
                                                                            Else

                                                                                UpdateProgress(42, "Inserting like-kind (LK) component IDs for calibration records...")
                                                                                success = Me.mEmissionsMain.Step09_InsertLKComponentIDsForCalRecords() : isOKSoFar = isOKSoFar AndAlso success
                                                                                If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                                    result = QACertGenerationResult.Failed
                                                                                Else

                                                                                    UpdateProgress(43, Nothing)
                                                                                    If Me.CancelRequested Then
                                                                                        result = QACertGenerationResult.Cancelled
                                                                                    Else

                                                                                        UpdateProgress(43, "Calculating hourly calibration status...")
                                                                                        success = Me.mEmissionsMain.Step11_DetermineHourlyCalStatus() : isOKSoFar = isOKSoFar AndAlso success
                                                                                        If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                                            result = QACertGenerationResult.Failed
                                                                                        Else

                                                                                            UpdateProgress(44, Nothing)
                                                                                            If Me.CancelRequested Then
                                                                                                result = QACertGenerationResult.Cancelled
                                                                                            Else

                                                                                                UpdateProgress(44, "Checking raw hourly data for conflicts...")
                                                                                                success = Me.mEmissionsMain.Step12_CheckForConflictsInRawHourlyData(True, True) : isOKSoFar = isOKSoFar AndAlso success
                                                                                                If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                                                    result = QACertGenerationResult.Failed
                                                                                                Else

                                                                                                    UpdateProgress(50, Nothing)
                                                                                                    If Me.CancelRequested Then
                                                                                                        result = QACertGenerationResult.Cancelled
                                                                                                    Else

                                                                                                        UpdateProgress(50, "Preparing unit hourly data...")
                                                                                                        success = Me.mEmissionsMain.Step13_PrepareHourlyUnitData() : isOKSoFar = isOKSoFar AndAlso success
                                                                                                        If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                                                            result = QACertGenerationResult.Failed
                                                                                                        Else

                                                                                                            UpdateProgress(52, Nothing)
                                                                                                            If Me.CancelRequested Then
                                                                                                                result = QACertGenerationResult.Cancelled
                                                                                                            Else

                                                                                                                UpdateProgress(52, "Preparing Appendix D hourly data...")
                                                                                                                success = Me.mEmissionsMain.Step14_PrepareHourlyData_AppendixD() : isOKSoFar = isOKSoFar AndAlso success
                                                                                                                If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                                                                    result = QACertGenerationResult.Failed
                                                                                                                Else

                                                                                                                    UpdateProgress(54, Nothing)
                                                                                                                    If Me.CancelRequested Then
                                                                                                                        result = QACertGenerationResult.Cancelled
                                                                                                                    Else

                                                                                                                        UpdateProgress(54, "Loading Appendix D history data...")
                                                                                                                        success = Me.mEmissionsMain.Step15_Load3YearsHistoryData_AppendixD() : isOKSoFar = isOKSoFar AndAlso success
                                                                                                                        If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                                                                            result = QACertGenerationResult.Failed
                                                                                                                        Else

                                                                                                                            UpdateProgress(56, Nothing)
                                                                                                                            If Me.CancelRequested Then
                                                                                                                                result = QACertGenerationResult.Cancelled
                                                                                                                            Else

                                                                                                                                UpdateProgress(56, "Preparing Appendix D hourly data and substitute data...")
                                                                                                                                success = Me.mEmissionsMain.Step16_PrepareHourlyData_AppendixD() : isOKSoFar = isOKSoFar AndAlso success
                                                                                                                                If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                                                                                    result = QACertGenerationResult.Failed
                                                                                                                                Else

                                                                                                                                    UpdateProgress(58, Nothing)
                                                                                                                                    If Me.CancelRequested Then
                                                                                                                                        result = QACertGenerationResult.Cancelled
                                                                                                                                    Else

                                                                                                                                        UpdateProgress(58, "Preparing CEM hourly data...")
                                                                                                                                        success = Me.mEmissionsMain.Step17_PrepareHourlyData_CEM() : isOKSoFar = isOKSoFar AndAlso success
                                                                                                                                        If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                                                                                            result = QACertGenerationResult.Failed
                                                                                                                                        Else

                                                                                                                                            UpdateProgress(60, Nothing)
                                                                                                                                            If Me.CancelRequested Then
                                                                                                                                                result = QACertGenerationResult.Cancelled
                                                                                                                                            Else

                                                                                                                                                UpdateProgress(60, "Loading CEM history data...")
                                                                                                                                                success = Me.mEmissionsMain.Step18_Load3YearsHistoryData_CEM() : isOKSoFar = isOKSoFar AndAlso success
                                                                                                                                                If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                                                                                                    result = QACertGenerationResult.Failed
                                                                                                                                                Else

                                                                                                                                                    UpdateProgress(62, Nothing)
                                                                                                                                                    If Me.CancelRequested Then
                                                                                                                                                        result = QACertGenerationResult.Cancelled
                                                                                                                                                    Else

                                                                                                                                                        UpdateProgress(62, "Preparing CEM hourly data and substitute data...")
                                                                                                                                                        success = Me.mEmissionsMain.Step19_PrepareHourlyData_CEM() : isOKSoFar = isOKSoFar AndAlso success
                                                                                                                                                        If Not success AndAlso Me.mEmissionsMain.InputOptions.StopForErrors Then
                                                                                                                                                            result = QACertGenerationResult.Failed
                                                                                                                                                        Else

                                                                                                                                                            UpdateProgress(64, Nothing)
                                                                                                                                                            If Me.CancelRequested Then
                                                                                                                                                                result = QACertGenerationResult.Cancelled
                                                                                                                                                            Else

                                                                                                                                                                ' Reached only when no cancellation and no stopping
                                                                                                                                                                ' failure occurred, so isOKSoFar alone decides
                                                                                                                                                                ' between the two success results.
                                                                                                                                                                If isOKSoFar Then
                                                                                                                                                                    result = QACertGenerationResult.SuccessNoErrors
                                                                                                                                                                Else
                                                                                                                                                                    result = QACertGenerationResult.SuccessWithErrors
                                                                                                                                                                End If

                                                                                                                                                            End If

                                                                                                                                                        End If

                                                                                                                                                    End If

                                                                                                                                                End If

                                                                                                                                            End If

                                                                                                                                        End If

                                                                                                                                    End If

                                                                                                                                End If

                                                                                                                            End If

                                                                                                                        End If

                                                                                                                    End If

                                                                                                                End If

                                                                                                            End If

                                                                                                        End If

                                                                                                    End If

                                                                                                End If

                                                                                            End If

                                                                                        End If

                                                                                    End If

                                                                                End If

                                                                            End If

                                                                        End If

                                                                    End If

                                                                End If

                                                            End If

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If

                End If

            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' Phase two builds one QACertMain.Main and runs its checks, ending with the XML write. The
    ''' object gets the unit, quarter, analyzer usage periods and test summaries from InputOptions.
    ''' It also gets the monitor plan, raw and report hourly data and history folder loaded by
    ''' DoTheBackGroundWork. This method therefore needs mEmissionsMain to still hold phase one's
    ''' data, and it runs before the Finally block of GenerateQAFile clears it. Cancellation and
    ''' StopForErrors handling match phase one.
    ''' </summary>
    Private Function DoTheRealWork() As QACertGenerationResult

        Dim result As QACertGenerationResult = QACertGenerationResult.Failed

        ' Assigned only on the branch where no cancellation was requested, and used only there.
        Dim qac As QACertMain.Main

        Dim success As Boolean
        Dim isOKSoFar As Boolean = True

        'Check for cancelation from the thread or whatever task made this object.
        If Me.CancelRequested Then
            ' Catches a cancellation requested after phase one's final check, before the QA/Cert
            ' object is built.
            result = QACertGenerationResult.Cancelled

        Else

            '*********
            qac = New QACertMain.Main(InputOptions.ORIS, _
                                        InputOptions.UnitID, _
                                        InputOptions.FirstDateInQuarter, _
                                        InputOptions.LKAnalyzerUsagePeriods, _
                                        mEmissionsMain.MonPlan, mEmissionsMain.RawHourlyData, _
                                        mEmissionsMain.ReportHourlyData, mEmissionsMain.HistoryData.Loader.Folder, _
                                        InputOptions.QAData.TestSummaryData, Nothing, Nothing)
            '***********

            UpdateProgress(64, "Checking Linearities...")
            ' Progress resumes at 64, where phase one stopped. Steps here read StopForErrors from
            ' Me.InputOptions, the options object that phase one was given.
            success = qac.Step_CheckLinearities() : isOKSoFar = isOKSoFar AndAlso success
            If Not success AndAlso InputOptions.StopForErrors Then
                result = QACertGenerationResult.Failed
            Else

                UpdateProgress(70, Nothing)
                If Me.CancelRequested Then
                    result = QACertGenerationResult.Cancelled
                Else

                    UpdateProgress(70, "Checking Stack Flow-to-Load Checks...")
                    success = qac.Step_CheckSFTLChecks() : isOKSoFar = isOKSoFar AndAlso success
                    If Not success AndAlso InputOptions.StopForErrors Then
                        result = QACertGenerationResult.Failed
                    Else

                        UpdateProgress(75, Nothing)
                        If Me.CancelRequested Then
                            result = QACertGenerationResult.Cancelled
                        Else

                            UpdateProgress(75, "Checking Fuel Flow-to-Load Checks...")
                            success = qac.Step_CheckFFTLChecks() : isOKSoFar = isOKSoFar AndAlso success
                            If Not success AndAlso InputOptions.StopForErrors Then
                                result = QACertGenerationResult.Failed
                            Else

                                UpdateProgress(80, Nothing)
                                If Me.CancelRequested Then
                                    result = QACertGenerationResult.Cancelled
                                Else

                                    UpdateProgress(80, "Checking Fuel Flow-to-Load Baselines...")
                                    success = qac.Step_CheckFFTLBaselines() : isOKSoFar = isOKSoFar AndAlso success
                                    If Not success AndAlso InputOptions.StopForErrors Then
                                        result = QACertGenerationResult.Failed
                                    Else

                                        UpdateProgress(85, Nothing)
                                        If Me.CancelRequested Then
                                            result = QACertGenerationResult.Cancelled
                                        Else

                                            UpdateProgress(85, "Checking RATAs...")
                                            success = qac.Step_CheckRATAs() : isOKSoFar = isOKSoFar AndAlso success
                                            If Not success AndAlso InputOptions.StopForErrors Then
                                                result = QACertGenerationResult.Failed
                                            Else

                                                UpdateProgress(87, Nothing)
                                                If Me.CancelRequested Then
                                                    result = QACertGenerationResult.Cancelled
                                                Else

                                                    UpdateProgress(87, "Checking Stack Flow-to-Load References...")
                                                    success = qac.Step_CheckSFTLReferences() : isOKSoFar = isOKSoFar AndAlso success
                                                    If Not success AndAlso InputOptions.StopForErrors Then
                                                        result = QACertGenerationResult.Failed
                                                    Else

                                                        UpdateProgress(89, Nothing)
                                                        If Me.CancelRequested Then
                                                            result = QACertGenerationResult.Cancelled
                                                        Else

                                                            UpdateProgress(89, "Verifying QA/Cert dates...")
                                                            success = qac.Step_CheckTestTimes() : isOKSoFar = isOKSoFar AndAlso success
                                                            If Not success AndAlso InputOptions.StopForErrors Then
                                                                result = QACertGenerationResult.Failed
                                                            Else

                                                                UpdateProgress(92, Nothing)
                                                                If Me.CancelRequested Then
                                                                    result = QACertGenerationResult.Cancelled
                                                                Else

                                                                    UpdateProgress(92, "Checking records...")
                                                                    success = qac.Step_CheckEnumeratedValues() : isOKSoFar = isOKSoFar AndAlso success
                                                                    If Not success AndAlso InputOptions.StopForErrors Then
                                                                        result = QACertGenerationResult.Failed
                                                                    Else

                                                                        UpdateProgress(95, Nothing)
                                                                        If Me.CancelRequested Then
                                                                            result = QACertGenerationResult.Cancelled
                                                                        Else

                                                                            UpdateProgress(95, "Writing XML file...")
                                                                            ' This is the last step, run after all checks. The
                                                                            ' XML goes to InputOptions.EmissionsFile, the same
                                                                            ' path shown in the log header.
                                                                            success = qac.Step_WriteRecordsToXMLFile(InputOptions.EmissionsFile) : isOKSoFar = isOKSoFar AndAlso success
                                                                            If Not success AndAlso InputOptions.StopForErrors Then
                                                                                result = QACertGenerationResult.Failed
                                                                            Else

                                                                                UpdateProgress(100, Nothing)
                                                                                If Me.CancelRequested Then
                                                                                    result = QACertGenerationResult.Cancelled
                                                                                Else

                                                                                    ' The final descriptive call at 100% marks the
                                                                                    ' completed run in the log and for subscribers.
                                                                                    UpdateProgress(100, "Completed.")
                                                                                    ' As in phase one, isOKSoFar tells whether any check
                                                                                    ' failed without stopping the run.
                                                                                    If isOKSoFar Then
                                                                                        result = QACertGenerationResult.SuccessNoErrors
                                                                                    Else
                                                                                        result = QACertGenerationResult.SuccessWithErrors
                                                                                    End If

                                                                                End If

                                                                            End If
                                                                        End If
                                                                    End If

                                                                End If
                                                            End If

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If

                End If

            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' Get any messages sent from other modules and write to the log file.
    ''' </summary>
    Private Sub BreezeMessageEventHandler(ByVal sender As Object, ByVal e As Common.General.MessageEventArgs)

        Dim realMsg As MessageEventArgs = e

        'Suppress repetitive, similar messages, so the log file size is reduced.
        If Me.SuppressSimilarMessages Then

            ' The most recently used counter is checked first, so a burst of messages from one
            ' source location skips the dictionary lookup. Messages are grouped only by
            ' SourceLocation, not by text, so different texts from the same location share one
            ' count.
            If Me.mMRUMsgCounter Is Nothing OrElse e.SourceLocation <> Me.mMRUMsgCounter.Key Then

                If Me.mMsgSuppressionCounters.ContainsKey(e.SourceLocation) Then
                    Me.mMRUMsgCounter = Me.mMsgSuppressionCounters(e.SourceLocation)
                Else
                    ' The counter stores the same string it is filed under in the dictionary,
                    ' which keeps the MRU comparison above consistent with the dictionary.
                    Me.mMRUMsgCounter = New MsgSuppressionCounter(e.SourceLocation)
                    Me.mMsgSuppressionCounters.Add(Me.mMRUMsgCounter.Key, Me.mMRUMsgCounter)
                End If
            End If

            ' The count keeps rising after the limit so the summary can report how many messages
            ' were dropped. With cMaxMsgs at 200, the 201st message from one location in a stage
            ' is the first one suppressed. After 250 messages, 200 are written and 50 are counted
            ' as suppressed.
            Me.mMRUMsgCounter.Count += 1
            If Me.mMRUMsgCounter.Count > cMaxMsgs Then
                'suppressed message
                Exit Sub
            End If
        End If

        ' Each prefix is six characters wide so message texts line up in the log. StandOut is
        ' tested first, so a message that is both StandOut and a serious error gets the asterisk
        ' prefix and upper-case text.
        If realMsg.DisplayToUser = Common.General.UserDisplayLevel.StandOut Then
            Me.WriteLogFilePartialLine("******")
            Me.WriteLogFileLine(realMsg.TextAndSeverity.ToUpper())

        ElseIf realMsg.IsSeriousError Then
            Me.WriteLogFilePartialLine("@@    ")
            Me.WriteLogFileLine(realMsg.TextAndSeverity)

        Else
            Me.WriteLogFilePartialLine("      ")
            Me.WriteLogFileLine(realMsg.TextAndSeverity)
        End If

        realMsg = Nothing

    End Sub

    ''' <summary>
    ''' Writes a framed block of five lines at the top of the log, naming the installed products,
    ''' the XML file and the log file. It writes straight to mLogFileStreamWriter without the
    ''' Nothing check of the helpers, so it may run only after the writer exists, as GenerateQAFile
    ''' arranges.
    ''' </summary>
    Private Sub WriteLogFileHeader()

        ' Upper bound 4 gives five entries, 0 to 4, one per framed line.
        Dim details(4) As String
        Dim winInfo As Common.General.WindowsInstallerInfo
        ' Each product is queried in turn; when one isn't installed, its line says so instead of
        ' showing a product name.
        winInfo = New Common.General.WindowsInstallerInfo(Common.General.WindowsInstallerInfo.ProductEnum.EmissionsReportingFramework)
        If Not winInfo.IsInstalled Then
            ' Application.ProductName is the Windows Forms name of the running application, used
            ' because no installed product name is available.
            details(0) = String.Format("{0}: not installed", Application.ProductName)
        Else
            details(0) = winInfo.InstalledProductName
        End If
        winInfo = Nothing

        winInfo = New Common.General.WindowsInstallerInfo(Common.General.WindowsInstallerInfo.ProductEnum.CommonFiles)
        If Not winInfo.IsInstalled Then
            details(1) = "Common Files: not installed"
        Else
            details(1) = winInfo.InstalledProductName
        End If
        winInfo = Nothing

        winInfo = New Common.General.WindowsInstallerInfo(Common.General.WindowsInstallerInfo.ProductEnum.Cedar)
        If Not winInfo.IsInstalled Then
            details(2) = "CeDAR: not installed"
        Else
            details(2) = winInfo.InstalledProductName
        End If
        winInfo = Nothing

        details(3) = "XML QA File: " & Me.InputOptions.EmissionsFile
        details(4) = "Log File   : " & Me.InputOptions.LogFile

        'get max length
        Dim maxLen As Integer
        ' The longest entry sets the width of the frame; entries that are Nothing are skipped when
        ' measuring.
        For i As Integer = 0 To details.GetUpperBound(0)
            If details(i) IsNot Nothing AndAlso details(i).Length > maxLen Then
                maxLen = details(i).Length
            End If
        Next

        ' The six extra characters cover two border asterisks and one space on each side. For a
        ' longest entry of 40 characters, the border is 46 asterisks and each line is '** ', 40
        ' padded characters, then ' **'.
        Dim line As String = New String("*"c, maxLen + 6)

        Me.mLogFileStreamWriter.WriteLine(line)
        For i As Integer = 0 To details.GetUpperBound(0)
            Me.mLogFileStreamWriter.Write("*"c)
            Me.mLogFileStreamWriter.Write("*"c)
            Me.mLogFileStreamWriter.Write(" "c)
            ' PadRight fills shorter entries with spaces up to maxLen so the right border lines
            ' up.
            Me.mLogFileStreamWriter.Write(details(i).PadRight(maxLen))
            Me.mLogFileStreamWriter.Write(" "c)
            Me.mLogFileStreamWriter.Write("*"c)
            Me.mLogFileStreamWriter.WriteLine("*"c)
        Next
        Me.mLogFileStreamWriter.WriteLine(line)
        ' Flushing puts the header on disk straight away, so it is present even if the run later
        ' fails.
        Me.mLogFileStreamWriter.Flush()

    End Sub

    ''' <summary>
    ''' Writes without a line ending, so a prefix or indentation can come before the next
    ''' WriteLogFileLine on the same line. Does nothing when no log is open.
    ''' </summary>
    Private Sub WriteLogFilePartialLine(ByVal entry As String)
        If Me.mLogFileStreamWriter IsNot Nothing Then
            Me.mLogFileStreamWriter.Write(entry)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no log is open, which lets the message handler and the catch block call it
    ''' before the log exists or after it is closed.
    ''' </summary>
    Private Sub WriteLogFileLine(ByVal entry As String)
        If Me.mLogFileStreamWriter IsNot Nothing Then
            Me.mLogFileStreamWriter.WriteLine(entry)
        End If
    End Sub


    ''' <summary>
    ''' Per-step hook. It closes the previous stage's message suppression with a summary, starts
    ''' fresh counters and logs a progress banner. It then raises ReportProgress and turns a
    ''' subscriber's Cancel into CancelRequested. It does not stop the run itself; callers check
    ''' CancelRequested after it returns.
    ''' </summary>
    Private Sub UpdateProgress(ByVal percentDone As Integer, Optional ByVal description As String = Nothing)

        ' Runs at every progress update, checkpoints included, so suppression limits apply per
        ' stage. A location that hit the limit in one stage may write up to cMaxMsgs messages
        ' again in the next.
        WriteSummaryOfSuppressedMsgsToLog()
        Me.ResetMsgSuppressionCounters()

        ' A Nothing description is stored as is, so the catch block in GenerateQAFile then shows
        ' an empty stage name.
        Me.mCurrentProgressDescription = description
        Me.WriteLogFileLine("--")
        ' The {0,2} format right-aligns the percentage in two characters: 4 gives ' 4%', 64 gives
        ' '64%', and 100 takes three characters.
        Me.WriteLogFileLine(String.Format("--PROGRESS: {0,2}%  {1}", percentDone, description))
        Me.WriteLogFileLine("--")


        Dim e As ProgressEventArgs = New ProgressEventArgs(percentDone, description)

        ' Raised on the calling thread, so every handler runs before the next step begins.
        RaiseEvent ReportProgress(Me, e)

        ' Only sets the flag and never clears it, so a handler cannot undo an earlier cancellation
        ' by leaving Cancel False.
        If e.Cancel Then Me.CancelRequested = True
    End Sub

    ''' <summary>
    ''' Clear any running stats for suppressing similar messages.
    ''' </summary>
    Private Sub ResetMsgSuppressionCounters()
        ' A fresh dictionary and no MRU entry, so the next message starts a new count.
        Me.mMsgSuppressionCounters = New Dictionary(Of String, MsgSuppressionCounter)
        Me.mMRUMsgCounter = Nothing
    End Sub

    ''' <summary>
    ''' Writes one line for each source location that went over cMaxMsgs in the current stage, then
    ''' releases the counters. It leaves both counter fields Nothing. ResetMsgSuppressionCounters
    ''' must therefore follow before the handler receives another message while suppression is on.
    ''' </summary>
    Private Sub WriteSummaryOfSuppressedMsgsToLog()

        ' If any messages were ignored, display a summary to the log file so the user 
        '      can see that additional 'similar' messages were raised but were not displayed
        '      in the ListView, due to possible performance problems.

        If Me.SuppressSimilarMessages AndAlso Me.mMsgSuppressionCounters IsNot Nothing Then
            ' Dictionary enumeration order is not guaranteed, so summary lines may appear in any
            ' order.
            For Each counter As MsgSuppressionCounter In Me.mMsgSuppressionCounters.Values
                If counter.Count > cMaxMsgs Then

                    ' For a location that raised 230 messages in the stage, this reports 30
                    ' suppressed and the first 200 shown. Format item {1} appears twice, so the
                    ' source location is named twice in the line.
                    Me.WriteLogFileLine(String.Format("#### Suppressed {0} '{1}' messages to reduce log file size. Only the first {2} '{1}' messages are displayed.",
                                                      counter.Count - cMaxMsgs, counter.Key, cMaxMsgs))

                End If
            Next
        End If
        ' Cleared even when suppression is off, so the fields never outlive the stage being
        ' summarised.
        Me.mMsgSuppressionCounters = Nothing
        Me.mMRUMsgCounter = Nothing
    End Sub

    ''' <summary>
    ''' Builds an XML path of the form folder\&lt;year&gt;Q&lt;quarter&gt;_&lt;ORIS in six
    ''' digits&gt;_&lt;unit&gt; QA gen&lt;timestamp&gt;.xml. For ORIS 1234, unit '1*2' and a first
    ''' date in the third quarter of year Y, the name begins 'YQ3_001234_1X2 QA gen'. The timestamp
    ''' follows 'QA gen' directly, with no separator.
    ''' </summary>
    Public Shared Function GetNewXMLFilename( _
                                                   ByVal firstDateInQuarter As Date, ByVal folder As String, _
                                                   ByVal oris As Integer, ByVal unitID As String, ByVal now As Date) As String

        Dim text As New StringBuilder
        text.Append(folder)
        ' A backslash is always appended, so folder should be given without a trailing one;
        ' otherwise the path contains two.
        text.Append("\"c)

        text.Append(firstDateInQuarter.Year)
        text.Append("Q"c)
        text.Append(GetQuarterNumber(firstDateInQuarter))
        text.Append("_"c)
        ' The format '000000' left-pads with zeros to at least six digits, so 1234 becomes
        ' '001234'. Larger numbers keep all their digits.
        text.Append(oris.ToString("000000"))
        text.Append("_"c)
        ' Asterisks, which Windows forbids in file names, are replaced by 'X'. unitID must not be
        ' Nothing, or this line throws.
        text.Append(unitID.Replace("*"c, "X"c))
        text.Append(" QA gen")
        ' Dots separate the time parts because colons are not allowed in Windows file names. With
        ' one-second resolution, two calls within the same second give the same name for the same
        ' unit and quarter.
        text.Append(now.ToString("yyyy-MM-dd HH.mm.ss"))
        text.Append(".xml")

        Return text.ToString
    End Function

    ''' <summary>
    ''' Builds logFolder\QA gen&lt;timestamp&gt;.log with the same timestamp format as the XML name,
    ''' so a log and an XML name built from the same now carry the same timestamp. Like that name,
    ''' it always inserts a backslash and repeats within one second.
    ''' </summary>
    Public Shared Function GetNewLogFilename( _
                                                   ByVal logFolder As String, ByVal now As Date) As String

        Dim text As New StringBuilder
        text.Append(logFolder)
        text.Append("\QA gen")
        text.Append(now.ToString("yyyy-MM-dd HH.mm.ss"))
        text.Append(".log")

        Return text.ToString
    End Function

    ' ************************************************************************************

    ''' <summary>
    ''' Like a simplified Dictionary.
    ''' </summary>
    Private Class MsgSuppressionCounter

        ''' <summary>
        ''' Same string as the dictionary key, so the handler can compare against the MRU counter
        ''' without a lookup.
        ''' </summary>
        Public Key As String
        ''' <summary>
        ''' Total messages from this source in the current stage, suppressed ones included.
        ''' </summary>
        Public Count As Integer = 0

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Count starts at 0; the handler increments it for the message that caused this counter to
        ''' be created.
        ''' </summary>
        Public Sub New(ByVal key As String)
            Me.Key = key
        End Sub

    End Class

End Class
End Namespace
