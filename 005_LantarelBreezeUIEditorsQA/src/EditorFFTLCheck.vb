' Editor control for fuel flow-to-load QA checks. A top grid lists check rows from three lists:
' report-created, imported and user-created. The summary editors FftlCheck and FftlBase show the
' selected row's check and baseline, and toolbar toggles switch the lower area between the
' summary, hourly data and baseline panels, or switch the top grid to a conflict list. Setup must
' run first, and ChangeEmissionInputs later reloads only when key inputs or baselines change.
' Create runs the emissions steps on a BackgroundWorker, whose completion adds the row and caches
' report data for the next create; exclusion toggles re-evaluate the selected check in place.
Option Explicit On
Option Strict On

Namespace Lantarel.Breeze.UI.Editors.QA
Public Class EditorFFTLCheck : Implements IQATestEditor

#Region " Class Constants and Variables "
    ''' <summary>
    ''' Column keys for the top and hourly grids. The same constant names a column when it is
    ''' created and indexes Cells when rows are filled, so a key must stay identical in both places.
    ''' Description, Error and Ramping also serve as visible column titles.
    ''' </summary>
    Private Const MCONST_XGCFIELD_TESTID As String = "TestID"
    Private Const MCONST_XGCFIELD_MID As String = "MID"
    Private Const MCONST_XGCFIELD_TESTRESULT As String = "TestResult"
    Private Const MCONST_XGCFIELD_DESCRIPTION As String = "Description"
    Private Const MCONST_XGCFIELD_TSTAMP As String = "TStamp"
    Private Const MCONST_XGCFIELD_FLOWVALUE As String = "FlowValue"
    Private Const MCONST_XGCFIELD_LOADVALUE As String = "LoadValue"
    Private Const MCONST_XGCFIELD_ERROR As String = "Error"
    Private Const MCONST_XGCFIELD_COFIRE As String = "CoFire"
    Private Const MCONST_XGCFIELD_RAMPING As String = "Ramping"
    Private Const MCONST_XGCFIELD_LOWLOAD As String = "LowLoad"


    ''' <summary>
    ''' Placeholder rows added as grid header rows when a load finds nothing. Each is a single
    ''' instance reused on every load, which is why LoadTestGrid and LoadConflictGrid clear
    ''' HeaderRows before deciding whether to add one again.
    ''' </summary>
    Private MCONST_XGCROW_NOCHECKS As New Xceed.Grid.TextRow("No Fuel Flow-to-Load Checks Found")
    Private MCONST_XGCROW_NOCONFLICTS As New Xceed.Grid.TextRow("No Conflicts Found")

    ''' <summary>
    ''' Shared DataComparer for the hourly grid's text columns, which hold numbers written as
    ''' strings or the text NOT QA.
    ''' </summary>
    Private mComparer As New QAUIUtilities.TextNumberComparer

    ' Class level datasource objects.
    Private mmpMonPlan As Breeze.XmlMonPlan.MonitoringPlan
    ''' <summary>
    ''' Inputs stored by Setup or ChangeEmissionInputs. Their ORIS, unit, quarter and database
    ''' fields decide whether ChangeEmissionInputs reloads. The create worker reads
    ''' BreezeOfficialDataFolder from here when the history folder has to be parsed.
    ''' </summary>
    Private memmInputs As Breeze.EmissionsMain.InputOptions
    ''' <summary>
    ''' Report data from the last successful create. It is passed to the next create so the worker
    ''' skips the emissions steps. It is reset to Nothing whenever inputs are set, and when a create
    ''' is cancelled or throws.
    ''' </summary>
    Private mdpaReportData As Common.General.DPADictionary
    ''' <summary>
    ''' Baselines supplied by the caller. FindFFTLBaselineToUse prefers a matching entry here over
    ''' the history folder when its end hour is at least as late.
    ''' </summary>
    Private mtsdBaselines As List(Of XmlQACert.TestSummaryData)

    ' Class Level UI storage variable
    Private mFFTLTestToCheck As QAUI_FFTL_RowTagData
    ''' <summary>
    ''' The three check lists. LoadTestGrid shows them in report, imported, created order, while
    ''' QATests returns them as imported, report, created. A delete removes the row's tag from
    ''' whichever list holds it, and completed creates always go into the report list.
    ''' </summary>
    Private mfqadImportedFFTLChecks As New List(Of QAUI_FFTL_RowTagData)
    Private mfqadReportFFTLChecks As New List(Of QAUI_FFTL_RowTagData)
    Private mfqadCreatedFFTLChecks As New List(Of QAUI_FFTL_RowTagData)
    ''' <summary>
    ''' Workers that have been started and not yet completed. A completion is handled only while its
    ''' worker is still in this list, so removing a worker here, as Setup does, makes its result
    ''' ignored.
    ''' </summary>
    Private mBackGroundWorkers As New List(Of System.ComponentModel.BackgroundWorker)

    ''' <summary>
    ''' Per-row state stored in DataRow.Tag. Rows are matched to this object by reference, so
    ''' rebuilding the grid from the lists keeps reselection and delete working. The three Exclude
    ''' flags start True and are the inputs RecalculateSummary uses.
    ''' </summary>
    Friend Class QAUI_FFTL_RowTagData
        Friend UnitPipe As XmlMonPlan.IUnitStackPipe = Nothing
        Friend FuelSystem As XmlMonPlan.MonitoringSystemData = Nothing
        Friend CheckSummary As XmlQACert.TestSummaryData = Nothing
        Friend BaselineSummary As XmlQACert.TestSummaryData = Nothing
        Friend Data As Common.General.DPADictionary = Nothing
        Friend ExcludeCoFire As Boolean = True
        Friend ExcludeRamping As Boolean = True
        Friend ExcludeLowLoad As Boolean = True
    End Class

    ' BackgorundWorker class for create checks
    Friend Class BGW_CreateFFTLArgs
        ''' <summary>
        ''' Bundle of form state handed to the create worker as its single argument. A ReportData of
        ''' Nothing tells the worker to rebuild report data; any other value makes it skip the
        ''' emissions steps.
        ''' </summary>
        Friend MonitoringPlan As XmlMonPlan.MonitoringPlan
        Friend UnitPipe As XmlMonPlan.IUnitStackPipe
        Friend MonitorID As String
        Friend EmissionMainOptions As EmissionsMain.InputOptions
        Friend Baselines As List(Of XmlQACert.TestSummaryData)
        Friend ReportData As Common.General.DPADictionary
        Friend Sub New()
        End Sub
        ''' <summary>
        ''' Fills every field from the arguments. CreateFFTLCheck passes the form's current plan,
        ''' inputs and baselines, the cached report data, and the unit or pipe and system the user
        ''' chose.
        ''' </summary>
        Friend Sub New(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal up As XmlMonPlan.IUnitStackPipe, ByVal MID As String, ByVal inputs As EmissionsMain.InputOptions, _
                       ByVal baselinelist As List(Of XmlQACert.TestSummaryData), ByVal data As Common.General.DPADictionary)
            MonitoringPlan = mp
            UnitPipe = up
            MonitorID = MID
            EmissionMainOptions = inputs
            Baselines = baselinelist
            ReportData = data
        End Sub
    End Class
    ''' <summary>
    ''' Outcome of one create run, read by BGW_CreateFFTLChecksComplete. Only ErrorType None adds
    ''' CheckData to the report list and caches ReportData; the other values select a message box or
    ''' nothing.
    ''' </summary>
    Friend Class BGW_CreateFFTLResults
        Enum FFTLCreateErrorType
            None                        '0
            ReportCreationError         '1
            HistoryParseError           '2
            BaselineDeterminationError  '3
            Failed                      '4
        End Enum
        ''' <summary>
        ''' The default is None, but the worker sets Failed at its start and returns it to None only
        ''' after it builds a row with no error recorded earlier.
        ''' </summary>
        Friend ErrorType As FFTLCreateErrorType = FFTLCreateErrorType.None
        Friend ReportData As Common.General.DPADictionary
        Friend CheckData As QAUI_FFTL_RowTagData
    End Class
#End Region

#Region " Constructor "
    ''' <summary>
    ''' InitializeComponent must run first because every later statement uses designer controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        InitializeToolStripItems()
        ' All four panels are docked Fill over the same area, so visibility alone decides which
        ' one shows. The summary panel and top panel start visible; data and baseline stay hidden
        ' until their toggles are checked.
        pnlFFTLTestData.Visible = False
        pnlFFTLTestData.Dock = DockStyle.Fill
        pnlFFTLTestSummary.Visible = True
        pnlFFTLTestSummary.Dock = DockStyle.Fill
        pnlFFTLBaseline.Visible = False
        pnlFFTLBaseline.Dock = DockStyle.Fill
        pnlFFTLTopData.Visible = True
        pnlFFTLTopData.Dock = DockStyle.Fill
        ' Both grids get their columns here. Cells are later addressed by the column keys, so rows
        ' cannot be added before this.
        InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest)
        InitializeFFTLDataGrid()
    End Sub
#End Region

#Region " Other Class Subs "
    ''' <summary>
    ''' Entry point that must run before the editor is used. It drops running create workers, stores
    ''' the new plan, inputs and baselines, discards cached report data and unchecks the view
    ''' toggles. It then either disables the control when inputs or plan are missing, or clears all
    ''' check lists and rebuilds the grid. Because the lists are emptied, that rebuild shows only
    ''' the no-checks placeholder.
    ''' </summary>
    Public Sub Setup(ByVal mpMonPlan As XmlMonPlan.MonitoringPlan, ByVal emmInputs As EmissionsMain.InputOptions, ByVal tsdBaselines As List(Of XmlQACert.TestSummaryData))

        ' Clean up any running background workers
        If mBackGroundWorkers.Count > 0 Then
            ' Each worker has its handlers detached before removal, so a worker still running ends
            ' without touching this form. The loop always takes the first item until the list is
            ' empty.
            Do While mBackGroundWorkers.Count > 0
                With mBackGroundWorkers(0)
                    RemoveHandler .RunWorkerCompleted, AddressOf BGW_CreateFFTLChecksComplete
                    RemoveHandler .ProgressChanged, AddressOf BGW_CreateFFTLChecksProgress
                    RemoveHandler .DoWork, AddressOf BGW_CreateFFTLChecksMain
                    RemoveHandler tsbSummaryCancel.Click, AddressOf BGW_CreateFFTLChecksCancel
                    mBackGroundWorkers.Remove(mBackGroundWorkers(0))
                End With
            Loop
            ' No completion handler will run for the dropped workers, so the progress UI is hidden
            ' and Create re-enabled here instead.
            tsbSummaryCancel.Visible = False
            tspbSummaryProgress.Visible = False
            tsbCreate.Enabled = True
            Me.Cursor = Cursors.Default
        End If

        ' Load data into variables.
        mmpMonPlan = mpMonPlan
        memmInputs = emmInputs
        mtsdBaselines = tsdBaselines
        mdpaReportData = Nothing
        ' Unchecking the toggles fires their CheckStateChanged handlers, which return the panels
        ' and buttons to the summary view before new data is loaded.
        tsbEvaluate.CheckState = CheckState.Unchecked
        tsbData.CheckState = CheckState.Unchecked
        tsbBaseline.CheckState = CheckState.Unchecked

        ' Inputs are checked before the plan, so missing inputs disable the control regardless of
        ' the plan. memmInputs has already been set to Nothing at this point.
        If memmInputs Is Nothing Then
            Common.General.MessageRaising.RaiseMessage( _
             Common.General.SeverityLevel.s2_Impact, _
             "BUIQA-0030", _
             "Cannot load FFTL editor, emission input options not supplied.")
            ' The check layout is rebuilt empty and the summary editor cleared, so the disabled
            ' control shows no stale rows.
            InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest)
            FftlCheck.MonitorPlan = Nothing
            FftlCheck.QATestSummaryData = Nothing
            Me.Enabled = False
        ElseIf mmpMonPlan Is Nothing Then
            Common.General.MessageRaising.RaiseMessage( _
             Common.General.SeverityLevel.s2_Impact, _
             "BUIQA-0031", _
             "Cannot load FFTL editor, Monitoring Plan is not supplied.")
            InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest)
            FftlCheck.QATestSummaryData = Nothing
            Me.Enabled = False
        Else
            ' Re-enables a control that an earlier call disabled. The lists, the captured row and
            ' both editors are then cleared before the grid is rebuilt.
            Me.Enabled = True
            ' Set up new data
            mfqadImportedFFTLChecks.Clear()
            mfqadReportFFTLChecks.Clear()
            mfqadCreatedFFTLChecks.Clear()
            mFFTLTestToCheck = Nothing

            FftlCheck.QATestSummaryData = Nothing
            FftlBase.QATestSummaryData = Nothing
            xgcFFTLChecks.DataRows.Clear()
            ' The lists were just emptied, so this shows the no-checks placeholder and disables
            ' the row buttons.
            LoadTestGrid()
        End If
    End Sub

    ''' <summary>
    ''' Applies new inputs and baselines to an editor that is already set up. Cached report data is
    ''' always discarded. The check lists and grid are rebuilt only when a key input field or the
    ''' baseline set differs; the plan stored by Setup is kept.
    ''' </summary>
    Public Sub ChangeEmissionInputs(ByVal emmInputs As EmissionsMain.InputOptions, ByVal tsdBaselines As List(Of XmlQACert.TestSummaryData))
        Dim bChanged As Boolean = False
        ' Cached report data belongs to the previous inputs, so it is dropped even when no reload
        ' follows.
        mdpaReportData = Nothing
        tsbEvaluate.CheckState = CheckState.Unchecked
        tsbData.CheckState = CheckState.Unchecked
        tsbBaseline.CheckState = CheckState.Unchecked

        ' With inputs missing the control is disabled and memmInputs keeps its old value. The
        ' baseline comparison below still runs.
        If emmInputs Is Nothing Then
            Common.General.MessageRaising.RaiseMessage( _
             Common.General.SeverityLevel.s2_Impact, _
             "BUIQA-0032", _
             "Cannot load Stack Flow-to-Load editor, emission input options not supplied.")
            InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest)
            FftlCheck.QATestSummaryData = Nothing
            FftlBase.QATestSummaryData = Nothing
            Me.Enabled = False
        Else
            ' Only change the data if the keys are changed, test data won't change without key change, only update monitoring plan.
            If memmInputs Is Nothing OrElse memmInputs.ORIS <> emmInputs.ORIS OrElse _
             memmInputs.UnitID <> emmInputs.UnitID OrElse _
             memmInputs.FirstDateInQuarter <> emmInputs.FirstDateInQuarter OrElse _
             memmInputs.CedarDataDB <> emmInputs.CedarDataDB OrElse _
             memmInputs.CedarConfigDB <> emmInputs.CedarConfigDB OrElse _
             memmInputs.CedarUserDB <> emmInputs.CedarUserDB Then
                ' A differing key field, or no previous inputs at all, marks a change. For
                ' example, moving to the next quarter changes FirstDateInQuarter and forces a
                ' reload, while an identical set leaves lists and grid as they are.
                bChanged = True
            Else
                bChanged = False
            End If
            memmInputs = emmInputs
        End If

        ' Check for change in baselines
        If tsdBaselines Is Nothing Xor mtsdBaselines Is Nothing Then
            ' only 1 is nothing, need a recalc
            bChanged = True
        ElseIf tsdBaselines IsNot Nothing AndAlso mtsdBaselines IsNot Nothing Then
            ' Only entries of the new list missing from the old one count, using List.Contains and
            ' so the type's Equals. Old {A, B} with new {A, B, C} is a change, while new {A} is
            ' not. A switch between Nothing and a list is caught by the Xor branch above.
            For Each tsd As XmlQACert.TestSummaryData In tsdBaselines
                If Not mtsdBaselines.Contains(tsd) Then bChanged = True
            Next
        End If
        ' The new list replaces the old one whether or not a change was found, so the next call
        ' compares against it.
        mtsdBaselines = tsdBaselines

        ' The plan is checked even after a missing-inputs branch, so both checks can raise their
        ' own message in one call.
        If mmpMonPlan Is Nothing Then
            Common.General.MessageRaising.RaiseMessage( _
             Common.General.SeverityLevel.s2_Impact, _
             "BUIQA-0033", _
             "Cannot load Stack Flow-to-Load editor, Monitoring Plan is not supplied.")
            InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest)
            FftlCheck.QATestSummaryData = Nothing
            FftlBase.QATestSummaryData = Nothing
            Me.Enabled = False
        Else
            ' Reload grid if needed
            If bChanged Then
                ' The reload mirrors Setup: the lists, the captured row and both editors are
                ' cleared before the grid is rebuilt.
                mfqadImportedFFTLChecks.Clear()
                mfqadReportFFTLChecks.Clear()
                mfqadCreatedFFTLChecks.Clear()
                mFFTLTestToCheck = Nothing
                FftlCheck.QATestSummaryData = Nothing
                FftlBase.QATestSummaryData = Nothing
                xgcFFTLChecks.DataRows.Clear()
                ' LoadTestGrid appends rows, which is why DataRows is cleared just before it.
                LoadTestGrid()
            End If
        End If
    End Sub

    ' Public property to export test data from editor
    Public ReadOnly Property QATests() As List(Of XmlQACert.TestSummaryData) Implements IQATestEditor.QATests
        Get
            ' Collects the CheckSummary of each row in imported, report, then created order. Rows
            ' whose summary is Nothing are skipped, such as a row dropped by RecalculateSummary or
            ' one whose evaluation could not be built.
            Dim tsd As New List(Of XmlQACert.TestSummaryData)
            For Each fqad As QAUI_FFTL_RowTagData In mfqadImportedFFTLChecks
                If fqad.CheckSummary IsNot Nothing Then tsd.Add(fqad.CheckSummary)
            Next
            For Each fqad As QAUI_FFTL_RowTagData In mfqadReportFFTLChecks
                If fqad.CheckSummary IsNot Nothing Then tsd.Add(fqad.CheckSummary)
            Next
            For Each fqad As QAUI_FFTL_RowTagData In mfqadCreatedFFTLChecks
                If fqad.CheckSummary IsNot Nothing Then tsd.Add(fqad.CheckSummary)
            Next
            Return tsd
        End Get
    End Property
