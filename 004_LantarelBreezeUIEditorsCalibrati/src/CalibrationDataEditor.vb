Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.ConflictCheck
Imports CalData = Lantarel.Breeze.DataImport.CalData

''' <summary>
''' The calibration editor of the main form: a quarter's daily calibrations and their conflicts
''' (EditorData), behind a progress view while they load.
''' </summary>
Partial Public Class CalibrationDataEditor
    Implements IProgress

    ''' <summary>
    ''' The six fields below are set only by the public LoadData and read by the private LoadData
    ''' and, through it, by the recheck handler, so each recheck reloads with exactly the inputs of
    ''' the last public call; until that first call they hold Nothing or their defaults.
    ''' </summary>
    Private mDI As DIWrapper
    Private mFirstDateInQuarter As DateTime
    Private mMP As MonitoringPlan
    Private mUnitFolder As String
    Private mLKAnalyzerUsagePeriods As IList(Of ILKAnalyzerUsagePeriod)
    Private mDataImportOverridePeriods As IList(Of IDataImportOverridePeriod)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Keeps the inputs for rechecks, then loads. False when the calibrations could not be loaded.
    ''' </summary>
    Public Function LoadData(ByVal di As DIWrapper, ByVal firstDateInQuarter As DateTime, ByVal mp As MonitoringPlan, ByVal unitFolder As String, ByVal lkAnalyzerUsagePeriods As IList(Of ILKAnalyzerUsagePeriod), ByVal dataImportOverridePeriods As IList(Of IDataImportOverridePeriod)) As Boolean
        mDI = di
        mFirstDateInQuarter = firstDateInQuarter
        mMP = mp
        mUnitFolder = unitFolder
        mLKAnalyzerUsagePeriods = lkAnalyzerUsagePeriods
        mDataImportOverridePeriods = dataImportOverridePeriods
        Return LoadData()
    End Function

    ''' <summary>
    ''' A recheck rebuilds the calibration list and the conflict list from scratch rather than
    ''' updating the shown ones; the Boolean result is dropped here, so messages raised inside
    ''' LoadData are the only sign of a failed recheck.
    ''' </summary>
    Private Sub EditorData1_RecheckConflictsClicked(ByVal sender As Object, ByVal e As EventArgs) Handles EditorData1.RecheckConflictsClicked
        LoadData()
    End Sub

    ''' <summary>
    ''' Reads the quarter's calibrations and checks them as the emissions program does (its
    ''' Breeze configuration, hourly data and calibration checks), then shows them.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim success As Boolean = True
        ' The quarter's end bounds both the configuration activity test and the override periods
        ' loaded below.
        Dim lastDateTimeInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter)
        Dim cals As New List(Of IDailyQAData)
        Dim conflicts As New CalConflictList

        Try
            InitProgressBar("Loading Breeze configuration...")
            mDI.Params_FlushCache()
            Dim monitorLocIDs As New List(Of String)
            ' A simplex plan contributes only its single unit; otherwise each configuration active
            ' in the quarter adds its stack pipe ID and then its unit ID, skipping empty and
            ' repeated IDs, so configurations (CS1, 1) and (CS1, 2) give CS1, 1, 2.
            If mMP.IsSimplex_ Then
                monitorLocIDs.Add(mMP.SimplexUnit_.ID_)
            Else
                For Each usc As UnitStackConfigurationData In mMP.UnitStackConfigurationData
                    If usc.IsConfigurationActive_(mFirstDateInQuarter, lastDateTimeInQuarter) Then
                        If Not monitorLocIDs.Contains(usc.StackPipeID) AndAlso Not String.IsNullOrEmpty(usc.StackPipeID) Then monitorLocIDs.Add(usc.StackPipeID)
                        If Not monitorLocIDs.Contains(usc.UnitID) AndAlso Not String.IsNullOrEmpty(usc.UnitID) Then monitorLocIDs.Add(usc.UnitID)
                    End If
                Next
            End If

            Dim cfgRecords As BreezeHourlyConfigDictionary
            ' Only the C5 wrapper reads the configuration through the wrapper itself; every other
            ' version reads it by the selected configuration database name.
            If mDI.COMVersion <> COMWrapperVersion.C5_Wrapped Then
                cfgRecords = BreezeHourlyConfigLoader.LoadRecords(mDI.SelectedDahs_ConfigDBName, mMP.ORISCode_, monitorLocIDs)
            Else
                cfgRecords = BreezeHourlyConfigLoader.LoadRecords(mDI, mMP.ORISCode_, monitorLocIDs)
            End If
            ' Returning here leaves the progress view showing, because InitProgressBar has already
            ' hidden the grid.
            If cfgRecords Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BUICAL-0022", "Can't load the Breeze configuration.")
                Return False
            End If
            ' Override periods are attached to the configuration records before any hourly data is
            ' taken from those records.
            BreezeHourlyConfigLoader.LoadDataImportOverridePeriods(cfgRecords, mDataImportOverridePeriods, mFirstDateInQuarter, lastDateTimeInQuarter)

            ' The online status check reads the hourly data.
            InitProgressBar("Loading hourly data...", 0, Math.Max(1, cfgRecords.Count))
            Dim rawHourlyData As New DPADictionary
            For Each rec As BreezeHourlyConfigRecord In cfgRecords.Values
                If rec.CanLoadDPAForQuarter Then
                    Dim dpa As IDPA = rec.GetDPAForQuarter(mMP, mFirstDateInQuarter, mDI, False, False)
                    ' A record that should load but yields no hourly data marks the load
                    ' incomplete without stopping it; records that cannot load for the quarter are
                    ' skipped and leave success unchanged.
                    If dpa Is Nothing Then
                        success = False
                    Else
                        rawHourlyData.Add(dpa.Key, dpa)
                    End If
                End If
                ProgressView1.ProgBar.Value += 1
            Next

            InitProgressBar("Loading calibrations...")
            ' C4 fills cals in place and reports partial failure through its result; C5 returns
            ' the list, and Nothing aborts; any other wrapper version aborts with no message.
            Select Case mDI.COMVersion
                Case COMWrapperVersion.C4_Wrapped
                    success = success And CalData.GetRawCalTableDataForQuarter(cals, mMP, mDI, cfgRecords, mFirstDateInQuarter)
                Case COMWrapperVersion.C5_Wrapped
                    cals = CalData.GetRawDailyQADataForQuarter(mMP, mDI, cfgRecords, mFirstDateInQuarter)
                    If cals Is Nothing Then Return False
                Case Else
                    Return False
            End Select

            InitProgressBar("Checking for conflicts...")
            ' And rather than AndAlso makes every check run even after one fails, all adding to
            ' the same conflict list; if the CID check returns False, success stays False but the
            ' duplicate check and the rest still run.
            success = success And CalibrationChecks.CIDCheck_Run(mMP, mLKAnalyzerUsagePeriods, cals, conflicts)
            success = success And CalibrationChecks.DuplicateCheck_Run(cals, conflicts)
            success = success And CalibrationChecks.OnlineStatusCheck_Run(mMP, mFirstDateInQuarter, cals, rawHourlyData, conflicts)
            success = success And CalibrationChecks.InstrumentSpanCheck_Run(mMP, cals, conflicts)
            success = success And CalibrationChecks.ReferenceGasCheck_Run(mMP, cals, conflicts)
            success = success And CalibrationChecks.GasLevelCheck_Run(mMP, cals, conflicts)
            success = success And CalibrationChecks.MeasuredResponseCheck_Run(cals, conflicts)
            success = success And CalibrationChecks.FailedCalibrationCheck_Run(mMP, cals, conflicts)
            success = success And CalibrationChecks.IncompleteCalibrationCheck_Run(cals, conflicts)
            success = success And CalibrationChecks.InjectionTimesCheck_Run(cals, conflicts)
            success = success And CalibrationChecks.CylinderIDCheck_Run(cals, conflicts)
            success = success And CalibrationChecks.CylinderVendorCheck_Run(cals, conflicts)
            success = success And CalibrationChecks.CylinderGasCodeCheck_Run(cals, conflicts)
            success = success And CalibrationChecks.CylinderExpirationCheck_Run(cals, conflicts)
            success = success And CalibrationChecks.CylinderDuplicateCheck_Run(cals, conflicts)
        Catch ex As Exception
            ' Any exception in any stage, including the checks, aborts the load and the grid is
            ' not shown.
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BUICAL-0023", "Can't load calibrations.", New String() {ex.Message})
            Return False
        End Try

        ' Reached whenever loading was not aborted, even when some hourly data or checks failed;
        ' the data is shown first and the warning follows.
        InitProgressBar("Formatting data...")
        EditorData1.ShowData(mMP, mFirstDateInQuarter, cals, conflicts, mDI, mUnitFolder, Me)
        EditorData1.Visible = True
        ProgressView1.Visible = False

        If Not success Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUICAL-0024", "Some calibration checks could not be completed. Undetected conflicts may exist.")
        End If
        ' True means only that data was shown; incomplete checks are reported through the warning,
        ' not the result.
        Return True
    End Function

    ''' <summary>
    ''' Hides the grid behind the progress view, starting a new stage.
    ''' </summary>
    Private Sub InitProgressBar(ByVal progressText As String, Optional ByVal minValue As Integer = 0, Optional ByVal maxValue As Integer = 100)
        ' Both views fill the control and overlap, so switching Visible swaps which one is seen.
        EditorData1.Dock = DockStyle.Fill
        EditorData1.Visible = False
        ProgressView1.Dock = DockStyle.Fill
        ProgressView1.Visible = True
        ProgressView1.ProgressLabel.Text = progressText
        ProgressView1.ProgBar.Minimum = minValue
        ProgressView1.ProgBar.Maximum = maxValue
        ' Resetting Value to the minimum starts each stage empty, and Refresh repaints at once so
        ' the new label appears before the stage's work begins.
        ProgressView1.ProgBar.Value = minValue
        ProgressView1.Refresh()
    End Sub

#Region "IProgress Members"

    ''' <summary>
    ''' Left empty because the private LoadData hides the progress view itself once the data is
    ''' shown.
    ''' </summary>
    Public Sub Done() Implements IProgress.Done
    End Sub

    Public Sub UpdateProgress(ByVal currentProgress As Integer, ByVal maxProgress As Integer) Implements IProgress.UpdateProgress
        ' A maximum of 0 keeps the current maximum, and the value is capped at it, so 120 of 100
        ' shows a full bar rather than an out-of-range value.
        If maxProgress <> 0 Then ProgressView1.ProgBar.Maximum = maxProgress
        ProgressView1.ProgBar.Value = Math.Min(currentProgress, ProgressView1.ProgBar.Maximum)
        ProgressView1.ProgBar.Refresh()
    End Sub

    Public Sub UpdateProgress(ByVal currentProgress As Integer, ByVal maxProgress As Integer, ByVal description As String) Implements IProgress.UpdateProgress
        ' An empty description keeps the previous stage label.
        If Not String.IsNullOrEmpty(description) Then ProgressView1.ProgressLabel.Text = description
        UpdateProgress(currentProgress, maxProgress)
    End Sub

#End Region

End Class
