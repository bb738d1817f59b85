' Runs a two-engine pipeline that turns emissions inputs into a compliance export file, writing a
' text log as it goes. GenerateMATSComplianceFile creates the needed folders, opens the log in
' append mode and writes a boxed header, and then DoTheRealWork calls the emissions engine's steps
' in a fixed order before handing that engine's monitor plan, hourly data and history folder to
' the compliance engine. At each stage UpdateProgress writes a banner and raises ReportProgress. A
' listener that sets Cancel turns on CancelRequested, which the next checkpoint turns into a
' Cancelled result. Library messages reach the log through BreezeMessageEventHandler, which lets
' through the first 200 per source location and counts the rest; the counts are summarised and
' reset at every progress call and at the end.
Imports System.Text
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.UI

    Public Class MATSComplianceGenerator

        ''' <summary>
        ''' Outcome of a run. Failed covers both a folder that could not be created and a step that
        ''' failed while StopForErrors was on; SuccessWithErrors means the run finished but at least
        ''' one step returned False.
        ''' </summary>
        Public Enum MATSComplianceGenerationResult
            Cancelled = 0
            FailedWithUnhandledException
            Failed
            SuccessWithErrors
            SuccessNoErrors
        End Enum

        ''' <summary>
        ''' Read only at the checkpoints in DoTheRealWork and never cleared by this class, so once
        ''' set, a later run on the same instance returns Cancelled at its first checkpoint.
        ''' </summary>
        Public CancelRequested As Boolean

        Private mInputOptions As New Lantarel.Breeze.EmissionsMain.InputOptions
        Private mLogFilename As String
        ''' <summary>
        ''' Nothing outside the span where the log is open; the two WriteLogFile helpers test it and
        ''' drop output while it is Nothing.
        ''' </summary>
        Private mLogFileStreamWriter As System.IO.StreamWriter
        ''' <summary>
        ''' Holds the description from the most recent UpdateProgress call and is used by the
        ''' exception handler to say which stage failed. A percentage-only call sets it to Nothing,
        ''' so a failure in Step04, which has no labelled banner, is reported as ''.
        ''' </summary>
        Private mCurrentProgressDescription As String

        ''' <summary>
        ''' Entry point. It wires up the message handler, makes the folders, opens the log, runs the
        ''' pipeline, and in every case removes the handler and closes the log. Unhandled exceptions
        ''' are logged and turned into FailedWithUnhandledException instead of being rethrown.
        ''' </summary>
        Public Function GenerateMATSComplianceFile() As MATSComplianceGenerationResult
            ' Starts as Failed so that a folder failure, which skips the pipeline, returns Failed.
            Dim result As MATSComplianceGenerationResult = MATSComplianceGenerationResult.Failed
            Dim pathOK As Boolean
            Dim logFileStream As System.IO.FileStream = Nothing

            pathOK = True

            Try
                ' Subscribed first so that BUI-0010 messages from CreateDirectoryIfNeeded go
                ' through the handler. The log writer is still Nothing at that point, so those
                ' messages are counted but not written.
                AddHandler MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler

                ' Besides reporting progress, this creates the fresh counter dictionary that
                ' BreezeMessageEventHandler needs. The banner lines are dropped because no log is
                ' open yet, but the event is still raised.
                UpdateProgress(1, "Checking paths...")
                ' And, not AndAlso, so all three folders are tried and each failure raises its own
                ' BUI-0010 message. A LogFile with no folder part gives an empty directory name,
                ' which CreateDirectory rejects, so the run stops here. If any folder fails,
                ' DoTheRealWork is skipped and result stays Failed.
                If pathOK = True And CreateDirectoryIfNeeded(InputOptions.BreezeWorkingFolder) And CreateDirectoryIfNeeded(InputOptions.BreezeCandidateEDRsFolder) And CreateDirectoryIfNeeded(System.IO.Path.GetDirectoryName(InputOptions.LogFile)) Then
                    UpdateProgress(2, "Creating log file...")
                    ' Append mode keeps earlier runs' text when the same log file is reused. ASCII
                    ' encoding writes any non-ASCII character as '?'.
                    logFileStream = New System.IO.FileStream(InputOptions.LogFile, IO.FileMode.Append)
                    mLogFileStreamWriter = New System.IO.StreamWriter(logFileStream, Encoding.ASCII)
                    ' The header goes in before the pipeline so that it precedes every progress
                    ' banner and message.
                    WriteLogFileHeader()
                    result = DoTheRealWork()
                End If
            Catch ex As Exception
                ' The following lines reach the file only if the writer was opened; an exception
                ' raised earlier leaves no trace in the log, only in the result.
                result = MATSComplianceGenerationResult.FailedWithUnhandledException
                WriteLogFileLine("Attempt to create compliance data failed. [BUI-0066]")
                WriteLogFileLine(String.Format("Error occurred while '{0}'. [BUI-0067]", mCurrentProgressDescription))
                WriteLogFileLine(ex.Message & " [BUI-0068]")
                ' Walks the InnerException chain and indents each level four more spaces, so the
                ' second inner exception gets eight spaces.
                Dim indentLevel As Integer = 0
                Dim innerEx As Exception = ex.InnerException
                Do While innerEx IsNot Nothing
                    indentLevel += 1
                    WriteLogFilePartialLine(New String(" "c, 4 * indentLevel))
                    WriteLogFileLine(innerEx.Message)
                    innerEx = innerEx.InnerException
                Loop
            Finally
                ' Flushes the counts gathered since the last progress call before the handler is
                ' removed. The reset afterwards leaves an empty dictionary, so the second summary
                ' call below writes nothing and only clears the fields.
                WriteSummaryOfSuppressedMsgsToLog()
                ResetMsgSuppressionCounters()

                RemoveHandler MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
                ' Non-Nothing only if the FileStream was created, which means the folder checks
                ' passed.
                If logFileStream IsNot Nothing Then
                    Try
                        WriteLogFileLine("--")
                        WriteLogFileLine("--DONE.")
                        WriteLogFileLine("--Result=" & result.ToString())
                        WriteSummaryOfSuppressedMsgsToLog()
                    Finally
                        ' Runs inside its own Finally so the writer and stream are closed even if
                        ' a footer write throws. Closing the writer first pushes its buffered text
                        ' into the stream, and setting it to Nothing makes any later log call a
                        ' no-op.
                        mLogFileStreamWriter.Close()
                        mLogFileStreamWriter = Nothing
                        logFileStream.Close()
                    End Try
                End If
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Runs the fixed step sequence. Each stage is a percentage-only UpdateProgress checkpoint,
        ''' a cancellation check, a labelled banner, the step call, and a fold into allSuccess. A
        ''' failed step ends the run with Failed only when StopForErrors is on; otherwise the run
        ''' continues and ends as SuccessWithErrors. For example, if Step08 returns False with
        ''' StopForErrors off, the later steps still run and the result is SuccessWithErrors.
        ''' </summary>
        Private Function DoTheRealWork() As MATSComplianceGenerationResult
            Dim returnValue As MATSComplianceGenerationResult = MATSComplianceGenerationResult.Failed
            Dim breezeEngine As Breeze.EmissionsMain.Main = Nothing
            Dim matsBreezeEngine As Breeze.MATSComplianceMain.Main = Nothing
            Dim success As Boolean
            ' Starts True and is ANDed with each step's result, so one False anywhere decides the
            ' final success value.
            Dim allSuccess As Boolean = True

            UpdateProgress(3, "Initializing...")

            ' Checked before the engine is built, so a leftover CancelRequested stops the run with
            ' no engine work done.
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            breezeEngine = New Breeze.EmissionsMain.Main
            ' The engine gets this instance's options before any step runs; every StopForErrors
            ' test below reads them back through the engine.
            breezeEngine.InputOptions = InputOptions

            ' The bare checkpoint writes a banner with an empty description and gives the listener
            ' a chance to cancel before the labelled banner and the step that follows.
            UpdateProgress(4)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(4, "Loading CeDAR...")
            success = breezeEngine.Step01_LoadCedarDI
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(10)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(10, "Loading monitor plan...")
            success = breezeEngine.Step02_LoadMonPlan
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(15)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(15, "Verifying input options...")
            success = breezeEngine.Step03_VerifyInputOptions

            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(16)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            ' This step has no labelled banner, so mCurrentProgressDescription is Nothing while it
            ' runs.
            success = breezeEngine.Step04_CopyInputOptions
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(17)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(17, "Loading Breeze hourly configuration...")
            success = breezeEngine.Step05_LoadBreezeHourlyConfig
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(20)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(20, "Loading raw hourly data...")
            success = breezeEngine.Step06_ImportRawHourlyData
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(24)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(24, "Inserting like-kind (LK) component IDs for hourly data...")
            success = breezeEngine.Step07_InsertLKComponentIDsForHourlyData
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If


            UpdateProgress(27)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(27, "Processing calibration data...")
            success = breezeEngine.Step08_CreateCalRecords
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(32)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(32, "Inserting like-kind (LK) component IDs for calibration records...")
            success = breezeEngine.Step09_InsertLKComponentIDsForCalRecords
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(35)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(35, "Checking raw calibration data for conflicts...")
            success = breezeEngine.Step10_CheckForConflictsInCalData(True, True)
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(30)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(30, "Calculating hourly calibration status...")
            success = breezeEngine.Step11_DetermineHourlyCalStatus
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If


            UpdateProgress(35)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(35, "Checking raw hourly data for conflicts...")
            success = breezeEngine.Step12_CheckForConflictsInRawHourlyData(True, True)
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(40)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(40, "Preparing unit hourly data...")
            success = breezeEngine.Step13_PrepareHourlyUnitData
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(43)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(43, "Preparing Appendix D hourly data...")
            success = breezeEngine.Step14_PrepareHourlyData_AppendixD
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(45)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(45, "Loading Appendix D history data...")
            success = breezeEngine.Step15_Load3YearsHistoryData_AppendixD
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(47)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(47, "Preparing Appendix D hourly data and substitute data...")
            success = breezeEngine.Step16_PrepareHourlyData_AppendixD
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(50)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(50, "Preparing CEM hourly data (stage 1)...")
            success = breezeEngine.Step17_PrepareHourlyData_CEM
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(55)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(55, "Loading CEM history data (stage 2)...")
            success = breezeEngine.Step18_Load3YearsHistoryData_CEM
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(60)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(60, "Preparing CEM hourly data and substitute data (stage 3)...")
            success = breezeEngine.Step19_PrepareHourlyData_CEM
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(65)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(65, "Loading CEM history data (stage 4)...")
            success = breezeEngine.Step20_Load3YearsHistoryData_CEM
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(70)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(70, "Preparing CEM hourly data and substitute data (stage 5)...")
            success = breezeEngine.Step21_PrepareHourlyData_CEM
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(78)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            ' Steps 36 to 38 run only behind percentage checkpoints, so an exception inside any of
            ' them is logged with an empty stage description.
            success = breezeEngine.Step36_CheckHourlyValuesAgainstMPMax
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(78)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            success = breezeEngine.Step37_CheckHourlyMODCs
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(79)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            success = breezeEngine.Step38_CheckEnumeratedValues
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(80)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            ' Built only after the emissions steps because it takes the first engine's monitor
            ' plan, report hourly data and history loader folder, together with the quarter's
            ' first date from the options.
            matsBreezeEngine = New MATSComplianceMain.Main(InputOptions.FirstDateInQuarter, "Federal Restry ID", breezeEngine.MonPlan, breezeEngine.ReportHourlyData, breezeEngine.HistoryData.Loader.Folder)

            UpdateProgress(80, "Checking MATS methodologies...")
            success = matsBreezeEngine.Step01_SetMATSMethodologies
            allSuccess = allSuccess And success
            ' The stop-on-error switch for the compliance steps is still read from the emissions
            ' engine's options.
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(82)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(82, "Initializing 30-day averages...")
            success = matsBreezeEngine.Step02_LoadHistoryData
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            UpdateProgress(90)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(90, "Calculating 30-day averages...")
            success = matsBreezeEngine.Step03_CalculateComplianceData
            allSuccess = allSuccess And success

            UpdateProgress(95)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(95, "Writing compliance file...")
            ' Writes to the EmissionsFile path, the same path the log header prints as the XML
            ' emissions file.
            success = matsBreezeEngine.Step04_ExportFile(Me.InputOptions.EmissionsFile)
            allSuccess = allSuccess And success
            If success = False AndAlso breezeEngine.InputOptions.StopForErrors Then
                Return MATSComplianceGenerationResult.Failed
            End If

            ' A cancellation requested at this last checkpoint returns Cancelled even though the
            ' export step has already run.
            UpdateProgress(99)
            If CancelRequested Then
                Return MATSComplianceGenerationResult.Cancelled
            End If
            UpdateProgress(100, "Completed.")
            ' Reached only if no step stopped the run; allSuccess decides between the two success
            ' values.
            If allSuccess Then
                returnValue = MATSComplianceGenerationResult.SuccessNoErrors
            Else
                returnValue = MATSComplianceGenerationResult.SuccessWithErrors
            End If

            Return returnValue
        End Function

        ''' <summary>
        ''' Builds "folder\&lt;year&gt;Q&lt;quarter&gt;_&lt;oris&gt;_&lt;unit&gt; Compliance gen
        ''' &lt;timestamp&gt;.pdf". With folder "Out", oris 123, unit "1*2", and a quarter number of
        ''' 2 from CalendarRoutines.GetQuarterNumber, the name is "Out\&lt;year&gt;Q2_123_1X2
        ''' Compliance gen &lt;timestamp&gt;.pdf". The timestamp uses dots instead of colons, and
        ''' '*' becomes 'X' because neither character is allowed in Windows file names. A folder
        ''' that ends in a backslash gives a doubled separator.
        ''' </summary>
        Public Shared Function GetNewPDFFileName(firstDateInQuarter As DateTime, folder As String, oris As Integer, unitID As String, now As DateTime) As String
            Dim newFile As String

            newFile = String.Format("{0}\{1}Q{2}_{3}_{4} Compliance gen {5}.pdf", _
                                    folder, _
                                    firstDateInQuarter.Year, _
                                    CalendarRoutines.GetQuarterNumber(firstDateInQuarter), _
                                    oris, _
                                    unitID.Replace("*"c, "X"c), _
                                    now.ToString("yyyy-MM-dd HH.mm.ss"))
            Return newFile
        End Function

        ''' <summary>
        ''' Same folder joining and timestamp format as GetNewPDFFileName, giving "folder\Compliance
        ''' gen &lt;timestamp&gt;.log".
        ''' </summary>
        Public Shared Function GetNewLogFileName(folder As String, now As DateTime) As String
            Dim newFile As String

            newFile = String.Format("{0}\Compliance gen {1}.log", _
                                    folder, _
                                    now.ToString("yyyy-MM-dd HH.mm.ss"))
            Return newFile
        End Function

        ''' <summary>
        ''' Raised synchronously from UpdateProgress; the same ProgressEventArgs instance is read
        ''' back afterwards to pick up Cancel.
        ''' </summary>
        Public Event ReportProgress(sender As [Object], e As ProgressEventArgs)
        Public Class ProgressEventArgs
            Inherits EventArgs
            Public PercentDone As Integer
            Public Description As String
            Public Cancel As Boolean
            ' we are presuming that you will set Cancel = true if user has requested cancel in response to your event being raised.
            Public Sub New(percentDone As Integer, description As String)
                Me.PercentDone = percentDone
                Me.Description = description
            End Sub
            ''' <summary>
            ''' Returns Description, which is Nothing for percentage-only checkpoints.
            ''' </summary>
            Public Overrides Function ToString() As String
                Return Description
            End Function
        End Class

        ''' <summary>
        ''' The options the whole run reads: the folder paths, LogFile, EmissionsFile,
        ''' FirstDateInQuarter and StopForErrors. Set this before calling
        ''' GenerateMATSComplianceFile.
        ''' </summary>
        Public Property InputOptions() As Lantarel.Breeze.EmissionsMain.InputOptions
            <DebuggerStepThrough()> _
            Get
                Return mInputOptions
            End Get

            Set(value As Lantarel.Breeze.EmissionsMain.InputOptions)
                mInputOptions = value
            End Set
        End Property

