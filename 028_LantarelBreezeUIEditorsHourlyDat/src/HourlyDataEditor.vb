' Hosts the hourly data editor for one quarter. It loads configuration records and hourly data for
' a monitoring plan, runs calibration and conflict checks, and hands the results to EditorData1,
' showing ProgressView1 while it works. The public LoadData stores its arguments in fields and
' then calls the private LoadData. The private LoadData runs its stages in order: configuration,
' hourly data arrays, daily calibration and interference checks, conflict search, then display.
' The recheck button reruns the private LoadData from the stored fields, so the public overload
' must have run first. The control also implements IProgress, so the conflict checker and the
' editor can report progress into the same bar.
Imports System.Windows.Forms
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General
Imports CalData = Lantarel.Breeze.DataImport.CalData

Namespace Lantarel.Breeze.UI.Editors.HourlyData
Partial Public Class HourlyDataEditor
    Inherits System.Windows.Forms.UserControl
    Implements IProgress

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub HourlyDataEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Shows the progress view as soon as the control loads, so the empty editor grid stays
        ' hidden until data arrives.
        InitProgressBar("Loading...")
    End Sub

    Private Sub HourlyDataEditor_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        mDI = Nothing
        mMP = Nothing
        mUnitID = Nothing
    End Sub

#Region "LoadData"
    Private mDI As Lantarel.Common.CedarAxBridge.DIWrapper
    Private mFirstDateInQuarter As DateTime
    Private mMP As Lantarel.Breeze.XmlMonPlan.MonitoringPlan
    Private mUnitID As String
    Private mUnitFolder As String
    Private mLKAnalyzerUsagePeriods As IList(Of ILKAnalyzerUsagePeriod)
    Private mDataImportOverridePeriods As IList(Of IDataImportOverridePeriod)
    ''' <summary>
    ''' Reruns every stage with the arguments stored by the public LoadData; nothing is re-supplied
    ''' here.
    ''' </summary>
    Private Sub EditorData1_RecheckConflictsClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditorData1.RecheckConflictsClicked
        Call LoadData()
    End Sub
    Public Function LoadData(ByVal di As Lantarel.Common.CedarAxBridge.DIWrapper, ByVal firstDateInQuarter As DateTime, ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, ByVal unitID As String, ByVal unitFolder As String, ByVal lkAnalyzerUsagePeriods As IList(Of ILKAnalyzerUsagePeriod), ByVal dataImportOverridePeriods As IList(Of IDataImportOverridePeriod)) As Boolean
        mDI = di
        mFirstDateInQuarter = firstDateInQuarter
        mMP = mp
        ' The unit ID is kept only for simplex plans. Otherwise it is Nothing, and the private
        ' LoadData then collects IDs from the plan's active stack configurations.
        If mMP.IsSimplex_ Then
            mUnitID = unitID
        Else
            mUnitID = Nothing
        End If
        mUnitFolder = unitFolder
        mLKAnalyzerUsagePeriods = lkAnalyzerUsagePeriods
        mDataImportOverridePeriods = dataImportOverridePeriods
        Return LoadData()
    End Function
    ''' <summary>
    ''' Each stage runs only if the previous ones succeeded. Calibration results are tracked
    ''' separately in calSuccess, so a calibration failure does not block conflict checking but
    ''' still makes the final check report incomplete. Returns False when a stage fails before
    ''' display and True once data has been shown.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim Success As Boolean = True

        Dim cfgRecords As Lantarel.Breeze.DataImport.BreezeHourlyConfigDictionary = Nothing

        ' The DPA to compare hourly values.
        Dim rawHourlyData As Lantarel.Common.General.DPADictionary = New Lantarel.Common.General.DPADictionary

        mDI.Params_FlushCache()

        ' Get the hourly configuration data.
        InitProgressBar("Loading Breeze configuration...")
        If Success Then
            UpdateProgressBar(5)

            Dim stackPipeIDs As List(Of String) = New List(Of String)
            ' A stored unit ID is queried on its own. Otherwise each distinct, non-empty stack
            ' pipe ID and unit ID is collected from configurations active at any point between the
            ' quarter's first date and its last date-time.
            If Not String.IsNullOrEmpty(mUnitID) OrElse mMP Is Nothing Then
                stackPipeIDs.Add(mUnitID)
            Else
                For Each stackData As Lantarel.Breeze.XmlMonPlan.UnitStackConfigurationData In mMP.UnitStackConfigurationData
                    If stackData.IsConfigurationActive_(mFirstDateInQuarter, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter)) Then
                        If Not stackPipeIDs.Contains(stackData.StackPipeID) AndAlso Not String.IsNullOrEmpty(stackData.StackPipeID) Then
                            stackPipeIDs.Add(stackData.StackPipeID)
                        End If

                        If Not stackPipeIDs.Contains(stackData.UnitID) AndAlso Not String.IsNullOrEmpty(stackData.UnitID) Then
                            stackPipeIDs.Add(stackData.UnitID)
                        End If
                    End If
                Next
            End If

            ' Older wrapper versions load configuration by database name, while the new wrapper is
            ' passed in directly; the calibration stage below chooses its C4 or C5 calls the same
            ' way.
            If mDI.COMVersion <> COMWrapperVersion.WrapperNew Then
                cfgRecords = BreezeHourlyConfigLoader.LoadRecords(mDI.SelectedDahs_ConfigDBName, mMP.ORISCode_, stackPipeIDs)
            Else
                cfgRecords = BreezeHourlyConfigLoader.LoadRecords(mDI, mMP.ORISCode_, stackPipeIDs)
            End If

            UpdateProgressBar(60)
            ' VB's And does not short-circuit, so every check runs even after an earlier one
            ' fails, and all record problems surface in one pass.
            Success = Success And BreezeHourlyConfigLoader.CheckRecords(cfgRecords, mMP, mFirstDateInQuarter, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), False)
            UpdateProgressBar(80)
            Success = Success And BreezeHourlyConfigLoader.CheckRecordsAgainstCedarConfig(cfgRecords, mMP, mDI, mFirstDateInQuarter, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter))
            UpdateProgressBar(95)
            Success = Success And BreezeHourlyConfigLoader.LoadDataImportOverridePeriods(cfgRecords, mDataImportOverridePeriods, mFirstDateInQuarter, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter))
            UpdateProgressBar(100)
        End If

        If Success Then
            ' Get the hourly data.
            InitProgressBar("Loading hourly data...")
            ' The bar maximum is the record count and it steps once per record, including records
            ' that cannot load data for the quarter.
            ProgressView1.ProgBar.Maximum = cfgRecords.Count
            For Each record As BreezeHourlyConfigRecord In cfgRecords.Values
                If record.CanLoadDPAForQuarter Then
                    Dim dpa As IDPA = record.GetDPAForQuarter(mMP, mFirstDateInQuarter, mDI, False, False)
                    ' A missing data array marks the load as failed, but the loop continues so the
                    ' remaining records still load.
                    If dpa Is Nothing Then
                        Success = False
                    Else
                        rawHourlyData.Add(dpa.Key, dpa)
                    End If
                End If

                ProgressView1.ProgBar.Value += 1
            Next
        End If

        Dim calSuccess As Boolean = True
        If Success Then
            ' Get the daily cal & inter check data.
            InitProgressBar("Loading daily calibration data...")
            Dim daily_cal_status As List(Of Lantarel.Breeze.XmlEmissions.DailyTestSummaryData) = New List(Of Lantarel.Breeze.XmlEmissions.DailyTestSummaryData)

            If mDI.COMVersion <> COMWrapperVersion.WrapperNew Then
                calSuccess = calSuccess And CalData.GetCalsForQuarterC4(daily_cal_status, mMP, mDI, cfgRecords, mFirstDateInQuarter, rawHourlyData)
                calSuccess = calSuccess And CalData.GetInterferenceChecksForQuarterC4(daily_cal_status, mMP, mDI, cfgRecords, mFirstDateInQuarter, rawHourlyData)
            Else
                calSuccess = calSuccess And CalData.GetCalsForQuarterC5(daily_cal_status, mMP, mDI, cfgRecords, mFirstDateInQuarter, rawHourlyData)
                calSuccess = calSuccess And CalData.GetInterferenceChecksForQuarterC5(daily_cal_status, mMP, mDI, cfgRecords, mFirstDateInQuarter, rawHourlyData)
            End If
            ' Derives the hourly calibration status from the daily list filled by the two calls
            ' above.
            calSuccess = calSuccess And CalData.GetHourlyCalStatusDataForQuarter(mMP, cfgRecords, mFirstDateInQuarter, daily_cal_status, rawHourlyData)
        End If

        Dim conflicts As Lantarel.Breeze.ConflictCheck.ConflictCollection = Nothing
        If Success Then
            InitProgressBar("Checking for conflicts...")
            Success = FindConflicts(cfgRecords, mFirstDateInQuarter, mMP, mUnitID, rawHourlyData, _
                                    mUnitFolder, mLKAnalyzerUsagePeriods, _
                                    mDataImportOverridePeriods, _
                                    conflicts)
            Success = Success And calSuccess

            ' Display happens only when a conflict collection exists. After an exception in
            ' FindConflicts it is Nothing, so the progress view stays up with its last label and
            ' False is returned.
            If conflicts IsNot Nothing Then
                InitProgressBar("Formatting data...")
                EditorData1.ShowData(mDI, mMP, cfgRecords, mFirstDateInQuarter, rawHourlyData, conflicts, mUnitFolder, Me)

                InitProgressBar("Displaying...")
                EditorData1.Visible = True
                ProgressView1.Visible = False

                ' Data is already on screen, so incomplete checks only raise a warning, and the
                ' load is then reported as successful.
                If Not Success Then
                    MsgBox("Some conflict checks could not be completed. " & _
                           "Undetected conflicts may exist. [BUIHR-0035]", _
                           MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                    Success = True
                End If
            End If
        End If

        Return Success
    End Function
    Private Function FindConflicts(ByVal cfgRecords As Lantarel.Breeze.DataImport.BreezeHourlyConfigDictionary, _
                                   ByVal firstDateInQuarter As DateTime, ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, ByVal unitID As String, _
                                   ByVal rawHourlyData As Lantarel.Common.General.DPADictionary, ByVal unitFolder As String, _
                                   ByVal lkAnalyzerUsagePeriods As IList(Of ILKAnalyzerUsagePeriod), _
                                   ByVal dataImportOverridePeriods As IList(Of IDataImportOverridePeriod), _
                                   ByRef conflicts As Lantarel.Breeze.ConflictCheck.ConflictCollection _
                                   ) As Boolean
        Dim Success As Boolean = True

        ' Cleared first so that, when an exception occurs, the caller gets Nothing rather than a
        ' collection from an earlier run.
        conflicts = Nothing
        Try
            Success = Success And _
                      Lantarel.Breeze.ConflictCheck.ConflictChecksMain.FindHourlyConflicts( _
                                 mDI, mp, cfgRecords, rawHourlyData, unitFolder, _
                                 lkAnalyzerUsagePeriods, dataImportOverridePeriods, _
                                 conflicts, Me)
        Catch ex As Exception
            ' Any exception from the conflict search is reported through the message system and
            ' treated as a failed check rather than propagated.
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BUIHR-0036", "Can't check conflicts.", New String() {ex.Message})
            conflicts = Nothing
            Return False
        End Try

        Return Success
    End Function
#End Region

#Region "Common Conflict Editor Code"
    Public ReadOnly Property HasUnsavedEdits() As Boolean
        Get
            Return EditorData1.HasUnsavedEdits
        End Get
    End Property
    Public Sub SaveAllEdits(Optional ByVal askUserFirst As Boolean = False, Optional ByRef cancel As Boolean = False)
        EditorData1.SaveAllEdits(askUserFirst, cancel)
    End Sub

    ''' <summary>
    ''' Every stage begins by hiding the editor, showing the progress view and resetting the bar.
    ''' Refresh repaints immediately because loading runs synchronously on the UI thread.
    ''' </summary>
    Private Sub InitProgressBar(ByVal progressText As String, Optional ByVal minValue As Integer = 0, Optional ByVal maxValue As Integer = 100)
        EditorData1.Dock = DockStyle.Fill
        EditorData1.Visible = False

        ProgressView1.Dock = DockStyle.Fill
        ProgressView1.Visible = True

        ProgressView1.ProgressLabel.Text = progressText
        ProgressView1.ProgBar.Minimum = minValue
        ProgressView1.ProgBar.Maximum = maxValue
        ProgressView1.ProgBar.Value = 0

        ProgressView1.Refresh()
    End Sub
    Private Sub UpdateProgressBar(ByVal currentProgress As Integer, Optional ByVal maxProgress As Integer = 0)
        ' A maxProgress of 0 keeps the current maximum. The value is clamped to the maximum so the
        ' bar never rejects it; with a maximum of 100, 120 becomes 100.
        If maxProgress <> 0 AndAlso ProgressView1.ProgBar.Maximum <> maxProgress Then
            ProgressView1.ProgBar.Maximum = maxProgress
        End If
        If currentProgress > ProgressView1.ProgBar.Maximum Then
            currentProgress = ProgressView1.ProgBar.Maximum
        End If
        ProgressView1.ProgBar.Value = currentProgress
        ProgressView1.ProgBar.Refresh()
    End Sub
#End Region

#Region "IProgress Members"

    ''' <summary>
    ''' Does nothing; the progress view stays visible until LoadData switches to the editor.
    ''' </summary>
    Public Sub Done() Implements Lantarel.Common.General.IProgress.Done

    End Sub

    Public Sub UpdateProgress(ByVal currentProgress As Integer, ByVal maxProgress As Integer) Implements Lantarel.Common.General.IProgress.UpdateProgress
        UpdateProgressBar(currentProgress, maxProgress)
    End Sub
    Public Sub UpdateProgress(ByVal currentProgress As Integer, ByVal maxProgress As Integer, ByVal description As String) Implements Lantarel.Common.General.IProgress.UpdateProgress
        ' An empty description keeps the current label, so callers can update only the number.
        If Not String.IsNullOrEmpty(description) Then
            ProgressView1.ProgressLabel.Text = description
        End If
        UpdateProgressBar(currentProgress, maxProgress)
    End Sub

#End Region

End Class
End Namespace