#End Region


#Region " FFTL Test Grid - Display and Selection Subs "
    ''' <summary>
    ''' There are two layouts of the top grid: check rows with test ID, system and result columns,
    ''' or a single wrapped Description column for conflicts.
    ''' </summary>
    Private Enum GridDisplay
        FFTLCheckTest = 0
        FFTLCheckConflict = 1
    End Enum

    ''' <summary>
    ''' Starting toolbar state. Delete is disabled, SetExclusionButtons(Nothing) hides the exclusion
    ''' toggles, and both cancel buttons and progress bars stay hidden until a worker runs.
    ''' </summary>
    Private Sub InitializeToolStripItems()
        tsbDelete.Enabled = False
        SetExclusionButtons(Nothing)
        tsbChecksCancel.Visible = False
        tspbChecksProgress.Visible = False
        tsbSummaryCancel.Visible = False
        tspbSummaryProgress.Visible = False
    End Sub

    ''' <summary>
    ''' Rebuilds the top grid for the given layout, starting from xgcFFTLChecks.Clear and re-adding
    ''' a header row and the layout's columns. Callers fill it afterwards with LoadTestGrid or
    ''' LoadConflictGrid to match the layout.
    ''' </summary>
    Private Sub InitializeFFTLCheckGrid(ByVal displayType As GridDisplay)
        ' Clear grid for initial setup
        xgcFFTLChecks.Clear()
        ' Single-row selection with no cell navigation. Code that reads selection takes only
        ' SelectedRows(0).
        xgcFFTLChecks.AllowCellNavigation = False
        xgcFFTLChecks.SelectionMode = SelectionMode.One
        xgcFFTLChecks.Trimming = StringTrimming.EllipsisCharacter
        xgcFFTLChecks.ScrollBars = Xceed.Grid.GridScrollBars.None
        Select Case displayType
            Case GridDisplay.FFTLCheckTest
                ' Add Column Headers for Unit Test DisplayType
                Dim ColumnManagerRow2 As New Xceed.Grid.ColumnManagerRow
                ColumnManagerRow2.AllowCellNavigation = True
                ColumnManagerRow2.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
                ColumnManagerRow2.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                xgcFFTLChecks.FixedHeaderRows.Add(ColumnManagerRow2)

                Dim XceedTextColumn As Xceed.Grid.Column
                XceedTextColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_TESTID)
                XceedTextColumn.Title = "Test ID"
                XceedTextColumn.ReadOnly = True
                XceedTextColumn.Width = 120
                xgcFFTLChecks.Columns.Add(XceedTextColumn)

                XceedTextColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_MID)
                XceedTextColumn.Title = "System ID"
                XceedTextColumn.ReadOnly = True
                XceedTextColumn.Width = 120
                xgcFFTLChecks.Columns.Add(XceedTextColumn)

                XceedTextColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_TESTRESULT)
                XceedTextColumn.Title = "Test Result"
                XceedTextColumn.ReadOnly = True
                XceedTextColumn.Width = 120
                xgcFFTLChecks.Columns.Add(XceedTextColumn)

            ' The conflict layout has only the Description column, wrapped by word. Cells
            ' addressed with any other key are absent while this layout is active.
            Case GridDisplay.FFTLCheckConflict
                ' Add Column Headers for Conflict DisplayType
                Dim ColumnManagerRow2 As New Xceed.Grid.ColumnManagerRow
                ColumnManagerRow2.AllowCellNavigation = True
                ColumnManagerRow2.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
                ColumnManagerRow2.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                xgcFFTLChecks.FixedHeaderRows.Add(ColumnManagerRow2)

                Dim XceedTextColumn As Xceed.Grid.Column
                XceedTextColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_DESCRIPTION)
                XceedTextColumn.Title = MCONST_XGCFIELD_DESCRIPTION
                XceedTextColumn.ReadOnly = True
                XceedTextColumn.Width = 300
                XceedTextColumn.Trimming = StringTrimming.Word
                XceedTextColumn.ClipPartialLine = False
                XceedTextColumn.WordWrap = True
                xgcFFTLChecks.Columns.Add(XceedTextColumn)

        End Select
    End Sub

    ''' <summary>
    ''' Sets up the hourly grid once, from the constructor. It adds a timestamp column, three text
    ''' columns using mComparer and three read-only Boolean flag columns. ChangeHourlyColTitles
    ''' later renames only the value and load titles.
    ''' </summary>
    Private Sub InitializeFFTLDataGrid()
        xgcFFTLHourlyData.Clear()
        xgcFFTLHourlyData.AllowCellNavigation = False
        xgcFFTLHourlyData.SelectionMode = SelectionMode.One
        xgcFFTLHourlyData.Trimming = StringTrimming.EllipsisCharacter
        xgcFFTLHourlyData.ScrollBars = Xceed.Grid.GridScrollBars.None

        ' Add Column Headers for Data DisplayType
        Dim ColumnManagerRow2 As New Xceed.Grid.ColumnManagerRow
        ColumnManagerRow2.AllowCellNavigation = True
        ColumnManagerRow2.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
        ColumnManagerRow2.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        xgcFFTLHourlyData.FixedHeaderRows.Add(ColumnManagerRow2)

        Dim xceedDateColumn As Xceed.Grid.Column
        xceedDateColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_TSTAMP, GetType(Date))
        ' Hour resolution, the same pattern the CSV export uses for its timestamp.
        xceedDateColumn.FormatSpecifier = "yyyy/MM/dd HH"
        xceedDateColumn.Title = "Time"
        xceedDateColumn.ReadOnly = True
        xceedDateColumn.Width = 120
        xgcFFTLHourlyData.Columns.Add(xceedDateColumn)

        Dim xceedTextColumn As Xceed.Grid.Column
        xceedTextColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_FLOWVALUE)
        xceedTextColumn.Title = "Value"
        xceedTextColumn.ReadOnly = True
        xceedTextColumn.Width = 100
        xceedTextColumn.DataComparer = mComparer
        xgcFFTLHourlyData.Columns.Add(xceedTextColumn)

        xceedTextColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_LOADVALUE)
        xceedTextColumn.Title = "Load"
        xceedTextColumn.ReadOnly = True
        xceedTextColumn.Width = 100
        xceedTextColumn.DataComparer = mComparer
        xgcFFTLHourlyData.Columns.Add(xceedTextColumn)

        xceedTextColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_ERROR)
        xceedTextColumn.Title = MCONST_XGCFIELD_ERROR
        xceedTextColumn.ReadOnly = True
        xceedTextColumn.Width = 100
        xceedTextColumn.DataComparer = mComparer
        xgcFFTLHourlyData.Columns.Add(xceedTextColumn)

        Dim xceedBoolColumn As Xceed.Grid.Column
        xceedBoolColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_COFIRE, GetType(Boolean))
        xceedBoolColumn.Title = "Cofiring"
        xceedBoolColumn.ReadOnly = True
        xceedBoolColumn.Width = 60
        xgcFFTLHourlyData.Columns.Add(xceedBoolColumn)

        xceedBoolColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_RAMPING, GetType(Boolean))
        xceedBoolColumn.Title = MCONST_XGCFIELD_RAMPING
        xceedBoolColumn.ReadOnly = True
        xceedBoolColumn.Width = 60
        xgcFFTLHourlyData.Columns.Add(xceedBoolColumn)

        xceedBoolColumn = New Xceed.Grid.Column(MCONST_XGCFIELD_LOWLOAD, GetType(Boolean))
        xceedBoolColumn.Title = "Low Load"
        xceedBoolColumn.ReadOnly = True
        xceedBoolColumn.Width = 60
        xgcFFTLHourlyData.Columns.Add(xceedBoolColumn)
    End Sub
#End Region

#Region " Load Top Grid With Fuel Flow-to-Load Checks "
    ''' <summary>
    ''' Adds one row for each check with a CheckSummary from the report, imported and created lists,
    ''' in that order, and tags each row with its check. It then either shows the placeholder and
    ''' disables the row buttons, or selects the last row and loads its summaries. It appends to
    ''' DataRows, so callers clear the rows or reinitialize the grid first.
    ''' </summary>
    Private Sub LoadTestGrid()
        Dim intCount As Int32 = 0

        ' Removes a placeholder left from an earlier load. It is added again below only when no
        ' row is added.
        xgcFFTLChecks.HeaderRows.Clear()

        ' Load Report Created testresults
        If mfqadReportFFTLChecks IsNot Nothing Then
            Dim curData As Xceed.Grid.DataRow
            For Each qaMainData As QAUI_FFTL_RowTagData In mfqadReportFFTLChecks
                If qaMainData.CheckSummary IsNot Nothing Then
                    ' Add new row to dpg
                    curData = xgcFFTLChecks.DataRows.AddNew
                    ' The tag is the list entry itself, not a copy, so edits through the editors
                    ' and exclusion toggles change the object QATests returns.
                    curData.Tag = qaMainData

                    ' Load User Interface with data
                    curData.Cells(MCONST_XGCFIELD_TESTID).Value = qaMainData.CheckSummary.TestNumber
                    curData.Cells(MCONST_XGCFIELD_MID).Value = qaMainData.CheckSummary.MonitoringSystemID
                    ' An undefined result shows as an empty cell; any other code shows its first
                    ' enum name via FirstEnumName.
                    If qaMainData.CheckSummary.TestResultCode <> XmlQACert.TestSummaryTestResultCodeType._UNDEFINED Then
                        curData.Cells(MCONST_XGCFIELD_TESTRESULT).Value = Common.General.FirstEnumName(qaMainData.CheckSummary.TestResultCode)
                    Else
                        curData.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                    End If
                    curData.IsSelected = False
                    intCount += 1
                    ' EndEdit commits the new row; the same per-row steps repeat for the imported
                    ' and created lists below.
                    curData.EndEdit()
                End If
            Next
        End If

        ' Load imported testresults
        If mfqadImportedFFTLChecks IsNot Nothing Then
            Dim curData As Xceed.Grid.DataRow
            For Each qaMainData As QAUI_FFTL_RowTagData In mfqadImportedFFTLChecks
                If qaMainData.CheckSummary IsNot Nothing Then
                    ' Add new row to dpg
                    curData = xgcFFTLChecks.DataRows.AddNew
                    curData.Tag = qaMainData

                    ' Load User Interface with data
                    curData.Cells(MCONST_XGCFIELD_TESTID).Value = qaMainData.CheckSummary.TestNumber
                    curData.Cells(MCONST_XGCFIELD_MID).Value = qaMainData.CheckSummary.MonitoringSystemID
                    If qaMainData.CheckSummary.TestResultCode <> XmlQACert.TestSummaryTestResultCodeType._UNDEFINED Then
                        curData.Cells(MCONST_XGCFIELD_TESTRESULT).Value = Common.General.FirstEnumName(qaMainData.CheckSummary.TestResultCode)
                    Else
                        curData.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                    End If
                    curData.IsSelected = False
                    intCount += 1
                    curData.EndEdit()
                End If
            Next
        End If

        ' Load user created testresults
        If mfqadCreatedFFTLChecks IsNot Nothing Then
            Dim curData As Xceed.Grid.DataRow
            For Each qaMainData As QAUI_FFTL_RowTagData In mfqadCreatedFFTLChecks
                If qaMainData.CheckSummary IsNot Nothing Then
                    ' Add new row to dpg
                    curData = xgcFFTLChecks.DataRows.AddNew
                    curData.Tag = qaMainData

                    ' Load User Interface with data
                    curData.Cells(MCONST_XGCFIELD_TESTID).Value = qaMainData.CheckSummary.TestNumber
                    curData.Cells(MCONST_XGCFIELD_MID).Value = qaMainData.CheckSummary.MonitoringSystemID
                    If qaMainData.CheckSummary.TestResultCode <> XmlQACert.TestSummaryTestResultCodeType._UNDEFINED Then
                        curData.Cells(MCONST_XGCFIELD_TESTRESULT).Value = Common.General.FirstEnumName(qaMainData.CheckSummary.TestResultCode)
                    Else
                        curData.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                    End If
                    curData.IsSelected = False
                    intCount += 1
                    curData.EndEdit()
                End If
            Next
        End If

        ' If there are no rows selectable then add in a NO ROWS FOUND row.
        If intCount = 0 Then
            ' intCount counts only rows added here, so lists whose checks all have a Nothing
            ' summary still show the placeholder.
            xgcFFTLChecks.HeaderRows.Add(MCONST_XGCROW_NOCHECKS)

            ' Set all states such that no data is being shown
            FftlCheck.QATestSummaryData = Nothing
            ' With no rows every editor is cleared and each row-dependent button is disabled, so
            ' no action can reach an absent tag.
            FftlBase.QATestSummaryData = Nothing
            tsbDelete.Enabled = False
            tsbEvaluate.Enabled = False
            tsbData.Enabled = False
            tsbBaseline.Enabled = False
            SetExclusionButtons(Nothing)
        Else
            ' Find last row and select it.
            For intX As Integer = 0 To xgcFFTLChecks.DataRows.Count - 2
                xgcFFTLChecks.DataRows(intX).IsSelected = False
            Next
            xgcFFTLChecks.CurrentRow = xgcFFTLChecks.DataRows(xgcFFTLChecks.DataRows.Count - 1)
            If xgcFFTLChecks.CurrentRow.CanBeSelected Then xgcFFTLChecks.CurrentRow.IsSelected = True

            ' Load checks for highlighted row.
            Dim qaCheck As QAUI_FFTL_RowTagData = TryCast(xgcFFTLChecks.CurrentRow.Tag, QAUI_FFTL_RowTagData)
            ' Button enablement follows what the check holds: Evaluate needs a check summary, Data
            ' needs hourly data and Baseline needs a baseline summary.
            If qaCheck IsNot Nothing Then
                FftlCheck.QATestSummaryData = qaCheck.CheckSummary
                FftlBase.QATestSummaryData = qaCheck.BaselineSummary
                tsbEvaluate.Enabled = (FftlCheck.QATestSummaryData IsNot Nothing)
                tsbData.Enabled = (qaCheck.Data IsNot Nothing)
                tsbBaseline.Enabled = (FftlBase.QATestSummaryData IsNot Nothing)
                SetExclusionButtons(qaCheck)
            Else
                FftlCheck.QATestSummaryData = Nothing
                FftlBase.QATestSummaryData = Nothing
                tsbEvaluate.Enabled = False
                tsbData.Enabled = False
                tsbBaseline.Enabled = False
                SetExclusionButtons(qaCheck)
            End If
            ' Set that data delete is allowed
            tsbDelete.Enabled = True
        End If
    End Sub