#Region "handle Similar Warnings"
        ''' <summary>
        ''' When False, the handler skips all counting and writes every message, and the summary
        ''' writes nothing.
        ''' </summary>
        Public SuppressSimilarMessages As Boolean = True
        Private Const cMaxMsgs As Integer = 200
        ' Generally raise 200 similar messages per message source to reduce log file size.

        Private mMsgSuppressionCounters As Dictionary(Of String, MsgSuppressionCounter)
        ''' <summary>
        ''' Caches the counter for the last source location so that a run of messages from one place
        ''' skips the dictionary lookup. It must be cleared together with the dictionary, or it
        ''' would point to a counter that is no longer stored.
        ''' </summary>
        Private mMRUMsgCounter As MsgSuppressionCounter

        ''' <summary>
        ''' Per-source-location message tally; Count keeps rising past the limit so the summary can
        ''' report how many were dropped.
        ''' </summary>
        Private Class MsgSuppressionCounter
            Public Key As String
            Public Count As Integer
            Public Sub New()
                Count = 0
            End Sub
            Public Sub New(key As String)
                Count = 0
                Me.Key = key
            End Sub
        End Class

        ''' <summary>
        ''' Gives each progress stage its own 200-message budget per source location.
        ''' </summary>
        Private Sub ResetMsgSuppressionCounters()
            mMsgSuppressionCounters = New Dictionary(Of String, MsgSuppressionCounter)
            mMRUMsgCounter = Nothing
        End Sub
        ''' <summary>
        ''' Writes one line for each source location that went over the limit. A count of 250
        ''' reports 50 suppressed and the first 200 shown, while a count of exactly 200 writes
        ''' nothing. It sets both fields to Nothing whatever the flag, so
        ''' ResetMsgSuppressionCounters has to run before the handler sees another message.
        ''' </summary>
        Private Sub WriteSummaryOfSuppressedMsgsToLog()
            If SuppressSimilarMessages AndAlso mMsgSuppressionCounters IsNot Nothing Then
                For Each counter As MsgSuppressionCounter In mMsgSuppressionCounters.Values()
                    If counter.Count > cMaxMsgs Then
                        WriteLogFileLine(String.Format("#### Suppressed {0} '{1}' messages to reduce log file size. Only the first {2} '{1}' messages are displayed.", counter.Count - cMaxMsgs, counter.Key, cMaxMsgs))
                    End If
                Next
            End If
            mMsgSuppressionCounters = Nothing
            mMRUMsgCounter = Nothing

        End Sub

