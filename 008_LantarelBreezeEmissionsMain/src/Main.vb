' Drives one quarter's emissions submission through numbered Step methods called in order on one
' Main instance. The sequence loads the CeDAR data interface and monitoring plan, checks the
' options and official history files, loads the hourly configuration and imports raw hourly data.
' It then builds and checks calibration records, prepares reported hourly values in passes
' separated by history loads, creates hourly and summary records, runs record checks and writes
' XML and CSV output. The steps share state only through private fields: raw and reported hourly
' dictionaries, history data, the Emissions object that collects records, conflicts and automatic
' submission comments. Most steps turn exceptions into Critical and Debug messages and return
' False rather than rethrowing, and many re-check their preconditions so an out-of-order call
' yields an error message.
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.DataSubst
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.ConflictCheck
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain
''' <summary>
''' Holds all per-quarter state, so one instance serves one run; Step05 refuses a second
''' configuration load and asks for a new instance. The Step methods can be called one at a time,
''' letting a caller stop or continue after any step returns False.
''' </summary>
Public Class Main
    Implements IDisposable

    ''' <summary>
    ''' Set by Dispose so that a second Dispose call does nothing.
    ''' </summary>
    Private mIsDisposed As Boolean
    ''' <summary>
    ''' Created up front, and the InputOptions setter ignores Nothing, so the steps dereference this
    ''' field without a null check. It supplies the monitoring plan, the CeDAR interface, the
    ''' quarter dates and all user options.
    ''' </summary>
    Private mInputOptions As InputOptions = New InputOptions()
    ''' <summary>
    ''' Stays Nothing until Step05 assigns it. Once it is non-Nothing, even as an empty dictionary,
    ''' Step05 refuses to load again.
    ''' </summary>
    Private mBreezeHourlyConfigRecords As BreezeHourlyConfigDictionary
    ''' <summary>
    ''' Written by reference inside Step13. It keeps its default False until then, so the
    ''' history-loading steps and Step22 treat a quarter as non-operating if Step13 has not run.
    ''' </summary>
    Private mIsOperatingQuarter As Boolean
    ''' <summary>
    ''' Filled by Step06 under each array's Key, changed in place by Step07, and then read by the
    ''' preparation steps, conflict checks and calibration steps.
    ''' </summary>
    Private mRawHourlyData As DPADictionary = New DPADictionary
    ''' <summary>
    ''' Receives the values the preparation steps compute from Step13 onward. Later steps read it
    ''' again when they build hourly, summary and TTTT records.
    ''' </summary>
    Private mReportHourlyData As DPADictionary = New DPADictionary
    ''' <summary>
    ''' Starts with a Nothing folder argument and is replaced in Step03 by an instance built on the
    ''' official data folder. Step23 later adds prior-quarter summary data to it.
    ''' </summary>
    Private mHistoryData As HistoryData = New HistoryData(Nothing)
    ''' <summary>
    ''' Collects the whole submission: the header from Step04, daily test summaries from Step08,
    ''' hourly records from Step22, summaries from Step24 and TTTT data from Step33. Step39 writes
    ''' it as XML.
    ''' </summary>
    Private mEmissionsData As Emissions = New Emissions
    ''' <summary>
    ''' Step12 passes this collection to FindHourlyConflicts to be filled and sets it to Nothing if
    ''' that call throws.
    ''' </summary>
    Private mConflicts As ConflictCollection = New ConflictCollection
    ''' <summary>
    ''' The Appendix D first passes in Step14 add to this list, and Step32 appends its entries to
    ''' the submission comment.
    ''' </summary>
    Private mAutoSubmissionComments As List(Of String) = New List(Of String)
    ''' <summary>
    ''' This field and the next stay Nothing unless Step33 finds TTTT configured. Step40 writes the
    ''' TTTT CSV only when the history dictionary exists.
    ''' </summary>
    Private mCustomMonthlyTTTTData_CurrentQtr As MonthlyDictionary(Of LantarelNSPS4TMonthlyData)
    Private mCustomMonthlyTTTTData_History As MonthlyDictionary(Of LantarelNSPS4TMonthlyData)


    ''' <summary>
    ''' A shared constructor runs once per application domain, before the first use of Main. The
    ''' CeDAR message handler is therefore subscribed once, however many instances are created.
    ''' </summary>
    Shared Sub New()
        AddHandler CDSMessageRaising.CDSMessage, AddressOf CDSMessageHandler
    End Sub
    ''' <summary>
    ''' Maps CeDAR message categories onto this program's severity levels and forwards them through
    ''' RaiseMessage, so CeDAR output appears with the rest of the run's messages.
    ''' </summary>
    Private Shared Sub CDSMessageHandler(ByVal sender As Object, ByVal e As CDSMessageEventArgs)
        Dim lvl As SeverityLevel
        ' Zero is the default display level; only InfoLimitedDisplay changes it.
        Dim dispLvl As UserDisplayLevel = 0

        With e.MsgInfo
            ' A category not listed below leaves lvl at the zero value of SeverityLevel.
            Select Case .Category
                Case CDSMessageTypes.Error_
                    lvl = SeverityLevel.Error_
                Case CDSMessageTypes.Warning_
                    lvl = SeverityLevel.Warning
                Case CDSMessageTypes.Info_
                    lvl = SeverityLevel.Information
                ' InfoLimitedDisplay keeps Information severity but limits display to
                ' DetailedInfoOnly. For example, a limited-display info message reaches
                ' RaiseMessage as (Information, DetailedInfoOnly).
                Case CDSMessageTypes.InfoLimitedDisplay
                    lvl = SeverityLevel.Information
                    dispLvl = UserDisplayLevel.DetailedInfoOnly
            End Select

            ' The message source becomes a one-element detail array, matching how the steps pass
            ' extra detail strings.
            RaiseMessage(lvl, dispLvl, .Code, .Details, New String() {.Source})
        End With
    End Sub

    ''' <summary>
    ''' Only the input options are disposed; the other fields are left for the garbage collector.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mIsDisposed Then
            If mInputOptions IsNot Nothing Then mInputOptions.Dispose()
            GC.SuppressFinalize(Me)
            mIsDisposed = True
        End If
    End Sub

    ''' <summary>
    ''' The options object is the single source for MonPlan and the CeDAR interface, so replacing it
    ''' after loading steps have run changes what later steps see.
    ''' </summary>
    Public Property InputOptions() As InputOptions
        Get
            Return mInputOptions
        End Get
        Set(ByVal value As InputOptions)
            ' A Nothing value is ignored silently, which keeps mInputOptions non-Nothing for every
            ' step.
            If value IsNot Nothing Then
                mInputOptions = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The first step; CedarSetupIsOK, which Step05, Step08 and Step10 require, depends on this
    ''' load.
    ''' </summary>
    Public Function Step01_LoadCedarDI() As Boolean
        Dim allOK As Boolean = True

        Try
            ' The options object performs the load; this method only turns an exception into
            ' Critical and Debug messages with code BEM-0035.
            allOK = mInputOptions.LoadCedarDI
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0035", "Can't load Cedar.", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0035", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Loads the monitoring plan that nearly every later step needs through the MonPlan property.
    ''' </summary>
    Public Function Step02_LoadMonPlan() As Boolean
        Dim allOK As Boolean = True

        Try
            allOK = mInputOptions.LoadMonPlan
            ' Reports BEM-0911 either when the loader returns False or when it returns without a
            ' plan. The returned value is still the loader's own result.
            If (Not allOK) OrElse (mInputOptions.MonPlan Is Nothing) Then
                RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.DetailedErrorsOnly, "BEM-0911", String.Format("Can't load monitor plan '{0}'.", mInputOptions.MonPlanFileToLoad))
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.DetailedErrorsOnly, "BEM-0036", "Can't load monitor plan.", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0036", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Runs the options' Verify, then builds the history data over the official data folder and
    ''' parses its files. Both results are combined.
    ''' </summary>
    Public Function Step03_VerifyInputOptions() As Boolean
        Dim allOK As Boolean = True

        Try
            ' If Verify throws, the method returns before the history data is replaced. A False
            ' result still lets the history files be parsed.
            allOK = mInputOptions.Verify()
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0037", "Can't verify user input options.", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0037", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Try
            ' Replaces the placeholder history built with Nothing, so steps that read mHistoryData
            ' need this step first.
            mHistoryData = New HistoryData(mInputOptions.BreezeOfficialDataFolder)
            ' The And combines results, so a failed Verify or a failed parse makes the step return
            ' False.
            allOK = allOK And mHistoryData.Loader.Folder.ParseFiles()
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0038", "Can't verify historical official data.", New String() {ex.Message})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Copies the header fields the XML output needs from the options into mEmissionsData. It has
    ''' no try block and always returns True.
    ''' </summary>
    Public Function Step04_CopyInputOptions() As Boolean
        mEmissionsData.ORISCode = InputOptions.ORIS.ToString()
        mEmissionsData.Year = InputOptions.FirstDateInQuarter.Year.ToString()

        ' The quarter number decides the enum value; for example, a first date in July gives
        ' quarter 3, which maps to Quarter3. A number outside 1 to 4 leaves Quarter unchanged.
        Select Case CalendarRoutines.GetQuarterNumber(InputOptions.FirstDateInQuarter)
            Case 1
                mEmissionsData.Quarter = XmlEmissions.QuarterType.Quarter1
            Case 2
                mEmissionsData.Quarter = XmlEmissions.QuarterType.Quarter2
            Case 3
                mEmissionsData.Quarter = XmlEmissions.QuarterType.Quarter3
            Case 4
                mEmissionsData.Quarter = XmlEmissions.QuarterType.Quarter4
        End Select

        ' The output schema version is fixed here, not taken from the options.
        mEmissionsData.Version_ = Emissions.EmissionsSchemaVersionType_.version_3_0

        ' Only a first value: Step32 later replaces this comment with the user text plus any
        ' automatic comments.
        mEmissionsData.SubmissionComment = InputOptions.SubmissionComment

        Return True
    End Function

    ''' <summary>
    ''' Builds the list of monitoring locations active in the quarter and loads their hourly
    ''' configuration records from CeDAR. It then checks those records against the monitoring plan
    ''' and the CeDAR configuration and loads data-import override periods into them.
    ''' </summary>
    Public Function Step05_LoadBreezeHourlyConfig() As Boolean
        Dim allOK As Boolean = True

        ' The three guards need Step02 and Step01 to have succeeded and this step not to have run
        ' before.
        If MonPlan Is Nothing Then
            RaiseMessage(SeverityLevel.Severe, "BEM-0039", String.Format("Monitoring plan has not been loaded. Cannot load {0} configuration without a monitoring plan.", My.Application.Info.ProductName))
            Return False
        End If
        ' A configuration is loaded only once per instance, because later steps have already built
        ' data from the first one.
        If mBreezeHourlyConfigRecords IsNot Nothing Then
            RaiseMessage(SeverityLevel.Severe, "BEM-0040", String.Format("{0} configuration has already been loaded. Cannot load a different configuration. Use a new instance.", My.Application.Info.ProductName))
            Return False
        End If
        If Not InputOptions.CedarSetupIsOK Then
            RaiseMessage(SeverityLevel.Severe, "BEM-0041", String.Format("CeDAR DI has not been setup successfully. Cannot load {0} configuration without a CeDAR DI.", My.Application.Info.ProductName))
            Return False
        End If

        Try
            ' Collects the location IDs whose configuration records should be loaded; order is
            ' first-seen order.
            Dim monitorLocIDs As New List(Of String)
            ' A simplex plan contributes only its single unit ID.
            If MonPlan.IsSimplex_ Then
                monitorLocIDs.Add(MonPlan.SimplexUnit_.ID_)
            Else
                ' In other plans, only unit-stack configurations active during the quarter count,
                ' each adding its stack or pipe ID and its unit ID. Duplicates and empty IDs are
                ' skipped, so configurations (CS1, U1) and (CS1, U2) give the list CS1, U1, U2.
                For Each usc As UnitStackConfigurationData In MonPlan.UnitStackConfigurationData
                    If usc.IsConfigurationActive_(mInputOptions.FirstDateInQuarter, mInputOptions.LastDateTimeInQuarter) Then
                        If Not monitorLocIDs.Contains(usc.StackPipeID) AndAlso Not String.IsNullOrEmpty(usc.StackPipeID) Then
                            monitorLocIDs.Add(usc.StackPipeID)
                        End If
                        If Not monitorLocIDs.Contains(usc.UnitID) AndAlso Not String.IsNullOrEmpty(usc.UnitID) Then
                            monitorLocIDs.Add(usc.UnitID)
                        End If
                    End If
                Next
            End If

            ' Every COM wrapper version except C5 loads by configuration database name; C5 is
            ' given the CeDAR interface object itself.
            If mInputOptions.CedarDI.COMVersion <> Common.CedarAxBridge.COMWrapperVersion.C5_Wrapped Then
                mBreezeHourlyConfigRecords = BreezeHourlyConfigLoader.LoadRecords(mInputOptions.CedarDI.SelectedDahs_ConfigDBName, MonPlan.ORISCode_, monitorLocIDs)
            Else
                mBreezeHourlyConfigRecords = BreezeHourlyConfigLoader.LoadRecords(mInputOptions.CedarDI, MonPlan.ORISCode_, monitorLocIDs)
            End If

            ' A Nothing or empty result is fatal here. An empty dictionary stays in the field, so
            ' calling this step again reports BEM-0040.
            If mBreezeHourlyConfigRecords Is Nothing OrElse mBreezeHourlyConfigRecords.Count = 0 Then
                RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.DetailedErrorsOnly, "BEM-0042", String.Format("No {0} configuration records were found.", My.Application.Info.ProductName))
                Return False
            End If

            ' A failed check marks the step False but does not stop it, so the CeDAR check and the
            ' override load below still run and report their own problems.
            If Not BreezeHourlyConfigLoader.CheckRecords(mBreezeHourlyConfigRecords, MonPlan, mInputOptions.FirstDateInQuarter, mInputOptions.LastDateTimeInQuarter, True) Then
                RaiseMessage(SeverityLevel.Error_, UserDisplayLevel.DetailedErrorsOnly, "BEM-0043", String.Format("Found an error while checking the {0} configuration against the monitor plan.", My.Application.Info.ProductName), New String() {String.Format("FirstTStamp={0}", mInputOptions.FirstDateInQuarter.ToString), String.Format("LastTStamp={0}", mInputOptions.LastDateTimeInQuarter.ToString)})
                allOK = False
            End If

            ' The CeDAR comparison uses the same quarter bounds as the monitoring plan check
            ' above, and both are reported in the message details.
            If Not BreezeHourlyConfigLoader.CheckRecordsAgainstCedarConfig(mBreezeHourlyConfigRecords, MonPlan, mInputOptions.CedarDI, mInputOptions.FirstDateInQuarter, mInputOptions.LastDateTimeInQuarter) Then
                RaiseMessage(SeverityLevel.Error_, UserDisplayLevel.DetailedErrorsOnly, "BEM-0045", String.Format("Found an error while checking the {0} configuration against the CeDAR configuration.", My.Application.Info.ProductName), New String() {String.Format("FirstTStamp={0}", mInputOptions.FirstDateInQuarter.ToString), String.Format("LastTStamp={0}", mInputOptions.LastDateTimeInQuarter.ToString)})
                allOK = False
            End If

            ' An override-period failure raises BEM-0983 but, unlike the two checks above, leaves
            ' allOK unchanged.
            If Not BreezeHourlyConfigLoader.LoadDataImportOverridePeriods(mBreezeHourlyConfigRecords, mInputOptions.DataImportOverridePeriods, mInputOptions.FirstDateInQuarter, mInputOptions.LastDateTimeInQuarter) Then
                RaiseMessage(SeverityLevel.Error_, UserDisplayLevel.DetailedErrorsOnly, "BEM-0983", String.Format("Found an error while checking data import override info against the {0} configuration records.", My.Application.Info.ProductName), New String() {String.Format("FirstTStamp={0}", mInputOptions.FirstDateInQuarter.ToString), String.Format("LastTStamp={0}", mInputOptions.LastDateTimeInQuarter.ToString)})
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.DetailedErrorsOnly, "BEM-0047", String.Format("Can't load {0} configuration records.", My.Application.Info.ProductName), New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0047", ex.Message, New String() {ex.StackTrace})
            allOK = False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Imports the quarter's raw hourly arrays for every loadable configuration record into
    ''' mRawHourlyData. It fails if any record cannot be imported or if no qualifying array has a
    ''' first value.
    ''' </summary>
    Public Function Step06_ImportRawHourlyData() As Boolean
        Dim allOK As Boolean = True

        If MonPlan Is Nothing Then
            RaiseMessage(SeverityLevel.Severe, "BEM-0048", "Monitoring plan has not been loaded. Can't import hourly data without a monitoring plan.")
            Return False
        End If
        If mBreezeHourlyConfigRecords Is Nothing Then
            RaiseMessage(SeverityLevel.Severe, "BEM-0049", String.Format("{0} configuration has not been loaded. Can't import hourly data without a {0} configuration.", My.Application.Info.ProductName))
            Return False
        End If

        ' Becomes True as soon as one qualifying array has a non-empty first value; after that the
        ' test below is skipped for the remaining records.
        Dim anyRawData As Boolean = False
        For Each rec As BreezeHourlyConfigRecord In mBreezeHourlyConfigRecords.Values
            ' Records that cannot load data for the quarter are skipped without a message and do
            ' not affect the result.
            If rec.CanLoadDPAForQuarter Then
                Dim dpa As IDPA
                Try
                    ' An exception for one record is reported, and dpa is set to Nothing so the
                    ' loop continues with the remaining records.
                    dpa = rec.GetDPAForQuarter(Me.MonPlan, mInputOptions.FirstDateInQuarter, mInputOptions.CedarDI, False, mInputOptions.RoundOpTimesToQuarterHour)
                Catch ex As Exception
                    RaiseMessage(SeverityLevel.Critical, "BEM-0050", String.Format("Can't import hourly data for '{0}'.", rec.ItemName), New String() {ex.Message})
                    RaiseMessage(SeverityLevel.Debug_, "BEM-0050", ex.Message, New String() {ex.StackTrace})
                    dpa = Nothing
                End Try

                ' A Nothing result, whether returned or caused by an exception, marks the step
                ' False, but the other records are still imported.
                If dpa Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, "BEM-1108", String.Format("Can't import hourly data for '{0}'.", rec.ItemName))
                    allOK = False
                Else
                    ' Raw arrays are stored under their own Key, which later steps use to find
                    ' them.
                    mRawHourlyData.Add(dpa.Key, dpa)

                    ' Only CeDAR-sourced records whose PID has a non-zero TimeInterval_ part take
                    ' part in the any-data test. Other records are imported but never count toward
                    ' anyRawData.
                    If (rec.DataSourceType = DataSourceTypeEnum.Cedar) AndAlso (Common.CedarAxBridge.PIDFunctions.GetPIDPart(rec.DataSourcePID, Common.CedarAxBridge.PIDFunctions.PIDPartEnum.TimeInterval_) <> 0) AndAlso (Not anyRawData) Then
                        ' Only the value at index 0 is examined. A numeric array counts when that
                        ' decimal has a value, for example 0 counts but Nothing does not.
                        If dpa.IsDPANumeric Then
                            Dim numDPA = DirectCast(dpa, IDPANumeric)
                            If numDPA.GetValue_Decimal(0).HasValue Then anyRawData = True
                        Else
                            ' For non-numeric arrays, a non-Nothing first value counts, except an
                            ' empty string.
                            Dim val = dpa.GetValue(0)
                            If val IsNot Nothing Then
                                If TypeOf val Is String Then
                                    If Not String.IsNullOrEmpty(DirectCast(val, String)) Then
                                        anyRawData = True
                                    End If
                                Else
                                    anyRawData = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' When no qualifying array had a first value, the step fails even if every import
        ' succeeded.
        If Not anyRawData Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0051", "All raw hourly data is Null. The CeDAR database probably does not contain any data for the selected time period.")
            allOK = False
        End If

        Return allOK
    End Function

    ''' <summary>
    ''' Changes component IDs in the raw hourly data according to the options' LK analyzer usage
    ''' periods. It needs Step06 first, and the changed IDs are what the later steps see.
    ''' </summary>
    Public Function Step07_InsertLKComponentIDsForHourlyData() As Boolean
        Dim allOK As Boolean = True

        If MonPlan Is Nothing Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0052", "Monitoring plan has not been loaded. Cannot insert LK component IDs without a monitoring plan.")
            Return False
        End If

        Try
            ' The raw dictionary is modified in place; the result is the helper's own Boolean.
            allOK = DataPrep.LKAnalyzers.ModifyHourlyCIDs(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mInputOptions.LKAnalyzerUsagePeriods)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0053", "Can't modify component IDs for hourly data to use like-kind (LK) component IDs.", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0053", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Builds daily calibration records, then interference check records, from CeDAR for the
    ''' quarter and appends both to mEmissionsData. Calibration records come first, then
    ''' interference checks.
    ''' </summary>
    Public Function Step08_CreateCalRecords() As Boolean
        Dim allOK As Boolean = True

        If MonPlan Is Nothing Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0065", "Monitoring plan has not been loaded. Cannot load calibration records without a monitoring plan.")
            Return False
        End If
        If Not InputOptions.CedarSetupIsOK Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0066", "CeDAR DI has not been setup successfully. Cannot load calibration records without a CeDAR DI.")
            Return False
        End If

        'GetCalsForQuarter
        Dim calRecords As New List(Of DailyTestSummaryData)
        ' The calibration query is chosen by COM wrapper version; C4 and C5 have separate readers.
        Try
            Select Case mInputOptions.CedarDI.COMVersion
                Case Common.CedarAxBridge.COMWrapperVersion.C4_Wrapped
                    allOK = allOK And CalData.GetCalsForQuarterC4(calRecords, MonPlan, mInputOptions.CedarDI, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, mRawHourlyData)
                Case Common.CedarAxBridge.COMWrapperVersion.C5_Wrapped
                    allOK = allOK And CalData.GetCalsForQuarterC5(calRecords, MonPlan, mInputOptions.CedarDI, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, mRawHourlyData)
                ' Any other wrapper version produces no records and marks the step False, but the
                ' interference block still runs.
                Case Else
                    allOK = False
            End Select
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0067", "Can't create daily calibration records.", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0067", ex.Message, New String() {ex.StackTrace})
            ' After an exception the partly filled list is dropped, so none of its records reach
            ' mEmissionsData.
            calRecords = Nothing
            allOK = False
        End Try
        If calRecords IsNot Nothing Then
            mEmissionsData.DailyTestSummaryData.AddRange(calRecords)
        End If

        'GetInterferenceChecksForQuarter
        Dim interferenceCheckData As New List(Of DailyTestSummaryData)
        ' Runs even when the calibration block failed, with the same version dispatch and error
        ' handling.
        Try
            Select Case mInputOptions.CedarDI.COMVersion
                Case Common.CedarAxBridge.COMWrapperVersion.C4_Wrapped
                    allOK = allOK And CalData.GetInterferenceChecksForQuarterC4(interferenceCheckData, MonPlan, mInputOptions.CedarDI, mBreezeHourlyConfigRecords, _
                                                                                mInputOptions.FirstDateInQuarter, mRawHourlyData)
                Case Common.CedarAxBridge.COMWrapperVersion.C5_Wrapped
                    allOK = allOK And CalData.GetInterferenceChecksForQuarterC5(interferenceCheckData, MonPlan, mInputOptions.CedarDI, mBreezeHourlyConfigRecords, _
                                                                                mInputOptions.FirstDateInQuarter, mRawHourlyData)
                Case Else
                    allOK = False
            End Select
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0068", "Can't create daily interference check records.", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0068", ex.Message, New String() {ex.StackTrace})
            interferenceCheckData = Nothing
            allOK = False
        End Try
        If interferenceCheckData IsNot Nothing Then
            mEmissionsData.DailyTestSummaryData.AddRange(interferenceCheckData)
        End If

        Return allOK
    End Function

    ''' <summary>
    ''' Applies the LK analyzer usage periods to the daily test summary records already in
    ''' mEmissionsData, so it belongs after Step08.
    ''' </summary>
    Public Function Step09_InsertLKComponentIDsForCalRecords() As Boolean
        Dim allOK As Boolean = True

        If MonPlan Is Nothing Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0069", "Monitoring plan has not been loaded. Cannot insert LK component IDs without a monitoring plan.")
            Return False
        End If

        Try
            ' Changes the shared record list in place; records added by later steps are not
            ' covered.
            allOK = allOK And RecordPrep.LKAnalyzers.ModifyCalRecords(MonPlan, mInputOptions.FirstDateInQuarter, mEmissionsData.DailyTestSummaryData, mInputOptions.LKAnalyzerUsagePeriods)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0070", "Can't modify component IDs in calibration records to use like-kind (LK) component IDs.", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0070", ex.Message, New String() {ex.StackTrace})
            allOK = False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Reads raw calibration data from CeDAR again, separately from the records built in Step08,
    ''' runs each conflict check over it, and reports the conflicts. The two optional flags only
    ''' silence per-conflict messages; the counts and the result are the same either way.
    ''' </summary>
    Public Function Step10_CheckForConflictsInCalData(Optional raiseMsgsForSeriousConflicts As Boolean = True, Optional raiseMsgsForWarningConflicts As Boolean = True) As Boolean
        Dim allOK As Boolean = True

        If Not InputOptions.CedarSetupIsOK Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0939", "CeDAR DI has not been setup successfully. Cannot check for calibration conflicts.")
            Return False
        End If
        If MonPlan Is Nothing Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0940", "Monitoring plan has not been loaded. Cannot check for calibration conflicts.")
            Return False
        End If
        If mBreezeHourlyConfigRecords Is Nothing Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0941", "Breeze config has not been loaded. Cannot check for calibration conflicts.")
            Return False
        End If
        ' An empty raw dictionary also stops the step, because the online-status check compares
        ' calibrations against the hourly data.
        If (mRawHourlyData Is Nothing) OrElse (mRawHourlyData.Count = 0) Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0942", "Hourly data has not been loaded. Cannot check for calibration conflicts.")
            Return False
        End If

        ' Starts empty so the checks below always get a list, even when the version branch
        ' supplies nothing.
        Dim rawCalData As New List(Of IDailyQAData)
        Dim calConflicts As New CalConflictList
        Try
            ' C4 fills the list through an output argument, while C5 returns a new list.
            Select Case mInputOptions.CedarDI.COMVersion
                Case Common.CedarAxBridge.COMWrapperVersion.C4_Wrapped
                    allOK = allOK And CalData.GetRawCalTableDataForQuarter(rawCalData, MonPlan, mInputOptions.CedarDI, mBreezeHourlyConfigRecords, _
                                                                   mInputOptions.FirstDateInQuarter)
                Case Common.CedarAxBridge.COMWrapperVersion.C5_Wrapped
                    rawCalData = CalData.GetRawDailyQADataForQuarter(MonPlan, mInputOptions.CedarDI, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter)
                    ' A Nothing result from the C5 reader is replaced by an empty list so the
                    ' checks can still run, and the step is marked False.
                    If rawCalData Is Nothing Then
                        rawCalData = New List(Of IDailyQAData)
                        allOK = False
                    End If
                Case Else
                    allOK = False
            End Select

            '**Find conflicts
            allOK = allOK And CalibrationChecks.CIDCheck_Run(MonPlan, mInputOptions.LKAnalyzerUsagePeriods, rawCalData, calConflicts)
            ' VB's And evaluates both operands, so every check runs and adds its conflicts even
            ' after an earlier check returned False. AndAlso would skip the later checks.
            allOK = allOK And CalibrationChecks.DuplicateCheck_Run(rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.OnlineStatusCheck_Run(MonPlan, mInputOptions.FirstDateInQuarter, rawCalData, mRawHourlyData, calConflicts)
            allOK = allOK And CalibrationChecks.InstrumentSpanCheck_Run(MonPlan, rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.ReferenceGasCheck_Run(MonPlan, rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.GasLevelCheck_Run(MonPlan, rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.MeasuredResponseCheck_Run(rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.FailedCalibrationCheck_Run(MonPlan, rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.IncompleteCalibrationCheck_Run(rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.InjectionTimesCheck_Run(rawCalData, calConflicts)

            '**Find cylinder conflicts
            allOK = allOK And CalibrationChecks.CylinderIDCheck_Run(rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.CylinderVendorCheck_Run(rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.CylinderGasCodeCheck_Run(rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.CylinderExpirationCheck_Run(rawCalData, calConflicts)
            allOK = allOK And CalibrationChecks.CylinderDuplicateCheck_Run(rawCalData, calConflicts)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0943", "Can't check calibration records for conflicts.", New String() {ex.Message})
            allOK = False
        End Try

        'Raise info messages
        If calConflicts.Count = 0 Then
            ' With no conflicts only an information message is raised and the result reflects just
            ' the check runs.
            RaiseMessage(SeverityLevel.Information, "BEM-0944", "No conflicts found in raw calibration data.")
        Else
            Dim seriousConflictCount As Integer = 0
            Dim totalConflictCount As Integer = 0
            ' Severity Serious counts as serious and Warning as non-serious. Any other severity is
            ' neither counted nor reported.
            For Each conflict As OneCalConflict In calConflicts
                ' Serious conflicts count toward both totals, Warning conflicts only toward the
                ' total, and any other severity is neither counted nor shown.
                If conflict.Severity = CalConflictSeverity.Serious Then
                    seriousConflictCount += 1
                    totalConflictCount += 1

                    If raiseMsgsForSeriousConflicts Then
                        RaiseMessage(SeverityLevel.Error_, conflict.SourceLocation, String.Format("{0}:{1}  {2} [{3}]", conflict.TestSummary.CID, conflict.TestSummary.RecordTime, conflict.Desc, "BEM-0945"))
                    End If
                ElseIf conflict.Severity = CalConflictSeverity.Warning Then
                    totalConflictCount += 1
                    If raiseMsgsForWarningConflicts Then
                        RaiseMessage(SeverityLevel.Warning, conflict.SourceLocation, String.Format("{0}:{1}  {2} [{3}]", conflict.TestSummary.CID, conflict.TestSummary.RecordTime, conflict.Desc, "BEM-0946"))
                    End If
                End If
            Next

            ' The summary message is built from the counts and is raised whatever the flags say.
            Dim rptMsg As String
            ' Only serious conflicts fail the step. For example, 3 serious and 2 warnings give
            ' "Found 5 conflicts ..., including 3 serious conflicts." and False, while 2 warnings
            ' alone give "Found 2 conflicts ..." and no change to the result.
            If seriousConflictCount = 0 Then
                rptMsg = String.Format("Found {0} conflicts in raw calibration data.", totalConflictCount)
            Else
                rptMsg = String.Format("Found {0} conflicts in raw calibration data, including {1} serious conflicts.", totalConflictCount, seriousConflictCount)
                allOK = False
            End If
            RaiseMessage(SeverityLevel.Information, UserDisplayLevel.DetailedErrorsOnly, "BEM-0947", rptMsg)
        End If

        Return allOK
    End Function

    ''' <summary>
    ''' Works out each hour's calibration status from the daily test summaries created in Step08 and
    ''' the raw hourly data, so both steps must run first.
    ''' </summary>
    Public Function Step11_DetermineHourlyCalStatus() As Boolean
        Dim allOK As Boolean = True

        If MonPlan Is Nothing Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0873", "Monitoring plan has not been loaded. Cannot determine hourly calibration status.")
            Return False
        End If
        If mBreezeHourlyConfigRecords Is Nothing Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0874", String.Format("{0} configuration has not been loaded. Cannot determine hourly calibration status.", My.Application.Info.ProductName))
            Return False
        End If
        If (mRawHourlyData Is Nothing) Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0875", "Raw hourly data has not been loaded. Cannot determine hourly calibration status.")
            Return False
        End If

        Try
            ' The helper receives the record list from mEmissionsData, so records added or changed
            ' by Step08 and Step09 are the ones it uses.
            allOK = allOK And CalData.GetHourlyCalStatusDataForQuarter(MonPlan, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, _
                                                                       mEmissionsData.DailyTestSummaryData, mRawHourlyData)
            ' A False result from the helper is reported here as BEM-0876.
            If Not allOK Then RaiseMessage(SeverityLevel.Error_, "BEM-0876", "Cannot determine hourly calibration status.")
        Catch ex As Exception
            ' An exception is only logged; allOK keeps its value, so the step can still return
            ' True.
            RaiseMessage(SeverityLevel.Critical, "BEM-0877", "Can't determine hourly calibration status due to error.", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0878", ex.Message, New String() {ex.StackTrace})
            'Don't raise error if we can't determine cal status.
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Runs the hourly conflict checks over the raw data, adding them to mConflicts, and reports
    ''' them. Serious conflicts fail the step, while offline and online warnings are only counted.
    ''' </summary>
    Public Function Step12_CheckForConflictsInRawHourlyData(Optional raiseMsgsForSeriousConflicts As Boolean = True, Optional raiseMsgsForWarningConflicts As Boolean = True) As Boolean
        Dim allOK As Boolean = True

        If MonPlan Is Nothing Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0054", "Monitoring plan has not been loaded. Cannot check for conflicts.")
            Return False
        End If
        If mBreezeHourlyConfigRecords Is Nothing Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0055", String.Format("{0} configuration has not been loaded. Cannot check for conflicts.", My.Application.Info.ProductName))
            Return False
        End If
        If (mRawHourlyData Is Nothing) Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0056", "Raw hourly data has not been loaded. Cannot check for conflicts.")
            Return False
        End If

        Try
            ' Besides the raw data, the checks receive the unit folder, LK analyzer periods and
            ' import override periods from the options.
            allOK = allOK And ConflictChecksMain.FindHourlyConflicts(mInputOptions.CedarDI, MonPlan, mBreezeHourlyConfigRecords, mRawHourlyData, mInputOptions.BreezeUnitFolder, _
                                                                     mInputOptions.LKAnalyzerUsagePeriods, mInputOptions.DataImportOverridePeriods, mConflicts)
            If Not allOK Then
                RaiseMessage(SeverityLevel.Error_, "BEM-0057", "Conflict checks failed to run properly. Undetected conflicts may exist.")
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0058", "Can't check for conflicts due to error.", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0058", ex.Message, New String() {ex.StackTrace})
            ' Clearing the collection after an exception makes the step return False below without
            ' reporting conflicts.
            mConflicts = Nothing
        End Try

        If mConflicts Is Nothing Then Return False

        ' With no conflicts the result is whatever the check run returned, which may still be
        ' False.
        If mConflicts.Count = 0 Then
            RaiseMessage(SeverityLevel.Information, "BEM-0059", "No conflicts found in raw hourly data.")
            Return allOK
        End If

        Dim seriousConflictCount As Integer = 0
        Dim totalConflictCount As Integer = 0
        ' Serious conflicts are errors, while offline and online warnings are both reported as
        ' warnings. Other severities are ignored.
        For Each conflict As OneConflict In mConflicts
            ' A serious conflict counts toward both totals; the message shows the conflict's
            ' timestamp left-aligned in 13 characters, then its description and code.
            If conflict.Severity = ConflictSeverity.Serious Then
                seriousConflictCount += 1
                totalConflictCount += 1

                If raiseMsgsForSeriousConflicts Then
                    RaiseMessage(SeverityLevel.Error_, conflict.SourceLocation, String.Format("{0,-13}  {1} [{2}]", conflict.TStampString(), conflict.Desc, "BEM-0060"))
                End If
            ElseIf (conflict.Severity = ConflictSeverity.OfflineWarning) OrElse (conflict.Severity = ConflictSeverity.OnlineWarning) Then
                ' Offline and online warnings count the same way and are raised as Warning
                ' severity.
                totalConflictCount += 1
                If raiseMsgsForWarningConflicts Then
                    RaiseMessage(SeverityLevel.Warning, conflict.SourceLocation, String.Format("{0,-13}  {1} [{2}]", conflict.TStampString(), conflict.Desc, "BEM-0061"))
                End If
            End If
        Next

        Dim rptMsg As String
        ' As in Step10, the summary is always raised, and only a serious conflict makes the step
        ' return False.
        If seriousConflictCount = 0 Then
            rptMsg = String.Format("Found {0} conflicts in raw hourly data.", totalConflictCount)
        Else
            rptMsg = String.Format("Found {0} conflicts in raw hourly data, including {1} serious conflicts.", totalConflictCount, seriousConflictCount)
            allOK = False
        End If
        RaiseMessage(SeverityLevel.Information, UserDisplayLevel.DetailedErrorsOnly, "BEM-0062", rptMsg)

        Return allOK
    End Function

    ''' <summary>
    ''' Prepares unit operating time first, which also sets mIsOperatingQuarter, then load, load
    ''' bins and MATS values into mReportHourlyData. A non-operating quarter stops after operating
    ''' time.
    ''' </summary>
    Public Function Step13_PrepareHourlyUnitData() As Boolean
        Dim allOK As Boolean = True
        ' Names the sub-step for the error details; the operating-time call runs before any name
        ' is set.
        Dim stepName As String = Nothing

        Try
            ' mIsOperatingQuarter is passed by reference and set here; it decides whether this and
            ' later steps do their full work.
            allOK = allOK And DataPrep.UnitOpTime.PrepareData(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, mIsOperatingQuarter)
            ' Without operating hours there is nothing to prepare, so the step returns the
            ' operating-time result with only an information message.
            If Not mIsOperatingQuarter Then
                RaiseMessage(SeverityLevel.Information, "BEM-0243", "Unit(s) did not operate during the quarter.")
                Return allOK
            End If

            stepName = "UnitLoad"
            allOK = allOK And DataPrep.UnitLoad.PrepareData(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "UnitOpBins"
            allOK = allOK And DataPrep.UnitLoadBins.PrepareData(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "MATSLoad"
            allOK = allOK And DataPrep.UnitMATSLoad.PrepareData(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "MATSOpCode"
            allOK = allOK And DataPrep.UnitMATSSUSDFlag.PrepareData(mInputOptions.CedarDI, MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0244", "Can't prepare hourly unit operating time data.", New String() {ex.Message, "Step=" & stepName})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0245", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' The first Appendix D pass: gas and oil step 1 work from raw to report data, then unit fuel
    ''' codes are prepared. The history-based step 2 waits for Step15.
    ''' </summary>
    Public Function Step14_PrepareHourlyData_AppendixD() As Boolean
        Dim allOK As Boolean = True
        Dim stepName As String = Nothing

        Try
            stepName = "AppendixDGas.PrepareDataStep1"
            ' Gas and oil step 1 may add entries to mAutoSubmissionComments, which Step32 turns
            ' into the submission comment.
            allOK = allOK And DataPrep.AppendixDGas.PrepareDataStep1(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, mAutoSubmissionComments)

            stepName = "AppendixDOil.PrepareDataStep1"
            allOK = allOK And DataPrep.AppendixDOil.PrepareDataStep1(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, mAutoSubmissionComments)

            stepName = "AppendixDUnit.PrepareUnitFuelTypeData"
            ' Fuel codes use the configuration records and report data but not the raw data.
            allOK = allOK And DataPrep.AppendixDUnit.PrepareFuelCodeData(MonPlan, mInputOptions.FirstDateInQuarter, Me.BreezeHourlyConfigRecords, mReportHourlyData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0063", "Can't prepare hourly Appendix D data.", New String() {ex.Message, "Step=" & stepName})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0063", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Loads three years of history plus the current quarter into mHistoryData for the Appendix D
    ''' pass in Step16. A non-operating quarter skips the load with an error message but still
    ''' returns True.
    ''' </summary>
    Public Function Step15_Load3YearsHistoryData_AppendixD() As Boolean
        Dim allOK As Boolean = True

        Try
            If Not mIsOperatingQuarter Then
                RaiseMessage(SeverityLevel.Error_, "BEM-0246", "Didn't load any history data because the unit(s) did not operate this quarter.")
            Else
                ' The three trailing flags select which history group is loaded; this call passes
                ' True, False, False, while Step18 and Step20 pass the other two single-True
                ' patterns.
                allOK = allOK And DataPrep.DataSubstLoader.Load3YearsDataAndCurrentQuarterData(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, _
                                                                                               mHistoryData, True, False, False)
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0247", "Can't load history data (necessary for percent availability and missing data substitution).", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0247", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' The second Appendix D pass: gas and oil step 2 use the history loaded in Step15, step 3
    ''' follows, then unit heat input, F factors and SO2 mass rate are computed into
    ''' mReportHourlyData.
    ''' </summary>
    Public Function Step16_PrepareHourlyData_AppendixD() As Boolean
        Dim allOK As Boolean = True
        Dim stepName As String = Nothing

        Try
            stepName = "AppendixDGas.PrepareDataStep2"
            ' Gas step 2 needs no raw data; oil step 2 takes it through the RawHourlyData
            ' property, which returns the same dictionary.
            allOK = allOK And DataPrep.AppendixDGas.PrepareDataStep2(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mHistoryData)
            stepName = "AppendixDOil.PrepareDataStep2"
            allOK = allOK And DataPrep.AppendixDOil.PrepareDataStep2(MonPlan, mInputOptions.FirstDateInQuarter, Me.RawHourlyData, mReportHourlyData, mHistoryData)

            stepName = "AppendixDGas.PrepareDataStep3"
            ' Step 3 for gas and oil runs only after both step 2 calls, and the unit calculations
            ' follow after that.
            allOK = allOK And DataPrep.AppendixDGas.PrepareDataStep3(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)
            stepName = "AppendixDOil.PrepareDataStep3"
            allOK = allOK And DataPrep.AppendixDOil.PrepareDataStep3(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "AppendixDUnit.PrepareHIRateAndTotal"
            ' Heat input rate and total come before the F factors and SO2 mass rate. All of these
            ' share the same report dictionary, so later calls can read what earlier ones stored.
            allOK = allOK And DataPrep.AppendixDUnit.PrepareHIRateAndTotal(MonPlan, mInputOptions.FirstDateInQuarter, Me.BreezeHourlyConfigRecords, mReportHourlyData, mRawHourlyData)
            stepName = "AppendixDUnit.PrepareFdFactorFromFuel"
            allOK = allOK And DataPrep.AppendixDUnit.PrepareFdFactorFromFuel(MonPlan, Me.BreezeHourlyConfigRecords, mReportHourlyData, mRawHourlyData)
            stepName = "AppendixDUnit.PrepareFcFactorFromFuel"
            allOK = allOK And DataPrep.AppendixDUnit.PrepareFcFactorFromFuel(MonPlan, Me.BreezeHourlyConfigRecords, mReportHourlyData, mRawHourlyData)
            stepName = "AppendixDUnit.PrepareSO2MassRate"
            allOK = allOK And DataPrep.AppendixDUnit.PrepareSO2MassRate(MonPlan, mInputOptions.FirstDateInQuarter, Me.BreezeHourlyConfigRecords, mReportHourlyData)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0064", "Can't prepare hourly data.", New String() {ex.Message, "Step=" & stepName})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0064", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' The first CEM pass, run before any CEM history is loaded: concentrations, O2, moisture, CO2,
    ''' stack flow, unit F factors and a first NOx rate are prepared from raw into report data.
    ''' </summary>
    Public Function Step17_PrepareHourlyData_CEM() As Boolean
        Dim allOK As Boolean = True
        Dim stepName As String = Nothing

        Try
            stepName = "SO2Conc.PrepareData1"
            allOK = allOK And DataPrep.SO2Conc.PrepareData1(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "NOxConc.PrepareData1"
            allOK = allOK And DataPrep.NOxConc.PrepareData1(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "O2.PrepareData1"
            allOK = allOK And DataPrep.O2.PrepareData1(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "Moisture.PrepareData1"
            allOK = allOK And DataPrep.Moisture.PrepareData1(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "CO2Conc.PrepareData1"
            allOK = allOK And DataPrep.CO2Conc.PrepareData1(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "Flow.PrepareData1"
            ' The two unit F-factor calls run under the flow step name, so an exception from them
            ' is reported as Flow.PrepareData1.
            allOK = allOK And DataPrep.StackFlow.PrepareData1(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)
            allOK = allOK And DataPrep.UnitFFactors.PrepareFcFactor(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)
            allOK = allOK And DataPrep.UnitFFactors.PrepareFdFactor(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "NOxRate.PrepareData1"
            allOK = allOK And DataPrep.NOxRate.PrepareData1(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0367", "Can't prepare hourly CEM data.", New String() {ex.Message, "Step=" & stepName})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0367", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Loads the second history group (False, True, False) for the CEM pass in Step19. It has the
    ''' same non-operating behaviour as Step15: an error message but True.
    ''' </summary>
    Public Function Step18_Load3YearsHistoryData_CEM() As Boolean
        Dim allOK As Boolean = True

        Try
            If Not mIsOperatingQuarter Then
                RaiseMessage(SeverityLevel.Error_, "BEM-0337", "Didn't load any history data because the unit(s) did not operate this quarter.")
            Else
                ' The result replaces nothing in mHistoryData's reference; the same history object
                ' gathers each group loaded by Steps 15, 18 and 20.
                allOK = allOK And DataPrep.DataSubstLoader.Load3YearsDataAndCurrentQuarterData(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, _
                                                                                               mHistoryData, False, True, False)
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0338a", "Can't load history data (necessary for percent availability and missing data substitution).", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0338", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' The second CEM pass uses the history from Step18: SO2 and NOx concentration, O2, moisture,
    ''' and the A part of the CO2 step 2.
    ''' </summary>
    Public Function Step19_PrepareHourlyData_CEM() As Boolean
        Dim allOK As Boolean = True
        Dim stepName As String = Nothing

        Try
            stepName = "SO2Conc.PrepareData2"
            ' Each call receives mHistoryData; O2 and moisture work only on report data plus
            ' history, without the raw dictionary.
            allOK = allOK And DataPrep.SO2Conc.PrepareData2(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, mHistoryData)
            stepName = "NOxConc.PrepareData2"
            allOK = allOK And DataPrep.NOxConc.PrepareData2(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, mHistoryData)
            stepName = "O2.PrepareData"
            allOK = allOK And DataPrep.O2.PrepareData2(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mHistoryData)
            stepName = "Moisture.PrepareData2"
            allOK = allOK And DataPrep.Moisture.PrepareData2(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mHistoryData)
            stepName = "CO2Conc.PrepareData2A"
            allOK = allOK And DataPrep.CO2Conc.PrepareData2A(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, mHistoryData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0368", "Can't prepare hourly CEM data.", New String() {ex.Message, "Step=" & stepName})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0368", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Loads the third history group (False, False, True) for Step21. A non-operating quarter again
    ''' gives an error message and True.
    ''' </summary>
    Public Function Step20_Load3YearsHistoryData_CEM() As Boolean
        Dim allOK As Boolean = True

        Try
            If Not mIsOperatingQuarter Then
                RaiseMessage(SeverityLevel.Error_, "BEM-0972", "Didn't load any history data because the unit(s) did not operate this quarter.")
            Else
                allOK = allOK And DataPrep.DataSubstLoader.Load3YearsDataAndCurrentQuarterData(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, _
                                                                                               mHistoryData, False, False, True)
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0973", "Can't load history data (necessary for percent availability and missing data substitution).", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0974", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' The last CEM pass, after the third history load: CO2 2B, flow, heat input from CEM, SO2
    ''' mass, NOx rate, O2 and CO2 final passes, NOx rate AE, NOx and CO2 mass, then MATS SO2.
    ''' </summary>
    Public Function Step21_PrepareHourlyData_CEM() As Boolean
        Dim allOK As Boolean = True
        Dim stepName As String = Nothing

        Try
            stepName = "CO2Conc.PrepareData2B"
            ' CO2 2B and flow step 2 use the history loaded in Step20; later calls in this method
            ' only read data already in the dictionaries.
            allOK = allOK And DataPrep.CO2Conc.PrepareData2B(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mHistoryData)

            stepName = "Flow.PrepareData2"
            allOK = allOK And DataPrep.StackFlow.PrepareData2(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mHistoryData)

            stepName = "UnitHIRateFromCEM.PrepareData"
            allOK = allOK And DataPrep.UnitHIRateFromCEM.PrepareData(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)

            stepName = "SO2Mass.PrepareData"
            allOK = allOK And DataPrep.SO2Mass.PrepareData(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)
            stepName = "NOxRate.PrepareData2"
            allOK = allOK And DataPrep.NOxRate.PrepareData2(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, mHistoryData)

            stepName = "O2.PrepareData3"
            allOK = allOK And DataPrep.O2.PrepareData3(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData)

            stepName = "CO2Conc.PrepareData3"
            allOK = allOK And DataPrep.CO2Conc.PrepareData3(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData)

            stepName = "NOxRateAE.PrepareData"
            ' NOx rate AE also receives the QA certification files found in the official data
            ' folder parsed in Step03.
            allOK = allOK And DataPrep.NOxRateAE.PrepareData(MonPlan, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData, _
                                                             mHistoryData.Loader.Folder.QACertFiles)

            stepName = "NOxMass.PrepareData"
            allOK = allOK And DataPrep.NOxMass.PrepareData(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData)

            stepName = "CO2Mass.PrepareData"
            allOK = allOK And DataPrep.CO2Mass.PrepareData(MonPlan, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, mReportHourlyData)

            stepName = "MATSSO2.PrepareData"
            allOK = allOK And DataPrep.SO2MATS.PrepareData(MonPlan, mInputOptions.FirstDateInQuarter, mRawHourlyData, mReportHourlyData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0975", "Can't prepare hourly CEM data.", New String() {ex.Message, "Step=" & stepName})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0976", ex.Message, New String() {ex.StackTrace})
            Return False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Creates the hourly operating records and then attaches each kind of monitor, derived and
    ''' MATS derived value to them, all inside mEmissionsData.HourlyOperatingData.
    ''' </summary>
    Public Function Step22_CreateHourlyRecords() As Boolean
        Dim allOK As Boolean = True
        Dim stepName As String = Nothing

        Try
            'Create basic records and then add other records
            stepName = "HourlyOperatingData"
            Dim hourlyOpData As New List(Of HourlyOperatingData)
            ' The operating records are built in a local list and appended, so the record calls
            ' below find them in mEmissionsData.
            allOK = allOK And RecordPrep.HourlyOperatingData.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, hourlyOpData)
            mEmissionsData.HourlyOperatingData.AddRange(hourlyOpData)
            ' In a non-operating quarter only the operating records are kept; the value records
            ' are skipped.
            If Not mIsOperatingQuarter Then
                Return allOK
            End If

            stepName = "HourlyFuelFlowData and HourlyParameterFuelFlowData"
            ' Each later call receives the shared HourlyOperatingData list and adds its records to
            ' the matching hours, so they all need this first call.
            allOK = allOK And RecordPrep.HourlyFuelFlowData.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "MonitorHourlyValue - SO2 ppm"
            allOK = allOK And RecordPrep.MHVSO2Conc.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "MonitorHourlyValue - Stack flow"
            allOK = allOK And RecordPrep.MHVStackFlow.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "MonitorHourlyValue - NOx ppm"
            allOK = allOK And RecordPrep.MHVNOxConc.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "MonitorHourlyValue - CO2 concentration"
            allOK = allOK And RecordPrep.MHVCO2Conc.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "MonitorHourlyValue - O2"
            allOK = allOK And RecordPrep.MHVO2Conc.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "MonitorHourlyValue - Moisture"
            allOK = allOK And RecordPrep.MHVMoisture.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "DerivedHourlyValue - CO2 concentration (from O2)"
            allOK = allOK And RecordPrep.DHVCO2Conc.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "DerivedHourlyValue - CO2 mass rate"
            allOK = allOK And RecordPrep.DHVCO2Mass.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "DerivedHourlyValue - heat input"
            allOK = allOK And RecordPrep.DHVHI.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "DerivedHourlyValue - NOx mass rate"
            allOK = allOK And RecordPrep.DHVNOxMass.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "DerivedHourlyValue - NOx emission rate"
            allOK = allOK And RecordPrep.DHVNOxRate.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "DerivedHourlyValue - Moisture"
            allOK = allOK And RecordPrep.DHVMoisture.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "DerivedHourlyValue - SO2 mass rate"
            allOK = allOK And RecordPrep.DHVSO2Mass.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)

            stepName = "MATSDerivedHourlyValue - MATS SO2"
            allOK = allOK And RecordPrep.MATSDHVSO2.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mReportHourlyData, mEmissionsData.HourlyOperatingData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0248", "Can't prepare hourly records.", New String() {ex.Message, "Step=" & stepName})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0248", ex.StackTrace, New String() {ex.Message})
            allOK = False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Loads the previous quarter's summary data into mHistoryData for the summary records built in
    ''' Step24.
    ''' </summary>
    Public Function Step23_LoadPriorSummaryData() As Boolean
        Dim allOK As Boolean = True

        If MonPlan Is Nothing Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0638", "Monitoring plan has not been loaded. Cannot load summary data for previous quarter.")
            Return False
        End If

        Try
            ' The loader works from the quarter's first date and the monitoring plan; its result
            ' is the step result.
            allOK = allOK And RecordPrep.SummaryValues.PriorQuarterLoader.LoadSummaryData(MonPlan, mInputOptions.FirstDateInQuarter, mHistoryData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0639", "Can't modify component IDs for hourly data to use like-kind (LK) component IDs.", New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0640", ex.Message, New String() {ex.StackTrace})
            allOK = False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Creates summary records for CO2 mass, heat input, NOx mass, NOx rate, operating time and SO2
    ''' mass in mEmissionsData, using the history from Step23.
    ''' </summary>
    Public Function Step24_CreateSummaryRecords() As Boolean
        Dim allOK As Boolean = True
        Dim stepName As String = Nothing

        Try
            stepName = "CO2 mass summary values"
            ' Each call gets mHistoryData, the report data and mEmissionsData; an exception stops
            ' the remaining summaries and names the failed one.
            allOK = allOK And RecordPrep.SummaryValues.CO2Mass.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mHistoryData, mReportHourlyData, mEmissionsData)
            stepName = "Heat input summary values"
            allOK = allOK And RecordPrep.SummaryValues.HeatInput.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mHistoryData, mReportHourlyData, mEmissionsData)
            stepName = "NOx mass summary values"
            allOK = allOK And RecordPrep.SummaryValues.NOxMass.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mHistoryData, mReportHourlyData, mEmissionsData)
            stepName = "NOx rate summary values"
            ' The NOx rate summary is the only one built without the hourly report dictionary.
            allOK = allOK And RecordPrep.SummaryValues.NOxRate.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mHistoryData, mEmissionsData)
            stepName = "Op time summary values"
            allOK = allOK And RecordPrep.SummaryValues.OpTime.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mHistoryData, mReportHourlyData, mEmissionsData)
            stepName = "SO2 mass summary values"
            allOK = allOK And RecordPrep.SummaryValues.SO2Mass.CreateRecords(MonPlan, mInputOptions.FirstDateInQuarter, mHistoryData, mReportHourlyData, mEmissionsData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0326", "Can't prepare summary records.", New String() {ex.Message, "Step=" & stepName})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0326", ex.StackTrace, New String() {ex.Message})
            allOK = False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Replaces the submission comment with the user's text followed by a block of automatic
    ''' comments when there are any. It always returns True.
    ''' </summary>
    Public Function Step32_CreateSubmissionComment() As Boolean
        Dim allOK As Boolean = True

        Dim sb As New System.Text.StringBuilder
        ' AppendLine always adds a line terminator, so the builder is never empty after this line,
        ' even when the user comment is empty.
        sb.AppendLine(mInputOptions.SubmissionComment)

        If (mAutoSubmissionComments IsNot Nothing) AndAlso (mAutoSubmissionComments.Count > 0) Then
            ' Because of that terminator the length test is true here, so a blank line always
            ' separates the user text from the block.
            If sb.Length > 0 Then sb.AppendLine()
            sb.AppendLine("===================================================")
            sb.AppendLine("The following comments were generated automatically")

            ' Each automatic comment is preceded by a blank line. For example, user text X with
            ' comments A and B gives X, blank, rule, heading, blank, A, blank, B, rule.
            For Each lastComment As String In mAutoSubmissionComments
                sb.AppendLine()
                sb.AppendLine(lastComment)
            Next

            sb.AppendLine("===================================================")
        End If

        ' This overwrites the comment copied in Step04.
        mEmissionsData.SubmissionComment = sb.ToString

        Return allOK
    End Function


    ''' <summary>
    ''' Handles TTTT: if configured, prepares hourly and monthly data for the quarter, copies the
    ''' months to the XML, adds them to a history dictionary, loads earlier months, and computes
    ''' 12-month compliance and, in a fourth quarter, Q4 data.
    ''' </summary>
    Public Function Step33_PrepareSubpartTTTT() As Boolean
        Dim allOK As Boolean = True
        Dim stepName As String = Nothing

        Try
            'Get monthly data for current quarter. Note that they might be needed for next quarter.
            Dim isTTTTConfigured As Boolean = False
            ' The configured flag is an output argument; when it stays False the method returns
            ' early and both monthly dictionaries stay Nothing.
            allOK = allOK And DataPrep.SubpartTTTT.DetermineWhetherSubpartTTTTIsConfigured(MonPlan, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, isTTTTConfigured)
            If Not isTTTTConfigured Then
                RaiseMessage(SeverityLevel.Information, "BEM-1109", "Subpart TTTT is not configured.")
                Return allOK
            End If

            ' New dictionaries each time this step runs, so a second call does not mix months from
            ' a first one.
            mCustomMonthlyTTTTData_CurrentQtr = New MonthlyDictionary(Of LantarelNSPS4TMonthlyData)
            mCustomMonthlyTTTTData_History = New MonthlyDictionary(Of LantarelNSPS4TMonthlyData)

            stepName = "SubpartTTTT.PrepareHourlyData"
            allOK = allOK And DataPrep.SubpartTTTT.PrepareHourlyData(MonPlan, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, _
                            mReportHourlyData)
            stepName = "SubpartTTTT.PrepareMonthlyData"
            allOK = allOK And DataPrep.SubpartTTTT.PrepareMonthlyData(MonPlan, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, _
                            mReportHourlyData, mCustomMonthlyTTTTData_CurrentQtr)

            'Copy current quarter TTTT data to the XML file.
            stepName = "SubpartTTTT.CopyMonthlyDataToEmissionsData"
            allOK = allOK And DataPrep.SubpartTTTT.CopyMonthlyDataToEmissionsData(mCustomMonthlyTTTTData_CurrentQtr, mEmissionsData)

            'Copy current quarter data to history dictionary. It will be used to prepare data in next quarter's submittal.
            stepName = "SubpartTTTT.CopyCurrentQuarterMonthlyDataToHistory"
            ' The current quarter's months go into history under their USPID and month start so
            ' the 12-month computation sees them with the earlier months. Months without a first
            ' date are left out.
            For Each monthlyData In mCustomMonthlyTTTTData_CurrentQtr.Values
                If monthlyData.FirstDateOfMonth_.HasValue Then
                    mCustomMonthlyTTTTData_History.Add(monthlyData.USPID, monthlyData.FirstDateOfMonth_.Value, monthlyData)
                End If
            Next

            'Get monthly data for earlier data needed for 12 month compliance period.
            stepName = "SubpartTTTT.LoadHistoryData"
            ' Earlier months are loaded from mHistoryData into the history dictionary; the
            ' current-quarter dictionary is also passed in.
            allOK = allOK And DataPrep.SubpartTTTT.LoadHistoryMonthlyData(MonPlan, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, _
                            mHistoryData, mCustomMonthlyTTTTData_CurrentQtr, mCustomMonthlyTTTTData_History)

            'Calculate 12 month compliance period.
            stepName = "SubpartTTTT.Prepare12MonthComplianceData"
            allOK = allOK And DataPrep.SubpartTTTT.Prepare12MonthComplianceData(MonPlan, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, _
                            mCustomMonthlyTTTTData_History, mEmissionsData)

            'Calculate 4th quarter sums
            stepName = "SubpartTTTT.PrepareQ4Data"
            ' Only a quarter starting in month 10 gets Q4 sums, which use the options' TTTT units
            ' and mHistoryData.
            If (mInputOptions.FirstDateInQuarter.Month = 10) Then
                allOK = allOK And DataPrep.SubpartTTTT.PrepareQ4Data(MonPlan, mBreezeHourlyConfigRecords, mInputOptions.FirstDateInQuarter, _
                                mInputOptions.SubpartTTTTUnits, mCustomMonthlyTTTTData_History, mEmissionsData, mHistoryData)
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-1110", "Can't prepare Subpart TTTT data.", New String() {ex.Message, "Step=" & stepName})
            RaiseMessage(SeverityLevel.Debug_, "BEM-1111", ex.Message, New String() {ex.StackTrace})
            allOK = False
        End Try

        Return allOK
    End Function

    Public Function Step34_CheckForDatesNotInQuarter() As Boolean
        Dim allOK As Boolean

        Return allOK
    End Function

    ''' <summary>
    ''' Counts LK analyzer usage hours over the year from mHistoryData and the records in
    ''' mEmissionsData, so it belongs after the hourly records exist.
    ''' </summary>
    Public Function Step35_CheckCumulativeAnnualLKHours() As Boolean
        Dim allOK As Boolean = True

        Try
            allOK = allOK And RecordCheck.LKAnalyzer.CheckFor720HoursOfLKUsage(MonPlan, mInputOptions.FirstDateInQuarter, mHistoryData, mEmissionsData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0932", "Can't check cumulative annual LK analyzer usage hours.", New String() {ex.Message})
            allOK = False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Compares hourly values in mEmissionsData against the monitoring plan's maximums; the check
    ''' raises its own messages.
    ''' </summary>
    Public Function Step36_CheckHourlyValuesAgainstMPMax() As Boolean
        Dim allOK As Boolean = True

        Try
            allOK = allOK And RecordCheck.General.CheckValuesAgainstMP(MonPlan, mEmissionsData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0912", "Can't check hourly values against the monitor plan max values.", New String() {ex.Message})
            allOK = False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Both MODC checks run, since And evaluates both calls even when the first returns False.
    ''' </summary>
    Public Function Step37_CheckHourlyMODCs() As Boolean
        Dim allOK As Boolean = True

        Try
            allOK = allOK And RecordCheck.General.CheckForMODC19(MonPlan, mEmissionsData)
            allOK = allOK And RecordCheck.General.CheckForMODC20(MonPlan, mEmissionsData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0914", "Can't check hourly MODCs.", New String() {ex.Message})
            allOK = False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Checks the enumerated values in mEmissionsData; it belongs after all records are added,
    ''' before writing.
    ''' </summary>
    Public Function Step38_CheckEnumeratedValues() As Boolean
        Dim allOk As Boolean = True
        Dim stepName As String = Nothing

        Try
            stepName = "Checking enumerated values"
            allOk = allOk And RecordCheck.General.AreEnumValuesOK(mEmissionsData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0327", "Can't check enumerated values.", New String() {ex.Message, "Step=" & stepName})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0327", ex.StackTrace, New String() {ex.Message})
            allOk = False
        End Try

        Return allOk
    End Function

    ''' <summary>
    ''' Writes mEmissionsData to the named XML file with the given comment. It refuses an existing
    ''' file rather than overwriting.
    ''' </summary>
    Public Function Step39_WriteRecordsToXMLFile(ByVal filename As String, ByVal xmlComment As String) As Boolean
        Dim allOK As Boolean = True

        ' An existing file stops the write before any wrapper is created.
        If System.IO.File.Exists(filename) Then
            RaiseMessage(SeverityLevel.Error_, "BEM-0072", String.Format("Can't write emissions data to file. ""{0}"" already exists.", filename))
            Return False
        End If

        Try
            Dim writer As EmissionsWrapper = New EmissionsWrapper(mEmissionsData)
            ' The result is the wrapper's own write result.
            allOK = writer.WriteToFile(filename, xmlComment)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0073", String.Format("Can't write emissions data to file '{0}'.", filename), New String() {ex.Message})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0073", ex.Message, New String() {ex.StackTrace})
            allOK = False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Each file is optional: an empty or Nothing name skips it. An existing file
    ''' raises an error and sets the result to False, but the remaining files are still written. The
    ''' "online only" variants write just the keys selected by the two helpers below.
    ''' </summary>
    Public Function Step40_WriteDPAsToCSVFile(ByVal csvFilename_RawData As String, ByVal csvFilename_RawDataOnlineOnly As String, ByVal csvFilename_ResultData As String, ByVal csvFilename_ResultDataOnlineOnly As String, ByVal csvFilename_HistoryData As String, ByVal csvFilename_HistoryDataOnlineOnly As String, ByVal csvFilename_TTTTMonthlyData As String) As Boolean
        Dim allOK As Boolean = True

        ' One try block covers every file, so an exception while writing one file skips all the
        ' files after it.
        Try
            If (Not String.IsNullOrEmpty(csvFilename_RawData)) AndAlso (RawHourlyData IsNot Nothing) Then
                If System.IO.File.Exists(csvFilename_RawData) Then
                    RaiseMessage(SeverityLevel.Error_, "BEM-0879", String.Format("Can't write raw DPA data to file. ""{0}"" already exists.", csvFilename_RawData))
                    allOK = False
                Else
                    allOK = allOK And RawHourlyData.WriteToCSV(csvFilename_RawData)
                End If
            End If

            If (Not String.IsNullOrEmpty(csvFilename_RawDataOnlineOnly)) AndAlso (RawHourlyData IsNot Nothing) Then
                If System.IO.File.Exists(csvFilename_RawDataOnlineOnly) Then
                    RaiseMessage(SeverityLevel.Error_, "BEM-1230", String.Format("Can't write raw DPA data to file. ""{0}"" already exists.", csvFilename_RawDataOnlineOnly))
                    allOK = False
                Else
                    ' The online-only raw file contains only the keys selected by
                    ' GetKeysForOnlineIndicatorDPAs1 after removing the "raw:" prefix.
                    allOK = allOK And RawHourlyData.WriteToCSV(csvFilename_RawDataOnlineOnly, GetKeysForOnlineIndicatorDPAs1(RawHourlyData, "raw:"))
                End If
            End If

            If (Not String.IsNullOrEmpty(csvFilename_ResultData)) AndAlso (ReportHourlyData IsNot Nothing) Then
                If System.IO.File.Exists(csvFilename_ResultData) Then
                    RaiseMessage(SeverityLevel.Error_, "BEM-0880", String.Format("Can't write result DPA data to file. ""{0}"" already exists.", csvFilename_ResultData))
                    allOK = False
                Else
                    allOK = allOK And ReportHourlyData.WriteToCSV(csvFilename_ResultData)
                End If
            End If

            If (Not String.IsNullOrEmpty(csvFilename_ResultDataOnlineOnly)) AndAlso (ReportHourlyData IsNot Nothing) Then
                If System.IO.File.Exists(csvFilename_ResultDataOnlineOnly) Then
                    RaiseMessage(SeverityLevel.Error_, "BEM-1231", String.Format("Can't write result DPA data to file. ""{0}"" already exists.", csvFilename_ResultDataOnlineOnly))
                    allOK = False
                Else
                    ' The report variant strips "rpt:" before parsing each key's item name.
                    allOK = allOK And ReportHourlyData.WriteToCSV(csvFilename_ResultDataOnlineOnly, GetKeysForOnlineIndicatorDPAs1(ReportHourlyData, "rpt:"))
                End If
            End If

            If (Not String.IsNullOrEmpty(csvFilename_HistoryData)) AndAlso (HistoryData IsNot Nothing) AndAlso (HistoryData.DPAHistoryHourlyData IsNot Nothing) Then
                If System.IO.File.Exists(csvFilename_HistoryData) Then
                    RaiseMessage(SeverityLevel.Error_, "BEM-0881", String.Format("Can't write history DPA data to file. ""{0}"" already exists.", csvFilename_HistoryData))
                    allOK = False
                Else
                    allOK = allOK And HistoryData.DPAHistoryHourlyData.WriteToCSV(csvFilename_HistoryData)
                End If
            End If

            If (Not String.IsNullOrEmpty(csvFilename_HistoryDataOnlineOnly)) AndAlso (HistoryData IsNot Nothing) AndAlso (HistoryData.DPAHistoryHourlyData IsNot Nothing) Then
                If System.IO.File.Exists(csvFilename_HistoryDataOnlineOnly) Then
                    RaiseMessage(SeverityLevel.Error_, "BEM-1232", String.Format("Can't write history DPA data to file. ""{0}"" already exists.", csvFilename_HistoryDataOnlineOnly))
                    allOK = False
                Else
                    ' History keys are selected by suffix instead, and this call passes an extra
                    ' True argument that the other online-only calls do not.
                    allOK = allOK And HistoryData.DPAHistoryHourlyData.WriteToCSV(csvFilename_HistoryDataOnlineOnly, GetKeysForOnlineIndicatorDPAs2(HistoryData.DPAHistoryHourlyData), True)
                End If
            End If

            ' An empty or Nothing TTTT file name skips it. It is written only when Step33 created the
            ' TTTT history dictionary.
            If (Not String.IsNullOrEmpty(csvFilename_TTTTMonthlyData)) AndAlso System.IO.File.Exists(csvFilename_TTTTMonthlyData) Then
                ' The existence test comes first, so an existing TTTT file raises BEM-1210 even
                ' when Step33 made no TTTT data.
                RaiseMessage(SeverityLevel.Error_, "BEM-1210", String.Format("Can't write TTTT data to file. ""{0}"" already exists.", csvFilename_TTTTMonthlyData))
                allOK = False
            ElseIf (Not String.IsNullOrEmpty(csvFilename_TTTTMonthlyData)) AndAlso (mCustomMonthlyTTTTData_History IsNot Nothing) Then
                allOK = allOK And WriteTTTTDataToCSV(csvFilename_TTTTMonthlyData)
            End If

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "BEM-0882", "Can't write DPA data to CSV.", New String() {ex.Message, "Raw=" & csvFilename_RawData, "Result=" & csvFilename_ResultData, "History=" & csvFilename_HistoryData, "TTTT=" & csvFilename_TTTTMonthlyData})
            RaiseMessage(SeverityLevel.Debug_, "BEM-0883", ex.Message, New String() {ex.StackTrace})
            allOK = False
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Returns the keys of arrays whose item name parses as Unit_Time once the given prefix is
    ''' removed. The original, prefixed keys are returned, because those are what WriteToCSV looks
    ''' up.
    ''' </summary>
    Private Function GetKeysForOnlineIndicatorDPAs1(ByVal dpaDict As DPADictionary, ByVal keyPrefixToIgnore As String) As IList(Of String)
        Dim keys As New List(Of String)
        For Each dpa As IDPA In dpaDict.Values
            ' Replace removes every occurrence of the prefix, not only a leading one; for example,
            ' a key "rpt:" followed by a name is parsed as that name alone.
            If HourlyParameterFunctions.ParseItemName(Replace(dpa.Key, keyPrefixToIgnore, "")) = BreezeHourlyParameterEnum.Unit_Time Then
                keys.Add(dpa.Key)
            End If
        Next
        Return keys
    End Function
    ''' <summary>
    ''' Selects history keys ending in ".TIME" or ".LOADBIN". The match is case-sensitive, so
    ''' "U1.TIME" is kept and "U1.time" is not.
    ''' </summary>
    Private Function GetKeysForOnlineIndicatorDPAs2(ByVal dpaDict As DPADictionary) As IList(Of String)
        Dim keys As New List(Of String)
        For Each dpa As IDPA In dpaDict.Values
            If dpa.Key.EndsWith(".TIME") OrElse dpa.Key.EndsWith(".LOADBIN") Then
                keys.Add(dpa.Key)
            End If
        Next
        Return keys
    End Function
    ''' <summary>
    ''' Writes the TTTT history months to CSV, one row per unit and month, ordered by unit and then
    ''' year and month. It returns True with no file when there is no history.
    ''' </summary>
    Private Function WriteTTTTDataToCSV(ByVal filename As String) As Boolean
        ' Step40 calls this only with a non-Nothing history; the guard keeps a direct call
        ' harmless.
        If mCustomMonthlyTTTTData_History Is Nothing Then Return True
        Dim allOK As Boolean = True

        Dim sw As System.IO.StreamWriter = Nothing

        Try
            ' A SortedDictionary sorts rows by the composite key built below.
            Dim sortedMonthlyData = New SortedDictionary(Of String, LantarelNSPS4TMonthlyData)
            For Each monthlyData In mCustomMonthlyTTTTData_History.Values
                ' Zero-padding makes string order match numeric order: month 3 becomes "03" and
                ' sorts before "11". A repeated unit, year and month pair makes Add throw, which
                ' the catch reports as BEM-1211.
                Dim key = String.Format("{0}_{1:0000}{2:00}", monthlyData.USPID, monthlyData.Year, monthlyData.Month)
                sortedMonthlyData.Add(key, monthlyData)
            Next

            ' False as the second argument means an existing file is overwritten; Step40 has
            ' already rejected existing names.
            sw = New System.IO.StreamWriter(filename, False)
            ' The header order matches the write order below: unit, year, month, CO2 kg, energy
            ' MWh, op hours and valid op hours. Values use their default text and are not quoted.
            sw.WriteLine("Unit ID,Year,Month,CO2 Kg,Energy MWh,Op Hours,Valid Op Hours")
            For Each monthlyData In sortedMonthlyData.Values
                sw.Write(monthlyData.USPID)
                sw.Write(",")
                sw.Write(monthlyData.Year)
                sw.Write(",")
                sw.Write(monthlyData.Month)
                sw.Write(",")
                sw.Write(monthlyData.CO2Kg)
                sw.Write(",")
                sw.Write(monthlyData.EnergyOutputMWh)
                sw.Write(",")
                sw.Write(monthlyData.OpHours)
                sw.Write(",")
                sw.Write(monthlyData.ValidOpHours)
                sw.WriteLine()
            Next
        Catch ex As Exception
            ' Any failure, including a duplicate key or an IO error, gives this one message
            ' without the exception text and returns False.
            RaiseMessage(SeverityLevel.Error_, "BEM-1211", String.Format("Can't write file '{0}'.", filename))
            Return False
        Finally
            ' Finally closes the writer on success and failure alike, so a partly written file is
            ' still released.
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try

        Return allOK
    End Function

    ''' <summary>
    ''' Reads the plan through the options object, so it is Nothing until Step02 succeeds. The
    ''' Nothing check on mInputOptions is kept although the setter never stores Nothing.
    ''' </summary>
    Public ReadOnly Property MonPlan() As MonitoringPlan
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            If mInputOptions IsNot Nothing Then
                Return mInputOptions.MonPlan
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Nothing until Step05 has run; steps that need it test it first.
    ''' </summary>
    Public ReadOnly Property BreezeHourlyConfigRecords() As BreezeHourlyConfigDictionary
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mBreezeHourlyConfigRecords
        End Get
    End Property

    ''' <summary>
    ''' Returns the live dictionary, so a caller's changes affect later steps.
    ''' </summary>
    Public ReadOnly Property RawHourlyData() As DPADictionary
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mRawHourlyData
        End Get
    End Property

    ''' <summary>
    ''' Also live: the dictionary the preparation steps fill, which Step40 writes to CSV.
    ''' </summary>
    Public ReadOnly Property ReportHourlyData() As DPADictionary
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mReportHourlyData
        End Get
    End Property

    ''' <summary>
    ''' Before Step03 this is the placeholder built with a Nothing folder argument.
    ''' </summary>
    Public ReadOnly Property HistoryData() As HistoryData
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mHistoryData
        End Get
    End Property

    ''' <summary>
    ''' The object the steps fill and Step39 writes; callers can inspect it between steps.
    ''' </summary>
    Public ReadOnly Property EmissionsData() As Emissions
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mEmissionsData
        End Get
    End Property

End Class
End Namespace