#End Region

#Region " Load Bottom Grid With Fuel Flow-to-Load Data "
    ''' <summary>
    ''' Relabels the hourly value and load columns from the baseline's unit codes. Specific titles
    ''' appear only when the GHR unit code is defined, and the fuel-flow-to-load unit code then
    ''' takes precedence over it. A missing baseline gives the generic Value and Load.
    ''' </summary>
    Private Sub ChangeHourlyColTitles(ByVal base As XmlQACert.FuelFlowToLoadBaselineData)
        Dim xgcValueCol As Xceed.Grid.Column = xgcFFTLHourlyData.Columns(MCONST_XGCFIELD_FLOWVALUE)
        Dim xgcLoadCol As Xceed.Grid.Column = xgcFFTLHourlyData.Columns(MCONST_XGCFIELD_LOADVALUE)

        ' Example: a baseline with a defined GHR code and FuelFlowToLoadUOMCode Item2 gives Fuel
        ' lb and Load MW. The same baseline with that code undefined falls to the GHR code, where
        ' Fuel_Btu_Load_lb gives Fuel mmBtu and Load klb.
        If base Is Nothing OrElse base.GHRUnitsOfMeasureCode = XmlQACert.GHRUnitsOfMeasureCodeType._UNDEFINED Then
            xgcValueCol.Title = "Value"
            xgcLoadCol.Title = "Load"
            Exit Sub
        End If

        ' The titles for these codes match the column names the CSV export writes for the same
        ' codes.
        If base.FuelFlowToLoadUOMCode <> XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType._UNDEFINED Then
            Select Case base.FuelFlowToLoadUOMCode
                Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType._UNDEFINED
                    xgcValueCol.Title = "Value"
                    xgcLoadCol.Title = "Load"
                Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item1
                    xgcValueCol.Title = "Fuel hscf"
                    xgcLoadCol.Title = "Load MW"
                Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item4
                    xgcValueCol.Title = "Fuel hscf"
                    xgcLoadCol.Title = "Load klb"
                Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item2
                    xgcValueCol.Title = "Fuel lb"
                    xgcLoadCol.Title = "Load MW"
                Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item5
                    xgcValueCol.Title = "Fuel lb"
                    xgcLoadCol.Title = "Load klb"
                Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item3
                    xgcValueCol.Title = "Fuel gal"
                    xgcLoadCol.Title = "Load MW"
                Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item6
                    xgcValueCol.Title = "Fuel gal"
                    xgcLoadCol.Title = "Load klb"
                Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item7
                    xgcValueCol.Title = "Fuel hscf"
                    xgcLoadCol.Title = "Load mmBtu"
                Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item8
                    xgcValueCol.Title = "Fuel lb"
                    xgcLoadCol.Title = "Load mmBtu"
                Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item9
                    xgcValueCol.Title = "Fuel gal"
                    xgcLoadCol.Title = "Load mmBtu"
            End Select
        ElseIf base.GHRUnitsOfMeasureCode <> XmlQACert.GHRUnitsOfMeasureCodeType._UNDEFINED Then
            ' The GHR unit codes label the fuel column in mmBtu and pick MW, klb or mmBtu for
            ' load.
            Select Case base.GHRUnitsOfMeasureCode
                Case XmlQACert.GHRUnitsOfMeasureCodeType._UNDEFINED
                    xgcValueCol.Title = "Value"
                    xgcLoadCol.Title = "Load"
                Case XmlQACert.GHRUnitsOfMeasureCodeType.Fuel_Btu_Load_KW
                    xgcValueCol.Title = "Fuel mmBtu"
                    xgcLoadCol.Title = "Load MW"
                Case XmlQACert.GHRUnitsOfMeasureCodeType.Fuel_Btu_Load_lb
                    xgcValueCol.Title = "Fuel mmBtu"
                    xgcLoadCol.Title = "Load klb"
                Case XmlQACert.GHRUnitsOfMeasureCodeType.Fuel_Btu_Load_kbtu
                    xgcValueCol.Title = "Fuel mmBtu"
                    xgcLoadCol.Title = "Load mmBtu"
            End Select
        Else
            xgcValueCol.Title = "Value"
            xgcLoadCol.Title = "Load"
        End If
    End Sub

    ''' <summary>
    ''' Fills the hourly grid for mFFTLTestToCheck from its Data dictionary. Each parameter array is
    ''' looked up by a key built from the plan's ORIS code, the row's unit or pipe ID and the fuel
    ''' code, so UnitPipe and FuelSystem must be set on the row. The load array's length sets the
    ''' number of hours, and an hour gets a row only when the flow MODC array has a value there.
    ''' </summary>
    Private Sub LoadHourlyDataGrid()
        ' Determine key parameters.
        ' Get data for key parameters for values in given quarter.
        ' then add to data grid.
        ' If parameters are missing then data is not complete.

        If mFFTLTestToCheck IsNot Nothing AndAlso mFFTLTestToCheck.Data IsNot Nothing Then
            ' TryCast yields Nothing when a key is absent or the stored array has another type.
            ' The loop below runs only when the load array was found, and it reads every other
            ' array at the same index, so they are expected to share its length.
            Dim flowColumn As Common.General.DPANumeric(Of Common.General.TermiteDecimal) = TryCast(mFFTLTestToCheck.Data.ItemOrNothing( _
             QACertMain.DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_, mFFTLTestToCheck.UnitPipe.ID_, mFFTLTestToCheck.FuelSystem.FuelCode, QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.FlowValue)), _
             Common.General.DPANumeric(Of Common.General.TermiteDecimal))
            Dim ghrColumn As Common.General.DPANumeric(Of Common.General.TermiteDecimal) = TryCast(mFFTLTestToCheck.Data.ItemOrNothing( _
             QACertMain.DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_, mFFTLTestToCheck.UnitPipe.ID_, mFFTLTestToCheck.FuelSystem.FuelCode, QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.FlowMODC)), _
             Common.General.DPANumeric(Of Common.General.TermiteDecimal))
            Dim loadColumn As Common.General.DPANumeric(Of Common.General.TermiteDecimal) = TryCast(mFFTLTestToCheck.Data.ItemOrNothing( _
             QACertMain.DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_, mFFTLTestToCheck.UnitPipe.ID_, mFFTLTestToCheck.FuelSystem.FuelCode, QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.LoadValue)), _
             Common.General.DPANumeric(Of Common.General.TermiteDecimal))
            Dim errorColumn As Common.General.DPANumeric(Of Common.General.TermiteDecimal) = TryCast(mFFTLTestToCheck.Data.ItemOrNothing( _
             QACertMain.DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_, mFFTLTestToCheck.UnitPipe.ID_, mFFTLTestToCheck.FuelSystem.FuelCode, QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.FFTLError)), _
             Common.General.DPANumeric(Of Common.General.TermiteDecimal))
            Dim cofireColumn As Common.General.DPA(Of Boolean) = TryCast(mFFTLTestToCheck.Data.ItemOrNothing( _
             QACertMain.DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_, mFFTLTestToCheck.UnitPipe.ID_, mFFTLTestToCheck.FuelSystem.FuelCode, QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.IsCoFire)), _
             Common.General.DPA(Of Boolean))
            Dim rampingColumn As Common.General.DPA(Of Boolean) = TryCast(mFFTLTestToCheck.Data.ItemOrNothing( _
             QACertMain.DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_, mFFTLTestToCheck.UnitPipe.ID_, mFFTLTestToCheck.FuelSystem.FuelCode, QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.IsRamping)), _
             Common.General.DPA(Of Boolean))
            Dim lowloadColumn As Common.General.DPA(Of Boolean) = TryCast(mFFTLTestToCheck.Data.ItemOrNothing( _
             QACertMain.DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_, mFFTLTestToCheck.UnitPipe.ID_, mFFTLTestToCheck.FuelSystem.FuelCode, QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.IsLowLoad)), _
             Common.General.DPA(Of Boolean))

            ' Old rows are removed before the titles change, so the previous check's values never
            ' appear under the new units.
            xgcFFTLHourlyData.DataRows.Clear()

            ' Setup grid columns
            If mFFTLTestToCheck.BaselineSummary IsNot Nothing AndAlso mFFTLTestToCheck.BaselineSummary.Items.Count > 0 Then
                ' Only the first baseline item sets the titles. If that item is not
                ' FuelFlowToLoadBaselineData, TryCast passes Nothing and the generic titles apply.
                ChangeHourlyColTitles(TryCast(mFFTLTestToCheck.BaselineSummary.Items(0), XmlQACert.FuelFlowToLoadBaselineData))
            Else
                ChangeHourlyColTitles(Nothing)
            End If

            If loadColumn IsNot Nothing Then
                For intX As Integer = 0 To loadColumn.Count - 1
                    Dim datTime As Date = loadColumn.TimestampForIndex(intX)
                    Dim nmdGHR As Common.General.TermiteDecimal = ghrColumn.GetValue(intX)
                    ' MODC 0 with flow 120 shows 120. MODC 0 with no flow value, or any nonzero
                    ' MODC, shows NOT QA. An hour with no MODC value gets no row at all.
                    If nmdGHR.HasValue Then
                        Dim dtaNewRow As Xceed.Grid.DataRow = xgcFFTLHourlyData.DataRows.AddNew
                        dtaNewRow.Cells(MCONST_XGCFIELD_TSTAMP).Value = datTime
                        If nmdGHR.GetValueOrDefault = 0 Then
                            Dim nmdFlow As Common.General.TermiteDecimal = flowColumn.GetValue(intX)
                            Dim strFlow As String
                            If nmdFlow.HasValue Then
                                strFlow = nmdFlow.GetValueOrDefault.ToString
                            Else
                                strFlow = "NOT QA"
                            End If
                            dtaNewRow.Cells(MCONST_XGCFIELD_FLOWVALUE).Value = strFlow
                        Else
                            dtaNewRow.Cells(MCONST_XGCFIELD_FLOWVALUE).Value = "NOT QA"
                        End If
                        ' An empty load value shows as the type's default rather than NOT QA,
                        ' unlike the flow and error cells.
                        dtaNewRow.Cells(MCONST_XGCFIELD_LOADVALUE).Value = loadColumn.GetValue(intX).GetValueOrDefault.ToString
                        Dim nmdError As Common.General.TermiteDecimal = errorColumn.GetValue(intX)
                        Dim strError As String
                        If nmdError.HasValue Then
                            strError = nmdError.GetValueOrDefault.ToString
                        Else
                            strError = "NOT QA"
                        End If
                        dtaNewRow.Cells(MCONST_XGCFIELD_ERROR).Value = strError
                        ' Flag cells take the Boolean at the same index and fill the Boolean
                        ' columns set up in InitializeFFTLDataGrid.
                        dtaNewRow.Cells(MCONST_XGCFIELD_COFIRE).Value = cofireColumn.GetValue(intX)
                        dtaNewRow.Cells(MCONST_XGCFIELD_RAMPING).Value = rampingColumn.GetValue(intX)
                        dtaNewRow.Cells(MCONST_XGCFIELD_LOWLOAD).Value = lowloadColumn.GetValue(intX)
                        dtaNewRow.EndEdit()
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs CheckFFTLAnalysis on the captured check and its baseline, each as a one-item list, and
    ''' lists each returned conflict's Description in the top grid. It expects the conflict layout
    ''' and an empty DataRows. With no captured check the conflict list stays empty and the
    ''' no-conflicts placeholder shows.
    ''' </summary>
    Private Sub LoadConflictGrid()
        Dim lstConflicts As New List(Of QACertMain.DataCheck_FFTL.FFTLConflicts)

        ' Run check conflict code
        If mFFTLTestToCheck IsNot Nothing Then
            Dim lstSummaryData As New List(Of XmlQACert.TestSummaryData)
            lstSummaryData.Add(mFFTLTestToCheck.CheckSummary)
            Dim lstFFTL As New List(Of XmlQACert.TestSummaryData)
            ' The baseline list gets one entry even when BaselineSummary is Nothing.
            lstFFTL.Add(mFFTLTestToCheck.BaselineSummary)
            QACertMain.DataCheck_FFTL.CheckFFTLAnalysis(mmpMonPlan, lstSummaryData, lstFFTL, lstConflicts)
        End If

        ' Parse Records List into datagrid.
        Dim rowCount As Integer = 0
        ' Drops a placeholder from an earlier load before deciding whether to add it again.
        xgcFFTLChecks.HeaderRows.Clear()

        For Each conflict As QACertMain.DataCheck_FFTL.FFTLConflicts In lstConflicts
            ' Add new row to dpg
            Dim curData As Xceed.Grid.DataRow
            ' Conflict rows carry no Tag, so selection handlers and Delete find nothing to act on
            ' while this layout is shown.
            curData = xgcFFTLChecks.DataRows.AddNew
            curData.Cells(MCONST_XGCFIELD_DESCRIPTION).Value = conflict.Description
            rowCount += 1
            curData.EndEdit()
        Next

        ' test for no records found and append comment
        If rowCount = 0 Then
            xgcFFTLChecks.HeaderRows.Add(MCONST_XGCROW_NOCONFLICTS)
        End If
    End Sub
#End Region


#Region " Baseline and Test Creation Grid Handlers "
    ''' this sub creates the testresult
    Private Sub tsbCreate_Click(sender As System.Object, e As System.EventArgs) Handles tsbCreate.Click
        ' Called when user clicks top toolbar Create btn.
        ' Ask the user to select a fuel system to create the check for.

        ' Determine max date for monitoring system
        Dim quarterendDate As Nullable(Of Date) = Nothing
        ' The last date of the inputs' quarter is passed to SelectFuelSystem with the plan.
        ' Without inputs it stays Nothing.
        If memmInputs IsNot Nothing Then quarterendDate = Common.General.CalendarRoutines.GetLastDateTimeInQuarter(memmInputs.FirstDateInQuarter)

        Dim msusp As QAUIUtilities.MonSysUSP_Selection = QAUIUtilities.SelectFuelSystem(mmpMonPlan, quarterendDate, True)

        ' A Nothing selection leaves the editor unchanged; otherwise the create runs in the
        ' background.
        If msusp IsNot Nothing Then
            CreateFFTLCheck(msusp)
        End If
    End Sub

    ''' <summary>
    ''' Locks navigation, the view toggles, delete and create, shows the check progress bar and
    ''' clears both editors, then starts a worker with a snapshot of the form state.
    ''' BGW_CreateFFTLChecksComplete restores these controls, so a change to the locked set must be
    ''' mirrored there.
    ''' </summary>
    Private Sub CreateFFTLCheck(ByVal monsys As QAUIUtilities.MonSysUSP_Selection)

        ' Set backgroundworker up to start work
        Me.Cursor = Cursors.WaitCursor
        tsbNext.Enabled = False
        tsbPrevious.Enabled = False
        tsbEvaluate.Enabled = False
        tsbData.Checked = False
        tsbData.Enabled = False
        tsbBaseline.Checked = False
        tsbBaseline.Enabled = False
        SetExclusionButtons(Nothing)
        tsbDelete.Enabled = False
        tsbCreate.Enabled = False
        tsbChecksCancel.Visible = True
        ' The bar is reset to zero so progress from an earlier run is not shown.
        tspbChecksProgress.Value = 0
        tspbChecksProgress.Visible = True
        FftlCheck.QATestSummaryData = Nothing
        FftlBase.QATestSummaryData = Nothing

        If monsys IsNot Nothing Then
            ' The worker is added to mBackGroundWorkers before it starts so its completion is
            ' accepted. The cancel button handler is attached for each worker and detached again
            ' on completion.
            Dim BGW As New System.ComponentModel.BackgroundWorker
            ' Say to report progress
            BGW.WorkerReportsProgress = True
            ' Say ok to cancel
            BGW.WorkerSupportsCancellation = True

            ' add to collection
            mBackGroundWorkers.Add(BGW)
            ' Add method to call when work completes
            AddHandler BGW.DoWork, AddressOf BGW_CreateFFTLChecksMain
            AddHandler BGW.RunWorkerCompleted, AddressOf BGW_CreateFFTLChecksComplete
            AddHandler BGW.ProgressChanged, AddressOf BGW_CreateFFTLChecksProgress
            AddHandler tsbChecksCancel.Click, AddressOf BGW_CreateFFTLChecksCancel

            ' Combine parameters into type safe var array for CLR overhead simplicity
            Dim bgwArgs As New BGW_CreateFFTLArgs(mmpMonPlan, monsys.UnitStackPipe, monsys.MonitorSystem.MID_, memmInputs, mtsdBaselines, mdpaReportData)
            ' mdpaReportData from an earlier successful create travels in the arguments. When it
            ' is set, the worker skips the emissions steps and reuses it.
            BGW.RunWorkerAsync(bgwArgs)
        End If
    End Sub

    ''' <summary>
    ''' DoWork body, run on a worker thread. It builds report data by running the emissions steps or
    ''' reuses cached data, obtains a history folder and chooses a baseline with
    ''' FindFFTLBaselineToUse. It then evaluates the check with GetFFTLEvaluation, adds a next-test
    ''' comment and returns a results object holding the new row. Cancellation is polled between
    ''' steps and sets e.Cancel, which makes the completed handler ignore the result.
    ''' </summary>
    Private Sub BGW_CreateFFTLChecksMain(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' create a data set to use in creating checks
        Dim BGW As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
        Dim bgwArgs As BGW_CreateFFTLArgs = TryCast(e.Argument, BGW_CreateFFTLArgs)
        Dim bgwResults As New BGW_CreateFFTLResults
        ' Starting at Failed means any early exit reports failure. The value becomes None only
        ' after a row is built with no earlier error recorded.
        bgwResults.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.Failed

        ' Without a worker or arguments there is nothing to run; the Failed result is returned at
        ' once.
        If BGW Is Nothing OrElse bgwArgs Is Nothing Then
            e.Result = bgwResults
            Exit Sub
        End If

        ' The folder is set by the pipeline on success; otherwise it is left Nothing so it is
        ' parsed from the official data folder further down.
        Dim hfHistoryFolder As Breeze.OfficialData.HistoryFolder = Nothing

        ' Report data is rebuilt only when none was cached by an earlier create.
        If bgwArgs.ReportData Is Nothing Then
            Dim bolMainReturn As Boolean
            ' Create new QA Report instance.
            Dim emFFTLCheck As New EmissionsMain.Main
            ' The pipeline runs with the inputs passed in the arguments, so its report data covers
            ' the quarter those inputs name.
            emFFTLCheck.InputOptions = bgwArgs.EmissionMainOptions

            ''''''''''''''''''''''''''''''''''''''
            ' Run application processing routines
            Try
                ' Steps run in a fixed order, each chained with AndAlso so that once one returns
                ' False the later chained steps are not called. A cancellation between steps sets
                ' e.Cancel and forces the result False. Progress climbs 12, 25, 38, 50, 62, 75,
                ' then 80 for the four preparation steps, 90 and 100.
                tspbSummaryProgress.ToolTipText = "Loading CeDAR Data Interface"
                ' Step 01 - Load CEDAR
                bolMainReturn = emFFTLCheck.Step01_LoadCedarDI()
                BGW.ReportProgress(12)

                ' Step 02 - Load Monitoring Plan
                If Not BGW.CancellationPending Then
                    bolMainReturn = bolMainReturn AndAlso emFFTLCheck.Step02_LoadMonPlan()
                    BGW.ReportProgress(25)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Step 03 - Verify Inputs
                tspbSummaryProgress.ToolTipText = "Verifying Input Options"
                If Not BGW.CancellationPending Then
                    bolMainReturn = bolMainReturn AndAlso emFFTLCheck.Step03_VerifyInputOptions()
                    BGW.ReportProgress(38)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Step 04 - Copy inputs to data object 
                tspbSummaryProgress.ToolTipText = "Copying Input Options"
                If Not BGW.CancellationPending Then
                    bolMainReturn = bolMainReturn AndAlso emFFTLCheck.Step04_CopyInputOptions()
                    BGW.ReportProgress(50)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Step 05 - Load hourly configuration
                tspbSummaryProgress.ToolTipText = "Loading Breeze Hourly Configuration"
                If Not BGW.CancellationPending Then
                    bolMainReturn = bolMainReturn AndAlso emFFTLCheck.Step05_LoadBreezeHourlyConfig()
                    ' Copies ReportsAcidRainProgram_ from the freshly loaded plan onto the plan in
                    ' the arguments. That plan is the one passed to FindFFTLBaselineToUse and
                    ' GetFFTLEvaluation below.
                    bgwArgs.MonitoringPlan.ReportsAcidRainProgram_ = emFFTLCheck.MonPlan.ReportsAcidRainProgram_

                    BGW.ReportProgress(62)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Step 06 - Import Raw data
                tspbSummaryProgress.ToolTipText = "Importing Raw Hourly Data"
                If Not BGW.CancellationPending Then
                    bolMainReturn = bolMainReturn AndAlso emFFTLCheck.Step06_ImportRawHourlyData()
                    BGW.ReportProgress(75)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Step 13 - Prepare Unit Data
                tspbSummaryProgress.ToolTipText = "Preparing Unit Data"
                If Not BGW.CancellationPending Then
                    bolMainReturn = bolMainReturn AndAlso emFFTLCheck.Step13_PrepareHourlyUnitData()
                    BGW.ReportProgress(80)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Step 14 - Prepare Hourly Data
                If Not BGW.CancellationPending Then
                    ' Steps 14 to 16 report the same 80 as step 13, so the bar does not move while
                    ' they run.
                    bolMainReturn = bolMainReturn AndAlso emFFTLCheck.Step14_PrepareHourlyData_AppendixD()
                    BGW.ReportProgress(80)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Step 15 - Load history data
                If Not BGW.CancellationPending Then
                    bolMainReturn = bolMainReturn AndAlso emFFTLCheck.Step15_Load3YearsHistoryData_AppendixD()
                    BGW.ReportProgress(80)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Step 16 - Prepare Hourly Data - Complete
                If Not BGW.CancellationPending Then
                    bolMainReturn = bolMainReturn AndAlso emFFTLCheck.Step16_PrepareHourlyData_AppendixD()
                    BGW.ReportProgress(80)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Step 17 - Prepare CEM hourly data
                tspbSummaryProgress.ToolTipText = "Preparing CEM Data"
                If Not BGW.CancellationPending Then
                    ' Steps 17 and 19 are not chained into bolMainReturn, so they run even after
                    ' an earlier step returned False, and their return does not affect success.
                    ' Step 18 runs with no cancellation check.
                    emFFTLCheck.Step17_PrepareHourlyData_CEM()
                    BGW.ReportProgress(90)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Step 18 - Load CEM history data
                emFFTLCheck.Step18_Load3YearsHistoryData_CEM()

                ' Step 19 - Prepare CEM hourly data
                tspbSummaryProgress.ToolTipText = "Preparing CEM Data"
                If Not BGW.CancellationPending Then
                    emFFTLCheck.Step19_PrepareHourlyData_CEM()
                    BGW.ReportProgress(100)
                Else
                    e.Cancel = True
                    bolMainReturn = False
                End If

                ' Clears the tooltip on the checks progress bar; the step tooltips above were
                ' written to the summary progress bar.
                tspbChecksProgress.ToolTipText = ""
                ' Check for normal completion or something failed or maybe the user hit Cancel.
                If bolMainReturn Then
                    'Assign completed data to WIP variables
                    bgwResults.ReportData = emFFTLCheck.ReportHourlyData
                    ' On success the report data and the history folder already loaded by the
                    ' pipeline are reused, so the folder is not parsed a second time below.
                    hfHistoryFolder = emFFTLCheck.HistoryData.Loader.Folder
                Else
                    ' Log it to user, then stay on current display type
                    bgwResults.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.ReportCreationError
                    ' A failed or cancelled run leaves no report data, so the completed handler
                    ' caches nothing.
                    bgwResults.ReportData = Nothing
                    hfHistoryFolder = Nothing
                End If
            Catch ex As Exception
                ' An exception from any step is reported and recorded as a report failure.
                ' Execution continues past the Try, so the history and baseline steps still run.
                Common.General.MessageRaising.RaiseMessage( _
                 Common.General.SeverityLevel.s3_Error, _
                "BUIQA-0032", _
                 String.Format("Error in creating emissions data: " & ex.Message))
                bgwResults.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.ReportCreationError
                bgwResults.ReportData = Nothing
                hfHistoryFolder = Nothing
            End Try
        Else
            ' Cached report data skips the pipeline. The history folder is left Nothing so it is
            ' parsed below.
            bgwResults.ReportData = bgwArgs.ReportData
            hfHistoryFolder = Nothing
        End If

        ' Do this if report data set is available or new report data was created
        If hfHistoryFolder Is Nothing Then
            ' Load official data folder
            hfHistoryFolder = New Breeze.OfficialData.HistoryFolder(memmInputs.BreezeOfficialDataFolder)
            ' If ParseFiles returns False or throws, the folder is left Nothing and
            ' HistoryParseError is recorded. The worker still continues, and FindFFTLBaselineToUse
            ' then has only the caller's baselines to choose from.
            Try
                If Not hfHistoryFolder.ParseFiles Then
                    hfHistoryFolder = Nothing
                    bgwResults.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.HistoryParseError
                End If
            Catch ex As Exception
                Common.General.MessageRaising.RaiseMessage( _
                 Common.General.SeverityLevel.s3_Error, _
                 "BUIQA-0033", _
                 String.Format("Error in parsing history folder: " & ex.Message))
                bgwResults.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.HistoryParseError
                ' The report data is also cleared, so even a successful pipeline run yields no
                ' cacheable data after a parse exception.
                bgwResults.ReportData = Nothing
                hfHistoryFolder = Nothing
            End Try
        End If

        ' The system is looked up on the chosen unit or pipe by its MID. When it is not found the
        ' result is Nothing, and the completed handler shows its generic failure message.
        Dim fuelSystem As XmlMonPlan.MonitoringSystemData = bgwArgs.UnitPipe.FindMonSystem_(bgwArgs.MonitorID)
        If fuelSystem IsNot Nothing Then

            ' Row data is built even when no baseline was found, so the result carries a row; the
            ' error recorded earlier decides whether it is kept.
            Dim miqadData As New QAUI_FFTL_RowTagData

            ' Add new fuel flowmeter to bottom of grid
            If Not BGW.CancellationPending Then

                ' Get a new baseline summary item
                Dim tsd As XmlQACert.TestSummaryData = Me.FindFFTLBaselineToUse( _
                 bgwArgs.MonitoringPlan, _
                 bgwArgs.UnitPipe, _
                 bgwArgs.MonitorID, _
                 bgwArgs.EmissionMainOptions, _
                 hfHistoryFolder, _
                 bgwArgs.Baselines)
                ' A missing baseline records BaselineDeterminationError, but evaluation below
                ' still runs with tsd set to Nothing.
                If tsd Is Nothing Then
                    Common.General.MessageRaising.RaiseMessage( _
                 Common.General.SeverityLevel.s3_Error, _
                 Common.General.UserDisplayLevel.u1_UserError, _
                 "BUIQA-0034", _
                 String.Format("Unable to find any Fuel flow-to-Load baseline data for system '{0}'.", bgwArgs.MonitorID))
                    bgwResults.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.BaselineDeterminationError
                End If

                '' hour column, average val, cofire, Lowload, ramp, corr data, corr data * monload high, (corr data * monload high* (1+nox appduncert)(x)corrdata>base + base)/corrdata 
                Dim ffftlData As New Common.General.DPADictionary
                ' ffftlData is handed to GetFFTLEvaluation and then stored as the row's Data.
                ' LoadHourlyDataGrid, the CSV export and RecalculateSummary read the hourly arrays
                ' from it.
                Dim ffftlEval As XmlQACert.TestSummaryData = QACertMain.DataPrep_FFTL.GetFFTLEvaluation( _
                    bgwArgs.MonitoringPlan, bgwArgs.UnitPipe, bgwArgs.MonitorID, _
                    tsd, bgwResults.ReportData, ffftlData, True, True, True)

                ' Each check evaluated here gets reason code QA before the due-date comment is
                ' worked out.
                If ffftlEval IsNot Nothing Then
                    ' Set the test reason code to new "missed requirement"
                    ffftlEval.TestReasonCode = XmlQACert.TestReasonCodeType.QA

                    ' Calculate when next test is due and report back on results

                    ' Calculate dyn and stat quarter difference
                    Dim firstDateInLastBaselineTest As Nullable(Of Date) = Nothing
                    ' The baseline's begin hour is reduced to its quarter start, which anchors the
                    ' next-test date. Without a baseline or begin hour no comment is written.
                    If tsd IsNot Nothing AndAlso tsd.BeginDateHour_.HasValue Then
                        firstDateInLastBaselineTest = Common.General.CalendarRoutines.GetFirstDateInQuarter(tsd.BeginDateHour_.Value)
                    End If
                    Dim firstDateInLastCheckTest As Nullable(Of Date) = ffftlEval.FirstDateInQuarter_
                    If firstDateInLastBaselineTest.HasValue AndAlso firstDateInLastCheckTest.HasValue Then
                        ' The due quarter is 5 * 12 = 60 months after the start of the baseline's
                        ' quarter. When the baseline began exactly at that quarter start, the date
                        ' is moved with GetFirstDateInPreviousQuarter.
                        Dim firstDateInNextTest As Date = firstDateInLastBaselineTest.Value.AddMonths(5 * 12)
                        ' Adjust for start and end of year
                        If firstDateInLastBaselineTest.Value = tsd.BeginDateHour_.Value Then
                            firstDateInNextTest = Common.General.CalendarRoutines.GetFirstDateInPreviousQuarter(firstDateInNextTest)
                        End If

                        ' Quarter gap between the due date and the check's quarter: the year
                        ' difference times 4 plus the quarter-number difference. Example: due in
                        ' year Y quarter 2 with the check in year Y-1 quarter 4 gives 4 + 2 - 4 =
                        ' 2. A FAILED check forces 0, so no due-date comment is written.
                        Dim quarterDiffDyn As Integer = (firstDateInNextTest.Year - firstDateInLastCheckTest.Value.Year) * 4 _
                            + Common.General.CalendarRoutines.GetQuarterNumber(firstDateInNextTest) _
                            - Common.General.CalendarRoutines.GetQuarterNumber(firstDateInLastCheckTest.Value)
                        If ffftlEval.TestResultCode = XmlQACert.TestSummaryTestResultCodeType.FAILED Then
                            quarterDiffDyn = 0
                        End If

                        ' A gap of 1 writes the next-quarter wording and 2 through 20 write the
                        ' count of quarters. Zero, negative gaps or 21 and above leave TestComment
                        ' untouched.
                        If quarterDiffDyn = 1 Then            ' Next qtr failed to if passed last qtr else dqtr=0 for other failures
                            ffftlEval.TestComment = String.Format( _
                                "Fuel flowmeter QA tests/inspections for system '{0}' will be required NEXT QUARTER ({1} Q{2}).  FFTL baseline test ID '{3}' started in {4} Q{5}.", _
                                tsd.MonitoringSystemID, _
                                firstDateInNextTest.Year, _
                                Common.General.CalendarRoutines.GetQuarterNumber(firstDateInNextTest), _
                                tsd.TestNumber, _
                                firstDateInLastBaselineTest.Value.Year, _
                                Common.General.CalendarRoutines.GetQuarterNumber(firstDateInLastBaselineTest.Value))
                        ElseIf quarterDiffDyn < 21 AndAlso quarterDiffDyn > 0 Then
                            ffftlEval.TestComment = String.Format( _
                                "The next fuel flowmeter QA tests/inspections for system '{0}' will be required in {1} quarters ({2} Q{3}) or sooner.  FFTL baseline test ID '{4}' started in {5} Q{6}.", _
                                tsd.MonitoringSystemID, _
                                quarterDiffDyn, _
                                firstDateInNextTest.Year, _
                                Common.General.CalendarRoutines.GetQuarterNumber(firstDateInNextTest), _
                                tsd.TestNumber, _
                                firstDateInLastBaselineTest.Value.Year, _
                                Common.General.CalendarRoutines.GetQuarterNumber(firstDateInLastBaselineTest.Value))
                        End If
                    End If

                Else
                    ' No evaluation is reported, but a row is still built below with a Nothing
                    ' CheckSummary, which LoadTestGrid and QATests then skip.
                    Common.General.MessageRaising.RaiseMessage( _
                      Common.General.SeverityLevel.s3_Error, _
                      Common.General.UserDisplayLevel.u3_EmployeeError, _
                      "BUIQA-0035", _
                      String.Format("Unable to create Fuel Flow-to-Load Analysis for system '{0}'.", fuelSystem.MonitoringSystemID))
                End If


                ' Create new grid row
                miqadData.UnitPipe = bgwArgs.UnitPipe
                ' The row keeps the chosen unit or pipe and system, which LoadHourlyDataGrid,
                ' RecalculateSummary and the CSV export need to build data keys.
                miqadData.FuelSystem = fuelSystem
                miqadData.CheckSummary = ffftlEval
                miqadData.BaselineSummary = tsd
                miqadData.Data = ffftlData
                ' A new row starts with all three exclusions on, the same as the defaults of
                ' QAUI_FFTL_RowTagData.
                miqadData.ExcludeCoFire = True
                miqadData.ExcludeRamping = True
                miqadData.ExcludeLowLoad = True
                miqadData.CheckSummary = ffftlEval
                bgwResults.CheckData = miqadData
                ' A report, history-folder or baseline error recorded earlier stays, so the
                ' completed handler shows it instead of adding the row.
                If bgwResults.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.Failed Then bgwResults.ErrorType = BGW_CreateFFTLResults.FFTLCreateErrorType.None

            Else
                ' The cancelled run still sets e.Result below, but the completed handler does not
                ' read it once e.Cancelled is True.
                e.Cancel = True
            End If

            e.Result = bgwResults

        Else
            ' A missing fuel system returns no results object, which the completed handler treats
            ' like any other failure.
            e.Result = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs after the worker ends. For a BackgroundWorker started from the UI thread this event is
    ''' raised on that thread, so controls are updated here. A worker no longer in
    ''' mBackGroundWorkers is ignored. The row is added and report data cached only for ErrorType
    ''' None; the handler then detaches events, rebuilds the grid and restores the controls
    ''' CreateFFTLCheck locked.
    ''' </summary>
    Private Sub BGW_CreateFFTLChecksComplete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim bgwResults As BGW_CreateFFTLResults = Nothing
        Dim BGW As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)

        ' test to see if new data load started.
        If mBackGroundWorkers.Contains(BGW) Then

            ' e.Result is not read when the run was cancelled or threw, because reading it then
            ' raises an exception. The cached report data is dropped as well.
            If e.Cancelled OrElse e.Error IsNot Nothing Then
                mdpaReportData = Nothing
            Else
                bgwResults = TryCast(e.Result, BGW_CreateFFTLResults)
            End If

            If bgwResults Is Nothing Then
                MsgBox("Unable to create Fuel Flow-to-Load check.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Else
                ' Error types other than None leave the lists and cache unchanged and only show a
                ' message. Failed has no case, so it shows nothing.
                Select Case bgwResults.ErrorType
                    Case BGW_CreateFFTLResults.FFTLCreateErrorType.ReportCreationError
                        MsgBox("Unable to determine report data for Fuel Flow-to-Load check.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    Case BGW_CreateFFTLResults.FFTLCreateErrorType.HistoryParseError
                        MsgBox("Unable to to create Fuel Flow-to-Load check, error in parsing official data folder.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    Case BGW_CreateFFTLResults.FFTLCreateErrorType.BaselineDeterminationError
                        MsgBox("No baseline data found in official data folder.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    Case BGW_CreateFFTLResults.FFTLCreateErrorType.None
                        ' Work did not fail so process the results.
                        mfqadReportFFTLChecks.Add(bgwResults.CheckData)
                        ' Caching this report data lets the next create skip the emissions steps
                        ' until inputs change or a run fails.
                        mdpaReportData = bgwResults.ReportData
                End Select
            End If

            ' Handlers are detached from the finished worker and it leaves the list, so a late
            ' event from it is not processed twice.
            If BGW IsNot Nothing Then
                RemoveHandler BGW.DoWork, AddressOf BGW_CreateFFTLChecksMain
                RemoveHandler BGW.RunWorkerCompleted, AddressOf BGW_CreateFFTLChecksComplete
                RemoveHandler BGW.ProgressChanged, AddressOf BGW_CreateFFTLChecksProgress
                RemoveHandler tsbChecksCancel.Click, AddressOf BGW_CreateFFTLChecksCancel
                mBackGroundWorkers.Remove(BGW)
            Else
                Common.General.MessageRaising.RaiseMessage( _
                 Common.General.SeverityLevel.s1_InternalError, _
                 "BUIQA-0036", _
                 "Lost reference to background worker, this should not happen!")
            End If

            ' The grid is rebuilt from the lists so the new check appears and the last row becomes
            ' current.
            xgcFFTLChecks.DataRows.Clear()
            LoadTestGrid()
            tspbChecksProgress.Visible = False
            tsbChecksCancel.Visible = False
            tsbDelete.Enabled = True
            tsbCreate.Enabled = True
            ' Data, Baseline and Evaluate are enabled whenever any row exists, overriding what
            ' LoadTestGrid set from the selected check.
            tsbData.Enabled = (xgcFFTLChecks.DataRows.Count > 0)
            tsbBaseline.Enabled = tsbData.Enabled
            tsbEvaluate.Enabled = tsbData.Enabled
            tsbNext.Enabled = True
            tsbPrevious.Enabled = True
            Me.Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Moves the checks progress bar to the percentage the worker reported.
    ''' </summary>
    Private Sub BGW_CreateFFTLChecksProgress(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        tspbChecksProgress.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Requests cancellation of each worker in mBackGroundWorkers. The create worker checks the
    ''' request between its steps.
    ''' </summary>
    Private Sub BGW_CreateFFTLChecksCancel(ByVal sender As Object, ByVal e As System.EventArgs)
        For Each bgw As System.ComponentModel.BackgroundWorker In mBackGroundWorkers
            bgw.CancelAsync()
        Next
    End Sub

    ''' This function finds the newest baseline for the selected system to use in creating the test
    Private Function FindFFTLBaselineToUse(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, ByVal MID As String, _
             ByVal inputs As EmissionsMain.InputOptions, ByVal hf As Breeze.OfficialData.HistoryFolder, _
             ByVal baselines As List(Of XmlQACert.TestSummaryData)) As XmlQACert.TestSummaryData

        ' Two candidates are gathered. tsdGood is the last entry in the caller's baselines that
        ' matches the baseline test type, MID and unit or pipe. tsdLast is the last history entry
        ' for this MID in the folder's sorted list, limited to the quarter's last hour. tsdLast is
        ' the default.
        Dim tsdBase As XmlQACert.TestSummaryData = Nothing         ' Baseline to use
        Dim tsdGood As XmlQACert.TestSummaryData = Nothing         ' Baseline passed to form originally
        Dim tsdLast As XmlQACert.TestSummaryData = Nothing         ' Last Baseline found in history file
        Dim histBaselines As IList(Of XmlQACert.TestSummaryData) = Nothing

        ' Find available data in official data sources
        If hf IsNot Nothing Then
            ' The history lookup needs a parsed folder; with none, only the caller's baselines can
            ' be chosen.
            histBaselines = hf.QACertFiles.GetTestSummarySortedList(mp.ORISCode_, usp.ID_, XmlQACert.TestTypeCodeType.Baseline_Fuel_Flow_to_Load, inputs.LastDateTimeInQuarter, _
             OfficialData.HistoryQACertFileCollection.QATestReturnOptions.AllTests).Values
        End If

        If baselines IsNot Nothing Then
            For Each tsd As XmlQACert.TestSummaryData In baselines
                ' An entry must match all three, so a baseline for the same MID on another unit or
                ' pipe is skipped.
                If tsd.TestTypeCode = XmlQACert.TestTypeCodeType.Baseline_Fuel_Flow_to_Load AndAlso _
                 tsd.MonitoringSystemID = MID AndAlso tsd.USPID = usp.ID_ Then
                    tsdGood = tsd
                End If
            Next
        End If

        If histBaselines IsNot Nothing Then
            For Each tsd As XmlQACert.TestSummaryData In histBaselines
                ' For FFTL only one type of QA test for Baseline for each fuel on each unit.
                If tsd.MonitoringSystemID = MID Then tsdLast = tsd
            Next
        End If

        ' determine newer record for use.
        tsdBase = tsdLast
        ' tsdGood is chosen when it has an end hour and either no history baseline exists or the
        ' history one has an end hour no later than it. Equal end hours pick tsdGood. A history
        ' baseline without an end hour is kept, and a caller baseline without one is never chosen.
        If tsdGood IsNot Nothing AndAlso tsdGood.EndDateHour_.HasValue Then
            If tsdLast Is Nothing OrElse (tsdLast.EndDateHour_.HasValue AndAlso tsdGood.EndDateHour_.Value >= tsdLast.EndDateHour_.Value) Then
                tsdBase = tsdGood
            End If
        End If

        Return tsdBase
    End Function
#End Region

#Region " Test Summary Button Handlers "
    ''' <summary>
    ''' Switches the top grid between check rows and the conflict list for the selected check.
    ''' Entering captures the selected row's tag, hides navigation, create and delete, and disables
    ''' Data and Baseline. Leaving rebuilds the check rows and reselects the captured check by
    ''' reference.
    ''' </summary>
    Private Sub tsbEvaluate_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbEvaluate.CheckStateChanged
        If tsbEvaluate.CheckState = CheckState.Checked Then
            ' Entering Evaluation mode
            ' Clear selected fuel system storage variable
            mFFTLTestToCheck = Nothing

            ' Check for validation error
            If Not FftlCheck.ValidateChildren Then
                ' Invalid input in the summary editor cancels entry by unchecking again. That runs
                ' the leaving branch, which rebuilds the check grid and selects its last row.
                tsbEvaluate.Checked = False
                Exit Sub
            End If

            ' Disable next button
            tsbNext.Enabled = False
            tsbPrevious.Enabled = False

            ' Disable bottom data grid button
            tsbData.CheckState = CheckState.Unchecked
            ' Unchecking Data and Baseline fires their handlers, so the summary panel is showing
            ' before the grid switches.
            tsbBaseline.CheckState = CheckState.Unchecked
            tsbData.Enabled = False
            tsbBaseline.Enabled = False

            ' hide next / previous  / create / delete
            ToolStripSeparator2.Visible = False
            ToolStripSeparator3.Visible = False
            tsbNext.Visible = False
            tsbPrevious.Visible = False
            tsbCreate.Visible = False
            tsbDelete.Visible = False

            ' Set title
            tslFFTLChecks.Text = "Evaluation"

            ' Capture highlighted value
            mFFTLTestToCheck = TryCast(xgcFFTLChecks.SelectedRows(0).Tag, QAUI_FFTL_RowTagData)
            ' The grid switches to the conflict layout before LoadConflictGrid, which writes only
            ' the Description cell.
            InitializeFFTLCheckGrid(GridDisplay.FFTLCheckConflict)
            LoadConflictGrid()
        Else
            ' Return to test display
            InitializeFFTLCheckGrid(GridDisplay.FFTLCheckTest)
            ' InitializeFFTLCheckGrid has just removed the conflict rows, so LoadTestGrid starts
            ' from an empty grid.
            LoadTestGrid()

            ' select old row if exists
            Do While xgcFFTLChecks.SelectedRows.Count > 0
                ' LoadTestGrid selects the last row; that selection is removed before the captured
                ' check is searched for.
                xgcFFTLChecks.SelectedRows(0).IsSelected = False
            Loop

            ' if there is a previously selected fuelsystem
            If mFFTLTestToCheck IsNot Nothing Then
                Dim rowCandidate As Xceed.Grid.Row
                Dim blnDone As Boolean = False
                Dim intRow As Integer = 0
                ' Linear search by reference: the first row whose tag is the captured check is
                ' selected, made current and scrolled into view. If that check was removed
                ' meanwhile, no row is selected.
                Do While blnDone = False AndAlso intRow < xgcFFTLChecks.DataRows.Count
                    rowCandidate = xgcFFTLChecks.DataRows(intRow)
                    If TryCast(xgcFFTLChecks.DataRows(intRow).Tag, QAUI_FFTL_RowTagData) Is mFFTLTestToCheck Then
                        blnDone = True
                        If rowCandidate.CanBeSelected Then rowCandidate.IsSelected = True
                        If rowCandidate.CanBeCurrent Then xgcFFTLChecks.CurrentRow = rowCandidate
                        rowCandidate.BringIntoView()
                    Else
                        intRow += 1
                    End If
                Loop
            End If

            ' Enable next button
            tsbNext.Enabled = True
            tsbPrevious.Enabled = True

            ' Enable button
            tsbData.Enabled = True
            ' Data and Baseline are re-enabled without checking the row, unlike the per-row
            ' enablement in LoadTestGrid.
            tsbBaseline.Enabled = True

            ' Set buttons to visible
            ToolStripSeparator2.Visible = True
            ToolStripSeparator3.Visible = True
            tsbNext.Visible = True
            tsbPrevious.Visible = True
            tsbCreate.Visible = True
            tsbDelete.Visible = True

            ' Set title
            tslFFTLChecks.Text = "Fuel Flow-to-Load Checks"
        End If
    End Sub

    ''' <summary>
    ''' Shows the hourly data panel for the selected check and locks the top grid and editing
    ''' buttons while it is up. Unchecking returns to the summary panel.
    ''' </summary>
    Private Sub tsbData_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbData.CheckStateChanged
        ' Unchecking Baseline first runs its handler, which re-enables buttons that this branch
        ' then disables again.
        If tsbData.CheckState = CheckState.Checked Then
            ' Data button has been pressed, change display accordingly.

            ' Disable other buttons
            tsbBaseline.Checked = False

            ' Disable next and previous button
            tsbNext.Enabled = False
            tsbPrevious.Enabled = False

            ' Disable other buttons
            tsbEvaluate.Enabled = False

            ' Disable create and delete
            tsbCreate.Enabled = False
            tsbDelete.Enabled = False

            ' Disable Grid object
            xgcFFTLChecks.Enabled = False

            ' Change display
            Me.Cursor = Cursors.WaitCursor
            ' Capture highlighted value
            mFFTLTestToCheck = TryCast(xgcFFTLChecks.SelectedRows(0).Tag, QAUI_FFTL_RowTagData)

            ' Change visibility settings
            pnlFFTLTestSummary.Visible = False
            pnlFFTLBaseline.Visible = False
            pnlFFTLTestData.Visible = True

            ' If shift key is pushed then export data and baseline to csv - data must also be in memory
            If mFFTLTestToCheck IsNot Nothing AndAlso My.Computer.Keyboard.ShiftKeyDown Then
                ' Only the first baseline item is passed, for the header units. The file goes to a
                ' Logs folder under BreezeWorkingFolder, and the export runs on its own worker, so
                ' the grid loads without waiting for it.
                Dim basedata As XmlQACert.FuelFlowToLoadBaselineData = Nothing
                If mFFTLTestToCheck.BaselineSummary IsNot Nothing AndAlso mFFTLTestToCheck.BaselineSummary.Items.Count > 0 Then
                    basedata = TryCast(mFFTLTestToCheck.BaselineSummary.Items(0), XmlQACert.FuelFlowToLoadBaselineData)
                End If
                ' ExportDataToCSV returns without writing when the row has no hourly data or any
                ' parameter array is missing.
                ExportDataToCSV(mmpMonPlan.ORISCode_, mFFTLTestToCheck.UnitPipe.ID_, mFFTLTestToCheck.FuelSystem.MID_, mFFTLTestToCheck.FuelSystem.FuelCode, _
                 IO.Path.Combine(memmInputs.BreezeWorkingFolder, "Logs"), basedata, mFFTLTestToCheck.Data)
            End If

            ' Change grid data
            LoadHourlyDataGrid()
            Me.Cursor = Cursors.Default
        Else
            ' Return to stack data screen
            tsbEvaluate.Enabled = Not tsbBaseline.Checked

            '' Hide all but tests screen
            pnlFFTLTestData.Visible = False
            ' Hiding both other panels restores the summary view whatever state the Baseline
            ' toggle left.
            pnlFFTLBaseline.Visible = False
            pnlFFTLTestSummary.Visible = True

            ' Enable next button
            tsbNext.Enabled = True
            tsbPrevious.Enabled = True

            ' Enable create and delete
            tsbCreate.Enabled = True
            tsbDelete.Enabled = True

            ' Enable Grid object
            xgcFFTLChecks.Enabled = True

            ' Enable buttons
            tsbEvaluate.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the baseline panel and locks navigation, create, delete and Evaluate while checked.
    ''' Unchecking Data first makes the Data handler restore its own state. Unchecking returns to
    ''' the summary panel and re-enables Data and the navigation buttons.
    ''' </summary>
    Private Sub tsbBaseline_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbBaseline.CheckStateChanged
        If tsbBaseline.CheckState = CheckState.Checked Then
            ' Baseline button has been pressed, change display accordingly.
            tsbData.Checked = False

            ' Disable next , previous, create and delete button
            tsbNext.Enabled = False
            tsbPrevious.Enabled = False
            tsbCreate.Enabled = False
            tsbDelete.Enabled = False

            ' Disable other buttons
            tsbEvaluate.Enabled = False

            ' Change visibility settings
            pnlFFTLTestSummary.Visible = False
            pnlFFTLTestData.Visible = False
            pnlFFTLBaseline.Visible = True

        Else
            ' Return to stack data screen
            tsbEvaluate.Enabled = Not tsbData.Checked
            ' Data is re-enabled without checking whether the row holds hourly data.
            tsbData.Enabled = True

            ' Change visibility settings
            pnlFFTLTestData.Visible = False
            pnlFFTLBaseline.Visible = False
            pnlFFTLTestSummary.Visible = True

            ' Enable next,previous, create and delete button
            tsbPrevious.Enabled = True
            tsbNext.Enabled = True
            tsbCreate.Enabled = True
            tsbDelete.Enabled = True
        End If
    End Sub
#End Region

#Region " Test Summary Grid Handler Subs "
    ' This sub handles updates to the grid of test results in the middle grid.
    ' Only LOF requirement is that the comment be editable - but this would be applying
    ' it to the entire test - not on a comment by comment basis...
    Private Sub FftlCheck_DataEdited(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FftlCheck.DataEdited
        ' Outside evaluation, copies the current test number, system ID and result of the current
        ' row's CheckSummary into its cells, so the top grid follows edits made in the summary
        ' editor. In evaluation the conflicts are recomputed instead.
        If tsbEvaluate.CheckState <> CheckState.Checked Then
            Dim row As Xceed.Grid.DataRow = TryCast(xgcFFTLChecks.CurrentRow, Xceed.Grid.DataRow)
            If row IsNot Nothing Then
                Dim fqadData As QAUI_FFTL_RowTagData = TryCast(row.Tag, QAUI_FFTL_RowTagData)
                If fqadData IsNot Nothing Then
                    Dim qaData As XmlQACert.TestSummaryData = fqadData.CheckSummary
                    If qaData IsNot Nothing Then
                        row.Cells(MCONST_XGCFIELD_TESTID).Value = qaData.TestNumber
                        row.Cells(MCONST_XGCFIELD_MID).Value = qaData.MonitoringSystemID
                        If qaData.TestResultCode <> XmlQACert.TestSummaryTestResultCodeType._UNDEFINED Then
                            row.Cells(MCONST_XGCFIELD_TESTRESULT).Value = Common.General.FirstEnumName(qaData.TestResultCode)
                        Else
                            row.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                        End If
                    End If
                End If
            End If
        ElseIf mFFTLTestToCheck IsNot Nothing Then
            ' Edit is in conflict evaluation mode, update checks by recalculating conflicts
            xgcFFTLChecks.DataRows.Clear()
            ' DataRows was cleared just before this, because LoadConflictGrid only appends rows.
            LoadConflictGrid()
        End If
    End Sub

    ''' when data is selected in top grid then update charts
    Private Sub xgcFFTLChecks_SelectedRowsChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xgcFFTLChecks.SelectedRowsChanged
        ' if button pressed then load data into display
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLChecks.SelectedRows.Count > 0 Then
            ' Selection changes are ignored in evaluation, where the top grid holds conflict rows
            ' without tags. FftlCheck follows every other selection, while the baseline editor and
            ' button enablement change only when no view toggle is checked.
            Dim qamdCurData As QAUI_FFTL_RowTagData = TryCast(xgcFFTLChecks.SelectedRows(0).Tag, QAUI_FFTL_RowTagData)
            If qamdCurData IsNot Nothing Then
                FftlCheck.QATestSummaryData = qamdCurData.CheckSummary
                If tsbEvaluate.CheckState <> CheckState.Checked AndAlso tsbData.CheckState <> CheckState.Checked AndAlso tsbBaseline.CheckState <> CheckState.Checked Then
                    FftlBase.QATestSummaryData = qamdCurData.BaselineSummary
                    tsbEvaluate.Enabled = (qamdCurData.CheckSummary IsNot Nothing)
                    tsbData.Enabled = (qamdCurData.Data IsNot Nothing)
                    tsbBaseline.Enabled = (qamdCurData.BaselineSummary IsNot Nothing)
                End If
                ' The exclusion toggles and their hour counts are refreshed from the same row.
                SetExclusionButtons(qamdCurData)
            Else
                FftlCheck.QATestSummaryData = Nothing
                FftlBase.QATestSummaryData = Nothing
                tsbEvaluate.Enabled = False
                tsbData.Enabled = False
                tsbBaseline.Enabled = False
                SetExclusionButtons(qamdCurData)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Moves the selection one row down when the summary editor validates; at the last row nothing
    ''' changes. The new selection loads the row's summaries through
    ''' xgcFFTLChecks_SelectedRowsChanged.
    ''' </summary>
    Private Sub tsbNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNext.Click
        Dim currentRow As Xceed.Grid.DataRow = TryCast(xgcFFTLChecks.CurrentRow, Xceed.Grid.DataRow)
        If currentRow IsNot Nothing AndAlso FftlCheck.ValidateChildren Then
            Dim rowIndex As Integer = xgcFFTLChecks.DataRows.IndexOf(currentRow)

            ' increment if it will not push to the next cell
            If rowIndex < xgcFFTLChecks.DataRows.Count - 1 Then
                currentRow.IsSelected = False
                currentRow = xgcFFTLChecks.DataRows(rowIndex + 1)
                If currentRow.CanBeSelected Then currentRow.IsSelected = True
                If currentRow.CanBeCurrent Then xgcFFTLChecks.CurrentRow = currentRow
                currentRow.BringIntoView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as tsbNext_Click in the other direction; at the first row nothing changes.
    ''' </summary>
    Private Sub tsbPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrevious.Click
        Dim currentRow As Xceed.Grid.DataRow = TryCast(xgcFFTLChecks.CurrentRow, Xceed.Grid.DataRow)
        If currentRow IsNot Nothing AndAlso FftlCheck.ValidateChildren Then
            Dim rowIndex As Integer = xgcFFTLChecks.DataRows.IndexOf(currentRow)

            ' decrement if it will not push past the first cell
            If rowIndex > 0 Then
                currentRow.IsSelected = False
                currentRow = xgcFFTLChecks.DataRows(rowIndex - 1)
                If currentRow.CanBeSelected Then currentRow.IsSelected = True
                If currentRow.CanBeCurrent Then xgcFFTLChecks.CurrentRow = currentRow
                currentRow.BringIntoView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the current row's check from whichever of the three lists holds it and deletes the
    ''' row, then selects a neighbour. An emptied grid is rebuilt by LoadTestGrid to show the
    ''' placeholder.
    ''' </summary>
    Private Sub tsbDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDelete.Click
        Dim currentRow As Xceed.Grid.DataRow = TryCast(xgcFFTLChecks.CurrentRow, Xceed.Grid.DataRow)
        If currentRow IsNot Nothing Then
            Dim index As Integer = xgcFFTLChecks.DataRows.IndexOf(currentRow)
            Dim qaData As QAUI_FFTL_RowTagData = TryCast(currentRow.Tag, QAUI_FFTL_RowTagData)

            ' Remove selected FFTL
            If mfqadImportedFFTLChecks.Contains(qaData) Then mfqadImportedFFTLChecks.Remove(qaData)
            If mfqadCreatedFFTLChecks.Contains(qaData) Then mfqadCreatedFFTLChecks.Remove(qaData)
            If mfqadReportFFTLChecks.Contains(qaData) Then mfqadReportFFTLChecks.Remove(qaData)

            ' Remove data row from grid.
            xgcFFTLChecks.DataRows.Remove(currentRow)

            If xgcFFTLChecks.DataRows.Count = 0 Then
                ' if all rows have been deleted then reinitialize grid.
                LoadTestGrid()
            Else
                ' Deleting index 2 of 5 leaves 4 rows and selects the new row at index 2. Deleting
                ' the last row selects the new last row.
                If index < xgcFFTLChecks.DataRows.Count - 1 Then
                    currentRow = xgcFFTLChecks.DataRows(index)
                    If currentRow.CanBeSelected Then currentRow.IsSelected = True
                    If currentRow.CanBeCurrent Then xgcFFTLChecks.CurrentRow = currentRow
                    currentRow.BringIntoView()
                Else
                    currentRow = xgcFFTLChecks.DataRows(xgcFFTLChecks.DataRows.Count - 1)
                    If currentRow.CanBeSelected Then currentRow.IsSelected = True
                    If currentRow.CanBeCurrent Then xgcFFTLChecks.CurrentRow = currentRow
                    currentRow.BringIntoView()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each exclusion handler copies the checked state of all three toggles to the selected check,
    ''' not only its own, then re-evaluates the check and refreshes the editors through the
    ''' selection handler. Nothing happens in evaluation or with no selection.
    ''' </summary>
    Private Sub tsbCofire_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCofire.Click
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLChecks.SelectedRows.Count > 0 Then
            Dim qaCheck As QAUI_FFTL_RowTagData = TryCast(xgcFFTLChecks.SelectedRows(0).Tag, QAUI_FFTL_RowTagData)
            qaCheck.ExcludeCoFire = tsbCofire.Checked
            qaCheck.ExcludeRamping = tsbRamping.Checked
            qaCheck.ExcludeLowLoad = tsbLowLoad.Checked

            ' Recalculate results
            RecalculateSummary(qaCheck)

            ' Refresh display
            xgcFFTLChecks_SelectedRowsChanged(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Same steps as tsbCofire_Click.
    ''' </summary>
    Private Sub tsbLowLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbLowLoad.Click
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLChecks.SelectedRows.Count > 0 Then
            Dim qaCheck As QAUI_FFTL_RowTagData = TryCast(xgcFFTLChecks.SelectedRows(0).Tag, QAUI_FFTL_RowTagData)
            qaCheck.ExcludeCoFire = tsbCofire.Checked
            qaCheck.ExcludeRamping = tsbRamping.Checked
            qaCheck.ExcludeLowLoad = tsbLowLoad.Checked

            ' Recalculate results
            RecalculateSummary(qaCheck)

            ' Refresh display
            xgcFFTLChecks_SelectedRowsChanged(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Same steps as tsbCofire_Click.
    ''' </summary>
    Private Sub tsbRamping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbRamping.Click
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLChecks.SelectedRows.Count > 0 Then
            Dim qaCheck As QAUI_FFTL_RowTagData = TryCast(xgcFFTLChecks.SelectedRows(0).Tag, QAUI_FFTL_RowTagData)
            qaCheck.ExcludeCoFire = tsbCofire.Checked
            qaCheck.ExcludeRamping = tsbRamping.Checked
            qaCheck.ExcludeLowLoad = tsbLowLoad.Checked

            ' Recalculate results
            RecalculateSummary(qaCheck)

            ' Refresh display
            xgcFFTLChecks_SelectedRowsChanged(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Shows the three exclusion toggles only for a check with hourly data, sets their checked
    ''' state from its flags, and labels each with the excluded-hour count from the check's first
    ''' FuelFlowToLoadTestData item. For example, 12 cofiring hours give the label 12 Cofire, and a
    ''' missing count or item gives 0.
    ''' </summary>
    Private Sub SetExclusionButtons(data As QAUI_FFTL_RowTagData)
        If data Is Nothing OrElse data.Data Is Nothing Then
            tsbCofire.Visible = False
            tsbRamping.Visible = False
            tsbLowLoad.Visible = False
            tssChecksExclusions.Visible = False

        Else
            tsbCofire.Visible = True
            tsbCofire.Checked = data.ExcludeCoFire
            tsbRamping.Visible = True
            tsbRamping.Checked = data.ExcludeRamping
            tsbLowLoad.Visible = True
            tsbLowLoad.Checked = data.ExcludeLowLoad
            tssChecksExclusions.Visible = True

            'update counts for all boxes
            Dim newData As XmlQACert.FuelFlowToLoadTestData = Nothing
            If data.CheckSummary IsNot Nothing AndAlso data.CheckSummary.Items.Count > 0 Then
                newData = TryCast(data.CheckSummary.Items(0), XmlQACert.FuelFlowToLoadTestData)
            End If

            If newData IsNot Nothing Then
                If newData.NumberOfHoursExcludedCofiring_.HasValue Then
                    tsbCofire.Text = String.Format("{0} Cofire", newData.NumberOfHoursExcludedCofiring_.Value)
                Else
                    tsbCofire.Text = "0 Cofire"
                End If

                If newData.NumberOfHoursExcludedRamping_.HasValue Then
                    tsbRamping.Text = String.Format("{0} Ramping", newData.NumberOfHoursExcludedRamping_.Value)
                Else
                    tsbRamping.Text = "0 Ramping"
                End If

                If newData.NumberOfHoursExcludedLowRange_.HasValue Then
                    tsbLowLoad.Text = String.Format("{0} Low Load", newData.NumberOfHoursExcludedLowRange_.Value)
                Else
                    tsbLowLoad.Text = "0 Low Load"
                End If
            Else
                tsbCofire.Text = "0 Cofire"
                tsbRamping.Text = "0 Ramping"
                tsbLowLoad.Text = "0 Low Load"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-evaluates a check after its exclusion flags change. It rewrites
    ''' CheckSummary.TestResultCode and the first FuelFlowToLoadTestData item in place, and may set
    ''' CheckSummary to Nothing. It needs Data, UnitPipe and FuelSystem set on the row. A row
    ''' whose CheckSummary was already set to Nothing is not recalculated.
    ''' </summary>
    Private Sub RecalculateSummary(ByRef fftlData As QAUI_FFTL_RowTagData)
        If fftlData IsNot Nothing AndAlso fftlData.CheckSummary IsNot Nothing Then
            ' Calculate new end of data
            Dim maxdate As Date
            ' Hours are counted only up to one hour past the baseline's end. A baseline ending at
            ' 23:00 on a day gives a limit of 00:00 the next day; with no baseline end, all data
            ' counts.
            If fftlData.BaselineSummary IsNot Nothing AndAlso fftlData.BaselineSummary.EndDateHour_.HasValue Then
                maxdate = fftlData.BaselineSummary.EndDateHour_.Value.AddHours(1)
            Else
                ' set to end of range
                maxdate = Date.MaxValue
            End If
            ' determine ffftl stuff here:
            Dim ffftlSummary As Nullable(Of QACertMain.DataPrep_FFTL.FuelFlowToLoadDataSummary) = QACertMain.DataPrep_FFTL.FuelFlowToLoadFromData( _
             fftlData.Data, mmpMonPlan.ORISCode_, _
             fftlData.UnitPipe.ID_, _
             fftlData.FuelSystem.FuelCode, _
             fftlData.ExcludeCoFire, _
             fftlData.ExcludeRamping, _
             fftlData.ExcludeLowLoad, _
             maxdate)

            If ffftlSummary.HasValue Then
                ' Evaluate error limits
                If ffftlSummary.Value.HoursUsed < 168 Then
                    ' Under 168 usable hours the result is INC when the baseline lacks an end
                    ' hour, EXC168H when used hours plus all three exclusion counts reach 168, and
                    ' FEW168H otherwise. Example: 150 used with 10 cofire, 5 ramping and 3
                    ' low-load hours totals 168, giving EXC168H; 150 used with 10 excluded gives
                    ' FEW168H.
                    If Not fftlData.BaselineSummary.EndDateHour_.HasValue Then
                        fftlData.CheckSummary.TestResultCode = XmlQACert.TestSummaryTestResultCodeType.INC
                    ElseIf ffftlSummary.Value.HoursUsed + ffftlSummary.Value.CoFireExclusionCount + ffftlSummary.Value.RampingExclusionCount + ffftlSummary.Value.LowLoadExclusionCount >= 168 Then
                        fftlData.CheckSummary.TestResultCode = XmlQACert.TestSummaryTestResultCodeType.EXC168H
                    Else
                        fftlData.CheckSummary.TestResultCode = XmlQACert.TestSummaryTestResultCodeType.FEW168H
                    End If
                Else
                    ' Evaluate error limits
                    Dim monitorLoadData As XmlMonPlan.MonitoringLoadData = Nothing
                    Dim errorTarget As Nullable(Of Decimal) = Nothing
                    ' The limit depends on the record FindMonitorLoad_ returns for the end date of
                    ' the data dictionary's first array, and on that record's maximum-load unit
                    ' code. A record without a unit code yields no limit.
                    monitorLoadData = fftlData.UnitPipe.FindMonitorLoad_(fftlData.Data.FirstItem.EndDate)
                    If monitorLoadData IsNot Nothing AndAlso monitorLoadData.MaximumLoadUnitsOfMeasureCode <> XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.novalue Then
                        Dim maxload As XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType = monitorLoadData.MaximumLoadUnitsOfMeasureCode
                        errorTarget = QACertMain.DataPrep_FFTL.FuelFlowToLoadLimit(ffftlSummary.Value.AverageUsedLoad, maxload)
                    End If

                    ' display eval and comments.
                    If Not errorTarget.HasValue AndAlso ffftlSummary.Value.HoursUsed > 0 Then
                        ' Skip test because missing eqn params.
                        fftlData.CheckSummary = Nothing
                        ' Without a limit the check is dropped by setting CheckSummary to Nothing.
                        ' That removes it from QATests and, after the refresh, disables Evaluate
                        ' for the row.
                        Common.General.MessageRaising.RaiseMessage( _
                         Common.General.SeverityLevel.s3_Error, _
                         "BUIQA-0029", _
                         "Unable to determine Fuel Flow-to-Load error limit.")
                        Exit Sub
                    Else
                        With ffftlSummary.Value
                            ' PASSED when the average difference is at or below the limit, with a
                            ' missing value read as zero. For example, a difference of 4.2 against
                            ' a limit of 10 passes and 12.5 fails.
                            If .AverageDifference.GetValueOrDefault <= errorTarget.GetValueOrDefault Then
                                fftlData.CheckSummary.TestResultCode = XmlQACert.TestSummaryTestResultCodeType.PASSED
                            Else
                                fftlData.CheckSummary.TestResultCode = XmlQACert.TestSummaryTestResultCodeType.FAILED
                            End If
                        End With
                    End If
                End If

                ' Add fact data to the test summary.
                Dim ffftlTest As XmlQACert.FuelFlowToLoadTestData = Nothing
                ' An existing first item is reused. A new item is added only when the result is
                ' not INC, because INC clears all items below.
                If fftlData.CheckSummary.Items.Count > 0 Then
                    ffftlTest = TryCast(fftlData.CheckSummary.Items(0), XmlQACert.FuelFlowToLoadTestData)
                ElseIf fftlData.CheckSummary.TestResultCode <> XmlQACert.TestSummaryTestResultCodeType.INC Then
                    ' if the data is not missing then create a data entry.
                    ffftlTest = New XmlQACert.FuelFlowToLoadTestData
                    fftlData.CheckSummary.Items.Add(ffftlTest)
                End If

                Select Case fftlData.CheckSummary.TestResultCode
                    Case XmlQACert.TestSummaryTestResultCodeType.IGNORED
                        ' Do nothing because there something has already been reported
                        Exit Sub
                    Case XmlQACert.TestSummaryTestResultCodeType.INC
                        ' All the rest of the data should be erased in the grid
                        fftlData.CheckSummary.Items.Clear()
                    Case XmlQACert.TestSummaryTestResultCodeType.FEW168H, _
                         XmlQACert.TestSummaryTestResultCodeType.EXC168H
                        If ffftlTest Is Nothing Then
                            ' Do nothing because there something has already been reported or there is missing data.
                            Exit Sub
                        End If
                        ' set fftl data
                        ffftlTest.TestBasisCode = XmlQACert.TestBasisCodeType._UNDEFINED
                        ffftlTest.NumberOfHoursUsed_ = Nothing
                        ' Report exclusion counts only for a successfully completed test
                        If fftlData.CheckSummary.TestResultCode = XmlQACert.TestSummaryTestResultCodeType.EXC168H Then
                            ' utilize the intermediate calculation values
                            If ffftlSummary.Value.CoFireExclusionCount > 0 Then
                                ffftlTest.NumberOfHoursExcludedCofiring_ = ffftlSummary.Value.CoFireExclusionCount
                            Else
                                ffftlTest.NumberOfHoursExcludedCofiring_ = Nothing
                            End If
                            If ffftlSummary.Value.RampingExclusionCount > 0 Then
                                ffftlTest.NumberOfHoursExcludedRamping_ = ffftlSummary.Value.RampingExclusionCount
                            Else
                                ffftlTest.NumberOfHoursExcludedRamping_ = Nothing
                            End If
                            If ffftlSummary.Value.LowLoadExclusionCount > 0 Then
                                ffftlTest.NumberOfHoursExcludedLowRange_ = ffftlSummary.Value.LowLoadExclusionCount
                            Else
                                ffftlTest.NumberOfHoursExcludedLowRange_ = Nothing
                            End If
                        Else
                            ' Clear the exclusion counts.
                            ffftlTest.NumberOfHoursExcludedCofiring_ = Nothing
                            ffftlTest.NumberOfHoursExcludedRamping_ = Nothing
                            ffftlTest.NumberOfHoursExcludedLowRange_ = Nothing
                        End If
                    Case XmlQACert.TestSummaryTestResultCodeType.PASSED, _
                         XmlQACert.TestSummaryTestResultCodeType.FAILED
                        If ffftlTest Is Nothing Then
                            ' Can't do maths here.
                            Exit Sub
                        End If
                        ' Set the test basis and results
                        Dim ffftlBase As XmlQACert.FuelFlowToLoadBaselineData = Nothing
                        If fftlData.BaselineSummary IsNot Nothing AndAlso fftlData.BaselineSummary.Items.Count > 0 Then
                            ffftlBase = TryCast(fftlData.BaselineSummary.Items(0), XmlQACert.FuelFlowToLoadBaselineData)
                        End If
                        ' Basis is H when the baseline has a GHR value, otherwise Q.
                        If ffftlBase IsNot Nothing AndAlso ffftlBase.BaselineGHR_.HasValue Then
                            ffftlTest.TestBasisCode = XmlQACert.TestBasisCodeType.H
                        Else
                            ffftlTest.TestBasisCode = XmlQACert.TestBasisCodeType.Q
                        End If
                        ' The average difference and used hours come from the summary. Zero
                        ' exclusion counts are stored as Nothing, so the labels in
                        ' SetExclusionButtons fall back to 0.
                        ffftlTest.AverageDifference_ = ffftlSummary.Value.AverageDifference
                        ffftlTest.NumberOfHoursUsed_ = ffftlSummary.Value.HoursUsed
                        If ffftlSummary.Value.CoFireExclusionCount > 0 Then
                            ffftlTest.NumberOfHoursExcludedCofiring_ = ffftlSummary.Value.CoFireExclusionCount
                        Else
                            ffftlTest.NumberOfHoursExcludedCofiring_ = Nothing
                        End If
                        If ffftlSummary.Value.RampingExclusionCount > 0 Then
                            ffftlTest.NumberOfHoursExcludedRamping_ = ffftlSummary.Value.RampingExclusionCount
                        Else
                            ffftlTest.NumberOfHoursExcludedRamping_ = Nothing
                        End If
                        If ffftlSummary.Value.LowLoadExclusionCount > 0 Then
                            ffftlTest.NumberOfHoursExcludedLowRange_ = ffftlSummary.Value.LowLoadExclusionCount
                        Else
                            ffftlTest.NumberOfHoursExcludedLowRange_ = Nothing
                        End If

                End Select
            Else
                ' skip record because no valid values.
                fftlData.CheckSummary = Nothing
                ' When FuelFlowToLoadFromData gives no summary the check is dropped as well, the
                ' same as for a missing limit.
                Common.General.MessageRaising.RaiseMessage( _
                    Common.General.SeverityLevel.s1_InternalError, _
                    "BUIQA-0030", _
                    "Unable to recalculate Fuel Flow-to-Load results.")
            End If
        Else
            ' Nothing is changed for a missing row or a row whose check was already dropped.
            Common.General.MessageRaising.RaiseMessage( _
             Common.General.SeverityLevel.s2_Impact, _
             "BUIQA-0031", _
             "Cannot recalculate Fuel Flow-to-Load results without data.")
        End If
    End Sub
#End Region


#Region " Export data to CSV file "

    ''' <summary>
    ''' Arguments for the export worker. FFTLData is the row's hourly dictionary, and Baseline only
    ''' chooses the CSV header units.
    ''' </summary>
    Friend Class BGW_ExportCSVDataArgs
        Friend ORISID As Integer = 0
        Friend USPID As String = ""
        Friend MonitorID As String = ""
        Friend FuelType As XmlMonPlan.SystemFuelCodeType = Nothing
        Friend WorkingFolder As String = ""
        Friend Baseline As XmlQACert.FuelFlowToLoadBaselineData = Nothing
        Friend FFTLData As Common.General.DPADictionary = Nothing
        Friend Sub New()
        End Sub

        Friend Sub New( _
         ByVal oris As Integer, ByVal unitID As String, ByVal mid As String, ByVal fuel As XmlMonPlan.SystemFuelCodeType, ByVal folder As String, _
         Optional ByVal base As XmlQACert.FuelFlowToLoadBaselineData = Nothing, Optional ByVal data As Common.General.DPADictionary = Nothing)
            ORISID = oris
            USPID = unitID
            MonitorID = mid
            FuelType = fuel
            WorkingFolder = folder
            Baseline = base
            FFTLData = data
        End Sub
    End Class

    ''' <summary>
    ''' Starts a worker that writes the row's hourly arrays to a CSV file and returns at once. The
    ''' worker joins mBackGroundWorkers, and its completion handler removes it again.
    ''' </summary>
    Private Sub ExportDataToCSV(oris As Integer, usp As String, mid As String, fuel As XmlMonPlan.SystemFuelCodeType, folder As String, _
     Optional baseline As XmlQACert.FuelFlowToLoadBaselineData = Nothing, Optional data As Common.General.DPADictionary = Nothing)

        ' Set backgroundworker up to start work
        Dim BGW As New System.ComponentModel.BackgroundWorker
        ' Say dont report progress
        BGW.WorkerReportsProgress = False
        ' Say dont cancel
        BGW.WorkerSupportsCancellation = False

        ' add to collection
        mBackGroundWorkers.Add(BGW)
        ' Add method to call when work completes
        AddHandler BGW.DoWork, AddressOf BGW_ExportCSVMain
        ' No progress or cancel handlers are attached; the export reports problems only through
        ' RaiseMessage.
        AddHandler BGW.RunWorkerCompleted, AddressOf BGW_ExportCSVComplete

        ' Combine parameters into type safe var array for CLR overhead simplicity
        Dim bgwArgs As New BGW_ExportCSVDataArgs(oris, usp, mid, fuel, folder, baseline, data)
        BGW.RunWorkerAsync(bgwArgs)
    End Sub

    ' Exports all fuel flow to load errors to a CSV
    Private Sub BGW_ExportCSVMain(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim BGW As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
        ' A missing worker, arguments, data or folder ends the export below without writing a
        ' file.
        Dim bgwArgs As BGW_ExportCSVDataArgs = TryCast(e.Argument, BGW_ExportCSVDataArgs)

        ' If there is no data to export then exit
        If BGW Is Nothing OrElse bgwArgs Is Nothing OrElse _
         bgwArgs.FFTLData Is Nothing OrElse bgwArgs.FFTLData.Count = 0 OrElse _
         String.IsNullOrEmpty(bgwArgs.WorkingFolder) Then Exit Sub

        ' Write data
        Dim lstPropNames As New Dictionary(Of QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum, String)
        Dim intDataLength As Integer = 0
        ' Date.MaxValue marks that no array has been seen yet; the first array found sets the
        ' reference dates and count.
        Dim datDateStart As Date = Date.MaxValue
        Dim datDateEnd As Date = Date.MinValue

        Dim DPN_dataFlowRate As Common.General.DPANumeric(Of Common.General.TermiteDecimal) = Nothing
        Dim DPN_dataGHR As Common.General.DPANumeric(Of Common.General.TermiteDecimal) = Nothing
        Dim DPN_dataLoad As Common.General.DPANumeric(Of Common.General.TermiteDecimal) = Nothing
        Dim DPN_dataCorrelation As Common.General.DPANumeric(Of Common.General.TermiteDecimal) = Nothing

        Dim DPA_dataCofire As Common.General.DPA(Of Boolean) = Nothing
        Dim DPA_dataRamp As Common.General.DPA(Of Boolean) = Nothing
        Dim DPA_dataLowLoad As Common.General.DPA(Of Boolean) = Nothing


        ' ensure that values exist and have the same length of array
        For Each cCurEnum As QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum In [Enum].GetValues(GetType(QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum))
            ' Each parameter of FuelFlowToLoadParamEnum must be present under its key and share
            ' the first array's begin date, end date and count, or nothing is written. For
            ' example, a load array of 2208 hours with an error array of 2207 stops the export.
            Dim strKey As String = QACertMain.DataPrep_FFTL.AssembleFFTLDataKey(bgwArgs.ORISID, bgwArgs.USPID, bgwArgs.FuelType, cCurEnum)
            If bgwArgs.FFTLData.ContainsKey(strKey) Then
                Dim idpaData As Common.General.IDPA = bgwArgs.FFTLData(strKey)
                If datDateStart = Date.MaxValue Then
                    datDateStart = idpaData.BeginDate
                    datDateEnd = idpaData.EndDate
                    intDataLength = idpaData.Count
                ElseIf datDateStart <> idpaData.BeginDate OrElse datDateEnd <> idpaData.EndDate OrElse intDataLength <> idpaData.Count Then
                    Exit Sub
                End If
                ' Each numeric parameter must be a DPANumeric of TermiteDecimal and each flag a
                ' DPA of Boolean; any other type stops the export.
                Select Case cCurEnum
                    Case QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.FlowValue
                        DPN_dataFlowRate = TryCast(idpaData, Common.General.DPANumeric(Of Common.General.TermiteDecimal))
                        If DPN_dataFlowRate Is Nothing Then Exit Sub
                    Case QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.FlowMODC
                        DPN_dataGHR = TryCast(idpaData, Common.General.DPANumeric(Of Common.General.TermiteDecimal))
                        If DPN_dataGHR Is Nothing Then Exit Sub
                    Case QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.LoadValue
                        DPN_dataLoad = TryCast(idpaData, Common.General.DPANumeric(Of Common.General.TermiteDecimal))
                        If DPN_dataLoad Is Nothing Then Exit Sub
                    Case QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.FFTLError
                        DPN_dataCorrelation = TryCast(idpaData, Common.General.DPANumeric(Of Common.General.TermiteDecimal))
                        If DPN_dataCorrelation Is Nothing Then Exit Sub
                    Case QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.IsCoFire
                        DPA_dataCofire = TryCast(idpaData, Common.General.DPA(Of Boolean))
                        If DPA_dataCofire Is Nothing Then Exit Sub
                    Case QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.IsRamping
                        DPA_dataRamp = TryCast(idpaData, Common.General.DPA(Of Boolean))
                        If DPA_dataRamp Is Nothing Then Exit Sub
                    Case QACertMain.DataPrep_FFTL.FuelFlowToLoadParamEnum.IsLowLoad
                        DPA_dataLowLoad = TryCast(idpaData, Common.General.DPA(Of Boolean))
                        If DPA_dataLowLoad Is Nothing Then Exit Sub
                End Select
            Else
                Exit Sub
            End If
        Next

        ' Open up an output file.
        ' Write out headers
        ' loop through array and create values.

        Dim csvPath As String = String.Format( _
         "FFTL Test Data {0}_{1}_{2} Gen{3:yyyy-MM-dd HH.mm.ss}.csv", _
         bgwArgs.ORISID, bgwArgs.USPID, bgwArgs.MonitorID, Date.Now)
        ' The name combines ORIS ID, unit or pipe ID, MID and the current time to the second. A
        ' missing trailing backslash on the folder is added.
        If bgwArgs.WorkingFolder.EndsWith("\") Then
            csvPath = bgwArgs.WorkingFolder & csvPath
        Else
            csvPath = bgwArgs.WorkingFolder & "\" & csvPath
        End If
        Dim st As IO.StreamWriter = Nothing
        Try
            ' The writer opens without append, so a file of the same name is replaced.
            st = New IO.StreamWriter(csvPath, False)

            ' Header units follow the same precedence as ChangeHourlyColTitles: a defined GHR code
            ' is required, and the fuel-flow-to-load code then wins. For the GHR codes the CSV
            ' names read btu with lb, kbtu or KW rather than the grid titles.
            If bgwArgs.Baseline Is Nothing OrElse bgwArgs.Baseline.GHRUnitsOfMeasureCode = XmlQACert.GHRUnitsOfMeasureCodeType._UNDEFINED Then
                st.WriteLine("Time,FuelValue,Load,Error,CoFiring,Ramping,LowLoad")
            Else
                If bgwArgs.Baseline.FuelFlowToLoadUOMCode <> XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType._UNDEFINED Then
                    Select Case bgwArgs.Baseline.FuelFlowToLoadUOMCode
                        Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType._UNDEFINED
                            st.WriteLine("Time,FuelValue,Load,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item1
                            st.WriteLine("Time,Fuel hscf,Load MW,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item4
                            st.WriteLine("Time,Fuel hscf,Load klb,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item2
                            st.WriteLine("Time,Fuel lb,Load MW,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item5
                            st.WriteLine("Time,Fuel lb,Load klb,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item3
                            st.WriteLine("Time,Fuel gal,Load MW,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item6
                            st.WriteLine("Time,Fuel gal,Load klb,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item7
                            st.WriteLine("Time,Fuel hscf,Load mmBtu,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item8
                            st.WriteLine("Time,Fuel lb,Load mmBtu,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item9
                            st.WriteLine("Time,Fuel gal,Load mmBtu,Error,CoFiring,Ramping,LowLoad")
                    End Select
                ElseIf bgwArgs.Baseline.GHRUnitsOfMeasureCode <> XmlQACert.GHRUnitsOfMeasureCodeType._UNDEFINED Then
                    Select Case bgwArgs.Baseline.GHRUnitsOfMeasureCode
                        Case XmlQACert.GHRUnitsOfMeasureCodeType._UNDEFINED
                            st.WriteLine("Time,FuelValue,Load,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.GHRUnitsOfMeasureCodeType.Fuel_Btu_Load_lb
                            st.WriteLine("Time,Fuel btu,Load lb,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.GHRUnitsOfMeasureCodeType.Fuel_Btu_Load_kbtu
                            st.WriteLine("Time,Fuel btu,Load kbtu,Error,CoFiring,Ramping,LowLoad")
                        Case XmlQACert.GHRUnitsOfMeasureCodeType.Fuel_Btu_Load_KW
                            st.WriteLine("Time,Fuel btu,Load KW,Error,CoFiring,Ramping,LowLoad")
                    End Select
                Else
                    st.WriteLine("Time,FuelValue,Load,Error,CoFiring,Ramping,LowLoad")
                End If
            End If


            ' One line per index. An hour with a flow MODC value writes seven fields, such as
            ' time,120,300,2.5,False,False,True; fuel appears only when MODC is 0 and NOT QA
            ' otherwise.
            For intIndex As Integer = 0 To intDataLength - 1
                Dim datTime As Date = DPN_dataGHR.TimestampForIndex(intIndex)
                Dim strFuel As String = ""
                Dim strOutput As String = ""

                Dim nmdGHR As Common.General.TermiteDecimal = DPN_dataGHR.GetValue(intIndex)
                If nmdGHR.HasValue Then
                    strOutput = String.Format("{0:yyyy/MM/dd HH},", datTime)
                    'Write Fuel: Hide if inexact
                    If nmdGHR.GetValueOrDefault = 0 Then
                        Dim nmdFlowRate As Common.General.TermiteDecimal = DPN_dataFlowRate.GetValue(intIndex)
                        If nmdFlowRate.HasValue Then
                            strFuel = nmdFlowRate.GetValueOrDefault.ToString
                        Else
                            strFuel = "NOT QA"
                        End If
                        strOutput = strOutput & strFuel & ","
                    Else
                        strOutput = strOutput & "NOT QA,"
                    End If
                    'Write Load
                    strOutput = strOutput & DPN_dataLoad.GetValue(intIndex).GetValueOrDefault.ToString & ","
                    'Write Error
                    Dim nmdError As Common.General.TermiteDecimal = DPN_dataCorrelation.GetValue(intIndex)
                    If nmdError.HasValue Then
                        strFuel = nmdError.GetValueOrDefault.ToString
                    Else
                        strFuel = "NOT QA"
                    End If
                    strOutput = strOutput & strFuel & ","
                    'Write Cofire
                    If DPA_dataCofire.GetValue(intIndex) Then
                        strFuel = "True"
                    Else
                        strFuel = "False"
                    End If
                    strOutput = strOutput & strFuel & ","
                    'Write Ramping
                    If DPA_dataRamp.GetValue(intIndex) Then
                        strFuel = "True"
                    Else
                        strFuel = "False"
                    End If
                    strOutput = strOutput & strFuel & ","
                    'Write Lowload
                    If DPA_dataLowLoad.GetValue(intIndex) Then
                        strFuel = "True"
                    Else
                        strFuel = "False"
                    End If
                    strOutput = strOutput & strFuel
                    'Add newline
                    st.WriteLine(strOutput)
                Else
                    ' An hour without a MODC value writes the time followed by six empty fields,
                    ' so each line keeps the header's seven columns.
                    st.WriteLine(String.Format("{0:yyyy/MM/dd HH},,,,,,", datTime))
                End If
            Next

        Catch ex As Exception
            ' Open or write failures are reported with the path; any partly written file is left
            ' in place.
            Common.General.MessageRaising.RaiseMessage( _
             Common.General.SeverityLevel.s3_Error, _
             "BUIQA-0122", _
             String.Format("Cannot write file {0}, {1}.", csvPath, ex.Message))
        Finally
            ' Closing in Finally releases the file whether writing finished or an exception was
            ' reported.
            If st IsNot Nothing Then
                st.Close()
            End If
            st = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Detaches the export handlers and drops the worker from the list. A worker already removed by
    ''' Setup is skipped.
    ''' </summary>
    Private Sub BGW_ExportCSVComplete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim BGW As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)

        ' test to see if new data load started.
        If mBackGroundWorkers.Contains(BGW) Then
            If BGW IsNot Nothing Then
                RemoveHandler BGW.DoWork, AddressOf BGW_ExportCSVMain
                RemoveHandler BGW.RunWorkerCompleted, AddressOf BGW_ExportCSVComplete
                mBackGroundWorkers.Remove(BGW)
            Else
                Common.General.MessageRaising.RaiseMessage( _
                 Common.General.SeverityLevel.s1_InternalError, _
                 "BUIQA-0123", _
                 "Lost reference to background worker, this should not happen!")
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