#End Region

        ''' <summary>
        ''' Message handler. It counts by SourceLocation, drops messages beyond cMaxMsgs for that
        ''' location, and writes the rest with a six-character prefix that marks the severity and
        ''' keeps the text column aligned.
        ''' </summary>
        Private Sub BreezeMessageEventHandler(sender As Object, e As MessageEventArgs)
            Dim eCapture As MessageEventArgs

            eCapture = e

            If SuppressSimilarMessages = True Then
                ' The dictionary lookup happens only when the source location differs from the
                ' cached one; otherwise the cached counter is bumped directly.
                If mMRUMsgCounter Is Nothing OrElse e.SourceLocation <> mMRUMsgCounter.Key Then
                    If mMsgSuppressionCounters.ContainsKey(e.SourceLocation) Then
                        mMRUMsgCounter = mMsgSuppressionCounters(e.SourceLocation)
                    Else
                        mMRUMsgCounter = New MsgSuppressionCounter(e.SourceLocation)
                        mMsgSuppressionCounters.Add(mMRUMsgCounter.Key, mMRUMsgCounter)
                    End If
                End If
                ' Counting continues after the limit so that WriteSummaryOfSuppressedMsgsToLog can
                ' report the overflow, and the 201st message from a location is the first one
                ' dropped.
                mMRUMsgCounter.Count += 1
                If mMRUMsgCounter.Count > cMaxMsgs Then
                    Exit Sub
                End If
            End If

            ' Alert-box messages take precedence over the serious-error test and are written in
            ' upper case behind asterisks.
            If eCapture.DisplayToUser = UserDisplayLevel.AlertBox Then
                WriteLogFilePartialLine("******")
                WriteLogFileLine(eCapture.TextAndSeverity.ToUpper)
            ElseIf eCapture.IsSeriousError Then
                WriteLogFilePartialLine("@@    ")
                WriteLogFileLine(eCapture.TextAndSeverity)
            Else
                WriteLogFilePartialLine("      ")
                WriteLogFileLine(eCapture.TextAndSeverity)
            End If
            eCapture = Nothing
        End Sub

        ''' <summary>
        ''' Writes a star-framed box holding the installed product names and the two file paths.
        ''' Every row is padded to the longest entry, so with a longest entry of 40 characters each
        ''' row is "** " + 40 characters + " **" and the border line is 46 stars.
        ''' </summary>
        Private Sub WriteLogFileHeader()
            Dim s(4) As String
            Dim info As WindowsInstallerInfo
            Dim i, largest As Integer
            Dim starLine As String

            info = New WindowsInstallerInfo(WindowsInstallerInfo.ProductEnum.CEMSBreeze)
            If info.IsInstalled = True Then
                s(0) = info.InstalledProductName
            Else
                ' Falls back to the Windows Forms application's product name when the installer
                ' lookup reports this product as not installed.
                s(0) = String.Format("{0}: not installed", System.Windows.Forms.Application.ProductName())
            End If
            info = Nothing

            info = New WindowsInstallerInfo(WindowsInstallerInfo.ProductEnum.CommonCode)
            If info.IsInstalled = True Then
                s(1) = info.InstalledProductName
            Else
                s(1) = "Common Files: not installed"
            End If
            info = Nothing

            info = New WindowsInstallerInfo(WindowsInstallerInfo.ProductEnum.CetilWrapper)
            If info.IsInstalled = True Then
                s(2) = info.InstalledProductName
            Else
                s(2) = "CeDAR: not installed"
            End If
            info = Nothing

            s(3) = "XML Emissions File: " & Me.InputOptions.EmissionsFile
            s(4) = "Log File          : " & Me.InputOptions.LogFile

            ' Measures the widest of the five entries; largest starts at 0 because Integer locals
            ' default to zero.
            For i = 0 To s.GetUpperBound(0)
                If s(i) IsNot Nothing Then
                    If s(i).Length > largest Then
                        largest = s(i).Length
                    End If
                End If
            Next

            starLine = New String("*"c, largest + 6)
            mLogFileStreamWriter.WriteLine(starLine)
            For i = 0 To s.GetUpperBound(0)
                mLogFileStreamWriter.Write("*"c)
                mLogFileStreamWriter.Write("*"c)
                mLogFileStreamWriter.Write(" "c)
                mLogFileStreamWriter.Write(s(i).PadRight(largest))
                mLogFileStreamWriter.Write(" "c)
                mLogFileStreamWriter.Write("*"c)
                mLogFileStreamWriter.WriteLine("*"c)
            Next
            mLogFileStreamWriter.WriteLine(starLine)
            ' Flushed so the header reaches the file before the long pipeline starts.
            mLogFileStreamWriter.Flush()
        End Sub

        Private Sub WriteLogFilePartialLine(ByVal entry As String)
            ' Write log entry WITHOUT appending a vbcrlf to the end.
            If mLogFileStreamWriter IsNot Nothing Then
                mLogFileStreamWriter.Write(entry)
            End If
        End Sub

        Private Sub WriteLogFileLine(ByVal entry As String)
            ' If logging is not enabled, logging a value will fail silently.
            If mLogFileStreamWriter IsNot Nothing Then
                mLogFileStreamWriter.WriteLine(entry)
            End If
        End Sub


        ''' <summary>
        ''' Ends the previous stage's message accounting, writes a three-line banner to the log, and
        ''' raises ReportProgress. The summary runs before the new banner so that suppression counts
        ''' appear under the stage that produced them. The {0,2} format right-aligns the percentage
        ''' in two columns, so 5 prints as " 5%" and 100 prints as "100%".
        ''' </summary>
        Private Sub UpdateProgress(ByVal percentDone As Integer, Optional ByVal description As String = Nothing)
            Dim e As ProgressEventArgs

            WriteSummaryOfSuppressedMsgsToLog()
            ResetMsgSuppressionCounters()
            mCurrentProgressDescription = description
            WriteLogFileLine("--")
            WriteLogFileLine(String.Format("--PROGRESS: {0,2}%  {1}", percentDone, description))
            WriteLogFileLine("--")
            e = New ProgressEventArgs(percentDone, description)
            RaiseEvent ReportProgress(Me, e)
            ' Only ever sets the flag to True, so a later event with Cancel False does not undo an
            ' earlier request.
            If e.Cancel = True Then
                CancelRequested = True
            End If
        End Sub

        ''' <summary>
        ''' Turns any exception from the check or the creation into a BUI-0010 message with LogOnly
        ''' display and a False return, so the caller can try every folder and report each failure.
        ''' </summary>
        Private Function CreateDirectoryIfNeeded(ByVal path As String) As Boolean
            ' Return value: True=success (and the directory now exists); False=failure

            Try
                ' CreateDirectory also builds any missing parent folders. An empty or invalid path
                ' throws, and that throw is reported here as a failure.
                If System.IO.Directory.Exists(path) = False Then
                    System.IO.Directory.CreateDirectory(path)
                End If
                Return True
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.ErrorNonFatal, UserDisplayLevel.LogOnly, "BUI-0010", String.Format("Can't create folder '{0}'.", path), ex.Message)
                Return False
            End Try
        End Function
    End Class
End Namespace
