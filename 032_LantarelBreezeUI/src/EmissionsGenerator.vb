' Runs the emissions pipeline of Breeze.EmissionsMain.Main as a fixed sequence of steps, writing a
' text log and reporting progress through an event. GenerateEmissionsData checks the working
' folders, opens the log in append mode, writes a framed header and hands over to DoTheRealWork,
' which calls each step in order, tracks overall success and checks CancelRequested between steps.
' Each UpdateProgress call writes a progress banner to the log, raises ReportProgress and picks up
' a Cancel flag set by the handler. Messages raised through MessageRaising.LantarelMessage during
' a run are written to the log, and repeats from one source can be capped within each progress
' stage. Two shared helpers build timestamped names for the XML output and the log file.
Option Strict On

Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Common.General
Imports System.Text
Imports System.IO

Namespace Lantarel.Breeze.UI
''' <summary>
''' Generates emissions data in an XML file
''' </summary>
Public Class EmissionsGenerator
    ''' <summary>
    ''' Options for generating emissions data
    ''' </summary>
    Private mInputOptions As New InputOptions
    ''' <summary>
    ''' Name of log file
    ''' </summary>
    Private mLogFilename As String
    ''' <summary>
    ''' Emissions log file object
    ''' </summary>
    Private mLogFileStreamWriter As StreamWriter
    ''' <summary>
    ''' Description of current work that is being done
    ''' </summary>
    Private mCurrentProgressDescription As String
    ''' <summary>
    ''' If the user has requested the operation be cancelled
    ''' </summary>
    Public CancelRequested As Boolean
    ''' <summary>
    ''' Event for handling progress
    ''' </summary>
    Public Event ReportProgress(ByVal sender As Object, ByVal e As EmissionsGenerator.ProgressEventArgs)
    ''' <summary>
    ''' When True, BreezeMessageEventHandler counts messages per SourceLocation and stops logging a
    ''' source once its count in the current progress stage passes cMaxMsgs. When False, every
    ''' message is logged and no summary is written.
    ''' </summary>
    Public SuppressSimilarMessages As Boolean = True
    ''' <summary>
    ''' Per-source limit within one progress stage. Counters are reset on every UpdateProgress call,
    ''' so a source can log up to 100 messages in each stage, not 100 in the whole run.
    ''' </summary>
    Private Const cMaxMsgs As Integer = 100
    'MsgSuppressionCounter maintains an integer count associated with a key. 
    Private Class MsgSuppressionCounter
        ''' <summary>
        ''' SourceLocation of the messages being counted; it is also the dictionary key under which
        ''' this counter is stored.
        ''' </summary>
        Public Key As String
        ''' <summary>
        ''' Counts every message from this source in the current stage, including suppressed ones,
        ''' so Count minus cMaxMsgs gives the number suppressed.
        ''' </summary>
        Public Count As Integer = 0
        Public Sub New()
        End Sub
        Public Sub New(ByVal key As String)
            MyBase.New()
            Me.Key = key
        End Sub
    End Class
    ''' <summary>
    ''' Counters for the current progress stage, keyed by SourceLocation. Reset replaces it with a
    ''' new empty dictionary and the summary writer sets it to Nothing, so the two calls always run
    ''' as a pair.
    ''' </summary>
    Private mMsgSuppressionCounters As Dictionary(Of String, MsgSuppressionCounter)
    ''' <summary>
    ''' Cache of the counter used most recently. When consecutive messages come from the same
    ''' source, the handler skips the dictionary lookup.
    ''' </summary>
    Private mMRUMsgCounter As MsgSuppressionCounter
    ''' <summary>
    ''' Result when generating emissions data
    ''' </summary>
    Public Enum EmissionsGenerationResult
        ''' <summary>
        ''' Returned by DoTheRealWork when CancelRequested is found True at one of its checks
        ''' between steps.
        ''' </summary>
        Cancelled
        ''' <summary>
        ''' Set only in the Catch of GenerateEmissionsData, for an exception thrown by any step or
        ''' by log setup.
        ''' </summary>
        FailedWithUnhandledException
        ''' <summary>
        ''' Default result. It is kept when a folder cannot be created, and returned when a step
        ''' fails while StopForErrors is on.
        ''' </summary>
        Failed
        ''' <summary>
        ''' Every step ran, but at least one returned False while StopForErrors was off.
        ''' </summary>
        SuccessWithErrors
        SuccessNoErrors
    End Enum
    ''' <summary>
    ''' Arguments for process that is generating emissions data
    ''' </summary>
    Public Class ProgressEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Passed to handlers as given. DoTheRealWork sends values that never decrease, from 1 to
        ''' 100.
        ''' </summary>
        Public PercentDone As Integer
        ''' <summary>
        ''' Nothing when UpdateProgress is called without a description. The log banner then shows
        ''' only the percentage.
        ''' </summary>
        Public Description As String
        ''' <summary>
        ''' A ReportProgress handler sets this to True to ask for cancellation. RaiseEvent calls
        ''' handlers synchronously, so UpdateProgress reads the flag right after the event and
        ''' copies it into CancelRequested.
        ''' </summary>
        Public Cancel As Boolean
        Public Sub New(ByVal percentDone As Integer, ByVal description As String)
            MyBase.New()
            Me.PercentDone = percentDone
            Me.Description = description
        End Sub
        ''' <summary>
        ''' Returns the description, which may be Nothing for progress-only updates.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.Description
        End Function
    End Class
    ''' <summary>
    ''' Information for generating emissions data
    ''' </summary>
    Public Property InputOptions() As InputOptions
        <DebuggerStepThrough()> Get
            ' Returns the options object that DoTheRealWork assigns to the pipeline and that
            ' supplies the folders, file names and flags for the run.
            Return mInputOptions
        End Get
        Set(ByVal Value As InputOptions)
            ' Replacing the options takes effect on the next call to GenerateEmissionsData.
            ' DoTheRealWork reads InputOptions when it builds the pipeline.
            mInputOptions = Value
        End Set
    End Property
    ''' <summary>
    ''' Generates emissions data
    ''' </summary>
    Public Function GenerateEmissionsData() As EmissionsGenerationResult
        ' Stays Failed if any folder check fails. In that case no log file is opened and
        ' DoTheRealWork is never called.
        Dim result As EmissionsGenerationResult = EmissionsGenerationResult.Failed
        ' Combined with the non-short-circuit And, so all three folders are attempted even after
        ' one fails, and each failure raises its own BUI-0010 message.
        Dim status As Boolean = True
        Dim logFileStream As FileStream = Nothing
        Try
            ' The handler is attached before any work, so messages from the steps reach the log.
            ' Messages raised before the writer is opened reach the handler, but WriteLogFileLine
            ' ignores them while the writer is Nothing.
            AddHandler MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
            ' This first UpdateProgress also creates the suppression dictionary through
            ' ResetMsgSuppressionCounters. The handler needs that dictionary before it can count
            ' any message.
            UpdateProgress(1, "Checking paths...")
            status = status And CreateDirectoryIfNeeded(InputOptions.BreezeWorkingFolder)
            status = status And CreateDirectoryIfNeeded(InputOptions.BreezeCandidateEDRsFolder)
            ' The log file's own folder is created here, so the FileStream below can open a file
            ' in a folder that did not exist yet.
            status = status And CreateDirectoryIfNeeded(System.IO.Path.GetDirectoryName(InputOptions.LogFile))
            If status Then
                UpdateProgress(2, "Creating log file...")
                ' FileMode.Append creates the file if it is missing and otherwise adds to its end,
                ' so earlier runs written to the same path are kept.
                logFileStream = New FileStream(InputOptions.LogFile, FileMode.Append)
                ' ASCII encoding writes any character outside the ASCII range as a question mark
                ' in the log.
                mLogFileStreamWriter = New StreamWriter(logFileStream, Encoding.ASCII)
                WriteLogFileHeader()
                ' Cancellation, step failures and success are all reported through this return
                ' value; only exceptions reach the Catch below.
                result = DoTheRealWork()
            End If
        Catch ex As System.Exception
            ' Any exception from folder setup, log setup or a pipeline step ends up here. The log
            ' gets the stage description current at the time and the whole chain of inner
            ' exceptions.
            result = EmissionsGenerationResult.FailedWithUnhandledException
            WriteLogFileLine("Attempt to create emissions data failed. [BUI-0007]")
            ' mCurrentProgressDescription holds the description from the last UpdateProgress call,
            ' which is Nothing if that call passed no description.
            WriteLogFileLine(String.Format("Error occurred while '{0}'. [BUI-0008]", mCurrentProgressDescription))
            WriteLogFileLine(ex.Message & " [BUI-0009]")
            ' Each inner exception is indented four spaces per nesting level. The first inner
            ' message gets 4 spaces and the next one 8.
            Dim Count As Integer = 0
            Dim current As Exception = ex.InnerException
            While current IsNot Nothing
                Count += 1
                WriteLogFilePartialLine(New String(Chr(32), 4 * Count))
                WriteLogFileLine(current.Message)
                current = current.InnerException
            End While
        Finally
            ' Writes the suppression summary for the last stage, then resets, so the handler has a
            ' dictionary until it is removed on the next line.
            WriteSummaryOfSuppressedMsgsToLog()
            ResetMsgSuppressionCounters()
            RemoveHandler MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
            ' The trailer is written only when the log was opened. When folder creation failed,
            ' the log file is never created.
            If logFileStream IsNot Nothing Then
                Try
                    WriteLogFileLine("--")
                    WriteLogFileLine("--DONE.")
                    ' Writes the enum member's name, for example Result=SuccessWithErrors.
                    WriteLogFileLine("--Result=" & [Enum].GetName(GetType(EmissionsGenerationResult), result))
                    ' At this point the dictionary is the fresh empty one from the reset above, so
                    ' this call writes nothing and only sets the counter fields to Nothing.
                    WriteSummaryOfSuppressedMsgsToLog()
                Finally
                    ' The inner Finally closes the writer and the stream even if writing the
                    ' trailer throws. Setting the writer to Nothing makes later log calls do
                    ' nothing.
                    mLogFileStreamWriter.Close()
                    mLogFileStreamWriter = Nothing
                    logFileStream.Close()
                End Try
            End If
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Reports failure by returning False and raising a BUI-0010 message rather than throwing. The
    ''' caller can therefore try every folder and decide once whether to go on.
    ''' </summary>
    Private Function CreateDirectoryIfNeeded(ByVal path As String) As Boolean
        Try
            ' Directory.CreateDirectory does nothing for an existing folder. The Exists check only
            ' avoids that call.
            If Not Directory.Exists(path) Then
                Directory.CreateDirectory(path)
            End If
            Return True
        Catch ex As System.Exception
            ' The exception text goes into the message details, and the exception itself is
            ' swallowed.
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Standard, _
                        "BUI-0010", _
                        String.Format("Can't create folder '{0}'.", path), _
                        ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Each step follows the same pattern. It announces a stage, calls the step, folds its Boolean
    ''' result into overallSuccess, returns Failed at once only when StopForErrors is on, then
    ''' reports a percentage and checks for cancellation. Cancellation is seen only between steps,
    ''' so a step that has started always runs to completion.
    ''' </summary>
    Private Function DoTheRealWork() As EmissionsGenerationResult
        Const cFuncName As String = "mfiw_DoTheRealWork"
        Dim emissionsMain As Breeze.EmissionsMain.Main = Nothing
        Dim statusForStep As Boolean
        Dim result As EmissionsGenerationResult = EmissionsGenerationResult.Failed
        Dim overallSuccess As Boolean = True

        UpdateProgress(3, "Initializing...")

        ' Checked before the pipeline object exists, so a cancel requested during the first
        ' progress events stops the run before any data is loaded.
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled
        emissionsMain = New Breeze.EmissionsMain.Main
        ' The pipeline reads its settings from this object. The StopForErrors checks below read
        ' them back through emissionsMain.InputOptions.
        emissionsMain.InputOptions = InputOptions
        UpdateProgress(4)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 1
        UpdateProgress(4, "Loading CeDAR...")
        ' Steps 1 to 5 return Failed without writing CSV files. From step 6 on, a stopping failure
        ' first calls WriteCsvFiles, so whatever data the pipeline holds can be exported for
        ' diagnosis. The CSV result is ignored there.
        statusForStep = emissionsMain.Step01_LoadCedarDI()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(10)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 2 - Load Monitoring plan 
        UpdateProgress(10, "Loading monitor plan...")
        statusForStep = emissionsMain.Step02_LoadMonPlan()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(15)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 3 - Verify the inputoptions, check if oris code is provided
        UpdateProgress(15, "Verifying input options...")
        statusForStep = emissionsMain.Step03_VerifyInputOptions()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            Return EmissionsGenerationResult.Failed
        End If
        ' Step 4 is announced only by this update, which has no description. An exception in step
        ' 4 is therefore logged with an empty stage description.
        UpdateProgress(16)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 4 - Copy  the inputoptions
        statusForStep = emissionsMain.Step04_CopyInputOptions()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            Return EmissionsGenerationResult.Failed
        End If

        UpdateProgress(17)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 5 - load the configuration type (hourly parameters etc) from hourly xml file
        UpdateProgress(17, "Loading Breeze hourly configuration...")
        statusForStep = emissionsMain.Step05_LoadBreezeHourlyConfig()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(20)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 6 - load the raw hourly data
        UpdateProgress(20, "Loading raw hourly data...")
        ' This is the first step whose stopping failure exports CSV files. Data loaded by steps 1
        ' to 5 comes before the raw data itself.
        statusForStep = emissionsMain.Step06_ImportRawHourlyData()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(35)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 7 - insert the like-kind component IDs for the hourly data
        UpdateProgress(35, "Inserting like-kind (LK) component IDs for hourly data...")
        statusForStep = emissionsMain.Step07_InsertLKComponentIDsForHourlyData()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(37)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 8 - Prepare the calibration entity
        UpdateProgress(37, "Processing calibration data...")
        statusForStep = emissionsMain.Step08_CreateCalRecords()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(43)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 9 - get the maxLKComponent id for the CalibrationRecord
        UpdateProgress(43, "Inserting like-kind (LK) component IDs for calibration records...")
        statusForStep = emissionsMain.Step09_InsertLKComponentIDsForCalRecords()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(44)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 10 - Check for conflicts in entries in the calibration table
        UpdateProgress(44, "Checking raw calibration data for conflicts...")
        ' Steps 10 and 12 take two Boolean arguments, and both calls pass True for each.
        statusForStep = emissionsMain.Step10_CheckForConflictsInCalData(True, True)
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(48)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 11 - Determine the hourly status (based on cal info) for the monitoring system
        UpdateProgress(48, "Calculating hourly calibration status...")
        statusForStep = emissionsMain.Step11_DetermineHourlyCalStatus()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(49)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 12 - Apply the hourly status to the rawhourly entries
        UpdateProgress(49, "Checking raw hourly data for conflicts...")
        ' Hourly conflict checking comes after the hourly calibration status from step 11,
        ' matching the order in which the pipeline is called.
        statusForStep = emissionsMain.Step12_CheckForConflictsInRawHourlyData(True, True)
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(60)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 13 - Create Unit datastrutured records
        UpdateProgress(60, "Preparing unit hourly data...")
        statusForStep = emissionsMain.Step13_PrepareHourlyUnitData()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(62)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 14 - Create Appendix D datastructured records
        UpdateProgress(62, "Preparing Appendix D hourly data...")
        statusForStep = emissionsMain.Step14_PrepareHourlyData_AppendixD()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(64)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled
        'Step 15 - Load 3year history Appendix D datastructured records
        UpdateProgress(64, "Loading Appendix D history data...")
        statusForStep = emissionsMain.Step15_Load3YearsHistoryData_AppendixD()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(66)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 16 - Prepare Appendix D hourly data and substitute data
        UpdateProgress(66, "Preparing Appendix D hourly data and substitute data...")
        statusForStep = emissionsMain.Step16_PrepareHourlyData_AppendixD()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(68)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 17 - Prepare CEM hourly data
        UpdateProgress(68, "Preparing CEM hourly data (stage 1/5)...")
        ' The CEM work runs in five stages, alternating preparation with loading of three years of
        ' history. The stage numbers in the descriptions (1/5 to 5/5) follow that call order.
        statusForStep = emissionsMain.Step17_PrepareHourlyData_CEM()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(70)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 18 - Load 3year history CEM datastructured records
        UpdateProgress(70, "Loading CEM history data (stage 2/5)...")
        statusForStep = emissionsMain.Step18_Load3YearsHistoryData_CEM()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(72)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 19 - Prepare CEM hourly data and substitute data
        UpdateProgress(72, "Preparing CEM hourly data and substitute data (stage 3/5)...")
        statusForStep = emissionsMain.Step19_PrepareHourlyData_CEM()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(74)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 20 - Load 3year history CEM datastructured records
        UpdateProgress(75, "Loading CEM history data (stage 4/5)...")
        statusForStep = emissionsMain.Step20_Load3YearsHistoryData_CEM()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(77)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 21 - Prepare CEM hourly data and substitute data
        UpdateProgress(78, "Preparing CEM hourly data and substitute data (stage 5/5)...")
        statusForStep = emissionsMain.Step21_PrepareHourlyData_CEM()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(79)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 22 - Create hourly record(s).
        UpdateProgress(80, "Creating hourly records...")
        statusForStep = emissionsMain.Step22_CreateHourlyRecords()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(85)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 23 - Load summary data for previous quarter.
        UpdateProgress(85, "Loading summary data for previous quarter...")
        ' The prior-quarter summary is loaded after the hourly records are created and before
        ' summary records are built from them.
        statusForStep = emissionsMain.Step23_LoadPriorSummaryData()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(88)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 24 - Create summary record(s).
        UpdateProgress(88, "Creating summary records...")
        statusForStep = emissionsMain.Step24_CreateSummaryRecords()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(90)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 33 - Subpart TTTT
        UpdateProgress(91, "Preparing Subpart TTTT data...")
        statusForStep = emissionsMain.Step33_PrepareSubpartTTTT()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(91)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled


        'Step 35 - Check Cumulative Annual LK hours.
        UpdateProgress(93, "Checking records...")
        statusForStep = emissionsMain.Step35_CheckCumulativeAnnualLKHours()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(93)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 36 - Check hourly values against MP maximums 
        statusForStep = emissionsMain.Step36_CheckHourlyValuesAgainstMPMax()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If
        UpdateProgress(94)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 37 - Check hourly values for Interventions/MODCs 
        statusForStep = emissionsMain.Step37_CheckHourlyMODCs()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If

        UpdateProgress(95)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        'Step 38 - Check for unknown Enumerated Types
        statusForStep = emissionsMain.Step38_CheckEnumeratedValues()
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If


        'Step 39 - Write the XML file
        UpdateProgress(96)
        If CancelRequested Then Return EmissionsGenerationResult.Cancelled

        UpdateProgress(96, "Writing XML file...")
        ' The XML file is written to InputOptions.EmissionsFile with InputOptions.XmlComment. With
        ' StopForErrors off, a failure here still leads on to CSV output and a SuccessWithErrors
        ' result.
        statusForStep = emissionsMain.Step39_WriteRecordsToXMLFile(InputOptions.EmissionsFile, InputOptions.XmlComment)
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            WriteCsvFiles(emissionsMain)
            Return EmissionsGenerationResult.Failed
        End If

        'Step 40 - Write the CSV files
        UpdateProgress(99)
        ' On the normal path the CSV result counts toward overallSuccess like any step.
        ' WriteCsvFiles returns True when CSV output is turned off, so a run without CSV files can
        ' still end as SuccessNoErrors.
        statusForStep = WriteCsvFiles(emissionsMain)
        overallSuccess = overallSuccess And statusForStep
        If (Not statusForStep) AndAlso emissionsMain.InputOptions.StopForErrors Then
            Return EmissionsGenerationResult.Failed
        End If

        ' The first 100 update ends the CSV stage and writes its suppression summary. The second
        ' one logs the Completed banner and gives handlers a final chance to set Cancel, which has
        ' no effect at this point.
        UpdateProgress(100)
        UpdateProgress(100, "Completed.")

        ' overallSuccess is False only if some step returned False without stopping the run, which
        ' happens when StopForErrors is off.
        If overallSuccess Then
            result = EmissionsGenerationResult.SuccessNoErrors
        Else
            result = EmissionsGenerationResult.SuccessWithErrors
        End If

        Return result
    End Function
    ''' <summary>
    ''' Exports the pipeline's data to seven CSV paths taken from InputOptions when MakeCsvFiles is
    ''' on. Turning MakeCsvFiles off counts as success, and only a False from step 40 gives False.
    ''' </summary>
    Private Function WriteCsvFiles(ByVal emissionsMain As Breeze.EmissionsMain.Main) As Boolean
        'Writes out the Csv files
        If emissionsMain.InputOptions.MakeCsvFiles Then
            Dim statusForStep As Boolean
            ' Uses 98 even when called from an early failure at a lower percentage, so the
            ' progress value can jump forward before Failed is returned.
            UpdateProgress(98, "Writing CSV files...")
            statusForStep = emissionsMain.Step40_WriteDPAsToCSVFile( _
                                                                    InputOptions.CsvFile_RawData, _
                                                                    InputOptions.CsvFile_RawDataOnline, _
                                                                    InputOptions.CsvFile_ResultData, _
                                                                    InputOptions.CsvFile_ResultDataOnline, _
                                                                    InputOptions.CsvFile_HistoryData, _
                                                                    InputOptions.CsvFile_HistoryDataOnline, _
                                                                    InputOptions.CsvFile_TTTTMonthlyData _
                                                                      )
            If Not statusForStep Then
                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Logs each message with a six-character prefix so message text lines up. Urgent messages get
    ''' asterisks and upper-case text, serious errors get @@, and others get blanks. When
    ''' suppression is on, a source's messages after the 100th in a stage are counted but not
    ''' written.
    ''' </summary>
    Private Sub BreezeMessageEventHandler(ByVal sender As Object, ByVal e As MessageEventArgs)
        Dim args As MessageEventArgs = e
        If SuppressSimilarMessages Then
            ' The dictionary lookup runs only when the source differs from the previous message.
            ' For a run of identical sources, the cached counter is incremented directly.
            If ((mMRUMsgCounter Is Nothing) OrElse (e.SourceLocation <> mMRUMsgCounter.Key)) Then
                ' The dictionary must already exist here. UpdateProgress creates it before each
                ' stage and GenerateEmissionsData removes this handler right after the last reset.
                If (mMsgSuppressionCounters.ContainsKey(e.SourceLocation)) Then
                    mMRUMsgCounter = mMsgSuppressionCounters.Item(e.SourceLocation)
                Else
                    mMRUMsgCounter = New MsgSuppressionCounter(e.SourceLocation)
                    mMsgSuppressionCounters.Add(mMRUMsgCounter.Key, mMRUMsgCounter)
                End If
            End If
            ' The count keeps growing past the limit so the summary can report how many messages
            ' were dropped. For example, 250 messages from one source in a stage give 100 written
            ' and 150 reported as suppressed.
            mMRUMsgCounter.Count += 1
            If (mMRUMsgCounter.Count > cMaxMsgs) Then
                Return
            End If
        End If

        ' Urgent is tested first, so an urgent message that is also a serious error gets the
        ' asterisk prefix and upper-case text.
        If args.DisplayToUser = UserDisplayLevel.Urgent Then
            WriteLogFilePartialLine("******")
            WriteLogFileLine(args.TextAndSeverity.ToUpper)
        ElseIf args.IsSeriousError Then
            WriteLogFilePartialLine("@@    ")
            WriteLogFileLine(args.TextAndSeverity)
        Else
            WriteLogFilePartialLine("      ")
            WriteLogFileLine(args.TextAndSeverity)
        End If
        args = Nothing
    End Sub
    ''' <summary>
    ''' Writes a box of asterisks around five lines: installed product names for Breeze, Common
    ''' Files and CeDAR, or a not-installed note, followed by the XML output path and the log path.
    ''' It writes straight to the writer, so it must be called only after the writer is opened.
    ''' </summary>
    Private Sub WriteLogFileHeader()
        Dim version As Common.General.WindowsInstallerInfo
        ' details(4) declares five elements, indexes 0 to 4, one for each header line.
        Dim details(4) As String

        ' Each installer lookup assigns its slot in both branches, so all five details entries are
        ' set before they are measured and padded below.
        version = New Common.General.WindowsInstallerInfo(Common.General.WindowsInstallerInfo.ProductEnum.Breeze)
        If Not version.IsInstalled Then
            details(0) = String.Format("{0}: not installed", Application.ProductName)
        Else
            details(0) = version.InstalledProductName
        End If
        version = Nothing

        version = New Common.General.WindowsInstallerInfo(Common.General.WindowsInstallerInfo.ProductEnum.CommonFiles)
        If Not version.IsInstalled Then
            details(1) = "Common Files: not installed"
        Else
            details(1) = version.InstalledProductName
        End If
        version = Nothing

        version = New Common.General.WindowsInstallerInfo(Common.General.WindowsInstallerInfo.ProductEnum.CeDAR)
        If Not version.IsInstalled Then
            details(2) = "CeDAR: not installed"
        Else
            details(2) = version.InstalledProductName
        End If
        version = Nothing

        details(3) = "XML Emissions File: " & InputOptions.EmissionsFile
        details(4) = "Log File          : " & InputOptions.LogFile

        Dim MaxLen As Integer
        ' MaxLen starts at zero and ends as the length of the longest details line, which sets
        ' both the border and the padding width.
        For I As Integer = 0 To details.GetUpperBound(0)
            If details(I) IsNot Nothing AndAlso details(I).Length > MaxLen Then
                MaxLen = details(I).Length
            End If
        Next

        ' The border width is the longest details plus 6, matching "** " + padded text + " **". For
        ' a 40-character details the border is 46 asterisks.
        Dim border As String = New String("*"c, MaxLen + 6)

        mLogFileStreamWriter.WriteLine(border)
        For I As Integer = 0 To details.GetUpperBound(0)
            mLogFileStreamWriter.Write("*"c)
            mLogFileStreamWriter.Write("*"c)
            mLogFileStreamWriter.Write(" "c)
            ' Padding every line to MaxLen keeps the closing asterisks in the same column on every
            ' row.
            mLogFileStreamWriter.Write(details(I).PadRight(MaxLen))
            mLogFileStreamWriter.Write(" "c)
            mLogFileStreamWriter.Write("*"c)
            mLogFileStreamWriter.WriteLine("*"c)
        Next
        mLogFileStreamWriter.WriteLine(border)
        ' Flushing puts the header on disk before the long-running steps start, so the log
        ' identifies the run even while it is in progress.
        mLogFileStreamWriter.Flush()
    End Sub
    ''' <summary>
    ''' Does nothing while no log is open. Messages and progress banners raised before the log opens
    ''' or after it closes are dropped without error.
    ''' </summary>
    Private Sub WriteLogFilePartialLine(ByVal entry As String)
        If mLogFileStreamWriter IsNot Nothing Then
            mLogFileStreamWriter.Write(entry)
        End If
    End Sub
    Private Sub WriteLogFileLine(ByVal entry As String)
        If mLogFileStreamWriter IsNot Nothing Then
            mLogFileStreamWriter.WriteLine(entry)
        End If
    End Sub
    ''' <summary>
    ''' Marks a stage boundary. It first writes and clears the previous stage's suppression summary,
    ''' then records the new description for exception reports, logs a banner, raises ReportProgress
    ''' and copies the handler's Cancel flag into CancelRequested.
    ''' </summary>
    Private Sub UpdateProgress(ByVal percentDone As Integer, Optional ByVal description As String = Nothing)
        WriteSummaryOfSuppressedMsgsToLog()
        ResetMsgSuppressionCounters()
        mCurrentProgressDescription = description
        WriteLogFileLine("--")
        ' The format {0,2} right-aligns the percentage in two characters: 4 becomes " 4" and 100
        ' keeps all three digits.
        WriteLogFileLine(String.Format("--PROGRESS: {0,2}%  {1}", percentDone, description))
        WriteLogFileLine("--")
        Dim args As New ProgressEventArgs(percentDone, description)
        RaiseEvent ReportProgress(Me, args)
        ' Only sets the flag and never clears it. A handler that leaves Cancel False does not undo
        ' an earlier request.
        If args.Cancel Then
            CancelRequested = True
        End If
    End Sub

    Private Sub ResetMsgSuppressionCounters()
        ' A new dictionary for each stage is what makes cMaxMsgs a per-stage limit.
        mMsgSuppressionCounters = New Dictionary(Of String, MsgSuppressionCounter)
        mMRUMsgCounter = Nothing
    End Sub

    ''' <summary>
    ''' Logs one line for each source that went over cMaxMsgs in the current stage, then drops the
    ''' counters. ResetMsgSuppressionCounters must follow before the handler counts another message.
    ''' </summary>
    Private Sub WriteSummaryOfSuppressedMsgsToLog()
        If Me.SuppressSimilarMessages AndAlso _
            mMsgSuppressionCounters IsNot Nothing Then
            For Each x As MsgSuppressionCounter In mMsgSuppressionCounters.Values
                If x.Count > cMaxMsgs Then
                    ' With Count 250 and cMaxMsgs 100, this reports 150 suppressed and says the
                    ' first 100 were shown.
                    WriteLogFileLine(String.Format("#### Suppressed {0} '{1}' messages to reduce log file size. Only the first {2} '{1}' messages are displayed.", x.Count - cMaxMsgs, x.Key, cMaxMsgs))
                End If
            Next
        End If
        mMsgSuppressionCounters = Nothing
        mMRUMsgCounter = Nothing
    End Sub
    ''' <summary>
    ''' Get Name of XML Emissions File
    ''' </summary>
    Public Shared Function GetNewXMLFilename( _
                                              ByVal firstDateInQuarter As Date, _
                                              ByVal folder As String, _
                                              ByVal oris As System.Int32, _
                                              ByVal unitID As String, _
                                              ByVal now As Date) As String

        ' Builds folder\YearQn_oris_unit EM gen timestamp.xml. An oris of 123 is zero-padded to
        ' 000123, a unit ID of *CS1 becomes XCS1, and the timestamp uses dots in the time part
        ' because Windows file names cannot contain colons.
        Dim nameBuilder As New StringBuilder
        nameBuilder.Append(folder)
        nameBuilder.Append("\"c)
        ' The year is taken from firstDateInQuarter, and the quarter number comes from
        ' CalendarRoutines.GetQuarterNumber for that same date.
        nameBuilder.Append(firstDateInQuarter.Year)
        nameBuilder.Append("Q"c)
        nameBuilder.Append(CalendarRoutines.GetQuarterNumber(firstDateInQuarter))
        nameBuilder.Append("_"c)
        nameBuilder.Append(oris.ToString("000000"))
        nameBuilder.Append("_"c)
        nameBuilder.Append(unitID.Replace("*"c, "X"c))
        nameBuilder.Append(" EM gen")
        ' There is no separator between "EM gen" and the timestamp, so the name reads like EM gen
        ' followed directly by the formatted date and time.
        nameBuilder.Append(now.ToString("yyyy-MM-dd HH.mm.ss"))
        nameBuilder.Append(".xml")
        Return nameBuilder.ToString
    End Function
    ''' <summary>
    ''' Get name of Log File
    ''' </summary>
    Public Shared Function GetNewLogFilename( _
                                       ByVal logFolder As String, _
                                       ByVal now As Date) As String

        ' Builds logFolder\EM gen followed by the timestamp and .log. The timestamp format is the
        ' same as in the XML name, so a log and an XML file made from the same now value carry the
        ' same time stamp.
        Dim nameBuilder As New StringBuilder
        nameBuilder.Append(logFolder)
        nameBuilder.Append("\EM gen")
        nameBuilder.Append(now.ToString("yyyy-MM-dd HH.mm.ss"))
        nameBuilder.Append(".log")
        Return nameBuilder.ToString
    End Function

End Class
End Namespace
