' Provides an editor control for Stack Flow-to-Load (SFTL) QA checks: it lists SFTL evaluations in
' a grid and lets the user create new ones for a chosen flow system, view their hourly data or
' reference test, and evaluate them for conflicts. Setup or ChangeEmissionInputs must run first to
' supply the monitoring plan, emission input options and reference tests, and both clear the check
' lists and rebuild the grid through LoadTestGrid. Creating checks runs on a BackgroundWorker;
' when no report data is cached, the worker drives EmissionsMain through its load and preparation
' steps, then builds a high-level evaluation and, for dual-range systems, a low-level one. The
' completion handler appends the results to the report list and caches the report data for the
' next run. Each grid row's Tag holds a QAUI_SFTL_RowTagData, which the toolbar handlers read to
' fill the SftlCheck and SftlReference editors, the hourly grid, the CSV export and the conflict
' list.
Imports Xceed.Grid
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.QACertMain.DataPrep_SFTL
Imports Lantarel.Common.General
Imports Lantarel.Breeze.QACertMain
Imports System.ComponentModel
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.General

Namespace Lantarel.Breeze.UI.Editors.QA
Public Class EditorSFTLCheck
    Implements IQATestEditor

#Region "Constants"

    ' TAG Values for row data
    Private Const MCONST_XGCFIELD_TESTID As String = "TestID"
    ''' <summary>
    ''' Column keys for both grids: TestID, MID and TestResult belong to the check list in test
    ''' mode, Description to its conflict layout, and the rest to the hourly data grid; cells are
    ''' read and written by these keys, so a column's key and the cell lookups must stay identical.
    ''' </summary>
    Private Const MCONST_XGCFIELD_MID As String = "MID"
    Private Const MCONST_XGCFIELD_TESTRESULT As String = "TestResult"
    Private Const MCONST_XGCFIELD_DESCRIPTION As String = "Description"
    Private Const MCONST_XGCFIELD_TSTAMP As String = "TSTamp"
    Private Const MCONST_XGCFIELD_ATLOAD As String = "AtLoad"
    Private Const MCONST_XGCFIELD_LOAD As String = "Load"
    Private Const MCONST_XGCFIELD_ADJUSTED As String = "Adjusted"
    Private Const MCONST_XGCFIELD_ADJERROR As String = "AdjError"
    Private Const MCONST_XGCFIELD_UNADJUSTED As String = "UnAdjusted"
    Private Const MCONST_XGCFIELD_UNADJERROR As String = "UnAdjError"
    Private Const MCONST_XGCFIELD_RAMPING As String = "Ramping"
    Private Const MCONST_XGCFIELD_PRERATA As String = "PreRATA"

    ''' <summary>
    ''' These are instance fields rather than constants so that each editor owns its own placeholder
    ''' rows; LoadTestGrid and LoadConflictGrid add them as header rows when their lists are empty,
    ''' and clearing HeaderRows removes them again.
    ''' </summary>
    Private MCONST_XGCROW_NOCHECKS As Xceed.Grid.TextRow = New Xceed.Grid.TextRow("No Stack Flow-to-Load Checks Found")
    Private MCONST_XGCROW_NOCONFLICTS As Xceed.Grid.TextRow = New Xceed.Grid.TextRow("No Conflicts Found")

#End Region

#Region "Classes"

    ''' <summary>
    ''' Payload stored in each check grid row's Tag: the unit or stack and monitoring system the
    ''' check was built for, the evaluated test summary, the reference test it was compared against,
    ''' and the hourly series produced by the evaluation. Any member may be Nothing, and the toolbar
    ''' buttons are enabled only for the parts that are present.
    ''' </summary>
    Friend Class QAUI_SFTL_RowTagData
        Friend UnitStack As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe = Nothing
        Friend System As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData = Nothing
        Friend CheckSummary As TestSummaryData = Nothing
        Friend ReferenceSummary As TestSummaryData = Nothing
        Friend Data As DPADictionary = Nothing
    End Class

    ''' <summary>
    ''' Input handed to the creation worker. All values are captured on the UI thread before
    ''' RunWorkerAsync, so the worker reads this snapshot rather than the editor's fields; a
    ''' non-Nothing ReportData lets the worker skip the EmissionsMain run entirely.
    ''' </summary>
    Friend Class BGW_CreateSFTLArgs
        Friend MonitoringPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan
        Friend UnitStack As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe
        Friend MonitorID As String
        Friend EmissionMainOptions As Lantarel.Breeze.EmissionsMain.InputOptions
        Friend References As List(Of TestSummaryData)
        Friend ReportData As DPADictionary

        Friend Sub New()
        End Sub

        Friend Sub New(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, ByVal us As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe, ByVal MID As String,
                       ByVal inputs As Lantarel.Breeze.EmissionsMain.InputOptions, ByVal referencelist As List(Of TestSummaryData), ByVal data As DPADictionary)
            MonitoringPlan = mp
            UnitStack = us
            MonitorID = MID
            EmissionMainOptions = inputs
            References = referencelist
            ReportData = data
        End Sub

    End Class

    ''' <summary>
    ''' Output of the creation worker: the report data it used or produced, which the completion
    ''' handler caches, and zero, one or two evaluations, high level first and then low level.
    ''' </summary>
    Friend Class BGW_CreateSFTLResults
        Friend ReportData As DPADictionary
        Friend CheckData As New List(Of QAUI_SFTL_RowTagData)

    End Class

    ''' <summary>
    ''' Input for the CSV export worker; SFTLData is looked up by keys built from ORISID and USPID,
    ''' so those two must match the keys the evaluation stored.
    ''' </summary>
    Friend Class BGW_ExportCSVDataArgs
        Friend ORISID As Integer = 0
        Friend USPID As String = ""
        Friend MonitorID As String = ""
        Friend WorkingFolder As String = ""
        Friend Reference As FlowToLoadReferenceData
        Friend SFTLData As DPADictionary = Nothing

        Friend Sub New()
        End Sub

        Friend Sub New(ByVal oris As Integer, ByVal stackID As String, ByVal mid As String, ByVal folder As String, ByVal ref As FlowToLoadReferenceData, ByVal data As DPADictionary)
            ORISID = oris
            USPID = stackID
            MonitorID = mid
            WorkingFolder = folder
            Reference = ref
            SFTLData = data
        End Sub

    End Class

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Selects the layout of the check grid: SFTLCheckTest shows one row per check with its ID,
    ''' system and result, and SFTLCheckConflict shows one description row per conflict found by
    ''' evaluation.
    ''' </summary>
    Private Enum GridDisplay
        SFTLCheckTest
        SFTLCheckConflict
    End Enum

#End Region


#Region "Variables"

    ''' <summary>
    ''' Shared comparer for the hourly grid's numeric columns, whose cells hold strings (numbers or
    ''' "NOT QA"), so that sorting does not fall back to plain text order.
    ''' </summary>
    Dim mComparer As New QAUIUtilities.TextNumberComparer
    Dim mmpMonPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan
    Dim memmInputs As Lantarel.Breeze.EmissionsMain.InputOptions
    ''' <summary>
    ''' Report hourly data cached from the last successful creation run; Nothing means the next
    ''' creation must run EmissionsMain again, and Setup, ChangeEmissionInputs and a cancelled or
    ''' failed worker all reset it.
    ''' </summary>
    Dim mdpaReportData As DPADictionary ' from Emissions Main
    Dim mtsdReferences As List(Of TestSummaryData)

    ''' <summary>
    ''' Row tag of the check currently shown in conflict or data mode; it is captured from the first
    ''' selected row when either mode is entered and used to reselect that row on return to the test
    ''' list.
    ''' </summary>
    Dim mSFTLAnalysisToCheck As QAUI_SFTL_RowTagData ' The evaluation object being inspected

    ''' <summary>
    ''' Imported, report and created checks are kept in separate lists so that QATests and
    ''' LoadTestGrid can combine them; the creation worker's results go into the report list.
    ''' </summary>
    Dim msqadImportedSFTLChecks As New List(Of QAUI_SFTL_RowTagData) ' test imported from .XML file
    Dim msqadReportSFTLChecks As New List(Of QAUI_SFTL_RowTagData) ' defaults to the report unit
    Dim msqadCreatedSFTLChecks As New List(Of QAUI_SFTL_RowTagData) ' tests created by the QA Check button

    ''' <summary>
    ''' Creation workers still owned by this editor; completion handlers act only for workers found
    ''' here, so removing a worker from this list makes its later completion do nothing.
    ''' </summary>
    Dim mBackGroundWorkers As New List(Of BackgroundWorker)

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the list of QA Tests used to populate this check
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property QATests() As List(Of TestSummaryData) Implements IQATestEditor.QATests
        Get
            ' Collects the CheckSummary of every check whose summary is not Nothing, in imported,
            ' report, created order; this order differs from the grid's, which lists report checks
            ' first.
            Dim tmp As New List(Of TestSummaryData)
            For Each ti As QAUI_SFTL_RowTagData In msqadImportedSFTLChecks
                If (Not (ti.CheckSummary Is Nothing)) Then tmp.Add(ti.CheckSummary)
            Next
            For Each ti As QAUI_SFTL_RowTagData In msqadReportSFTLChecks
                If (Not (ti.CheckSummary Is Nothing)) Then tmp.Add(ti.CheckSummary)
            Next
            For Each ti As QAUI_SFTL_RowTagData In msqadCreatedSFTLChecks
                If (Not (ti.CheckSummary Is Nothing)) Then tmp.Add(ti.CheckSummary)
            Next
            Return tmp
        End Get
    End Property

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Builds the controls with the summary panel showing and the data and reference panels hidden.
    ''' All three panels fill the same area, so exactly one of them is visible at a time, and the
    ''' check grid starts in test layout.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        ' Initialize any required controls
        InitializeToolStripItems()

        ' Top Panel - allow splitter to display
        pnlSFTLTestData.Visible = False
        ' Fill docking on all three panels, combined with switching Visible, lets the data,
        ' summary and reference views replace one another in the same space.
        pnlSFTLTestData.Dock = DockStyle.Fill
        pnlSFTLTestSummary.Visible = True
        pnlSFTLTestSummary.Dock = DockStyle.Fill
        pnlSFTLReference.Visible = False
        pnlSFTLReference.Dock = DockStyle.Fill

        ' CEM Analysis display
        pnlSFTLTopData.Visible = True
        pnlSFTLTopData.Dock = DockStyle.Fill

        ' Initialize the SFTL Report Grid in Check Mode
        InitializeSFTLCheckGrid(GridDisplay.SFTLCheckTest)

        ' Initialize the Hourly Data
        InitializeSFTLDataGrid()

    End Sub

    ''' <summary>
    ''' Delete starts disabled until LoadTestGrid finds at least one row, and the cancel buttons and
    ''' progress bars stay hidden until a creation worker starts.
    ''' </summary>
    Private Sub InitializeToolStripItems()

        ' Check options
        tsbDelete.Enabled = False
        tsbChecksCancel.Visible = False
        tspbChecksProgress.Visible = False

        ' Report options
        tsbSummaryCancel.Visible = False
        tspbSummaryProgress.Visible = False

    End Sub

    ''' <summary>
    ''' Clears the check grid, including its columns and header rows, and rebuilds it in the
    ''' requested layout; callers must then refill the rows through LoadTestGrid or
    ''' LoadConflictGrid, because the old rows no longer match the columns.
    ''' </summary>
    Private Sub InitializeSFTLCheckGrid(ByVal displayType As GridDisplay)

        ' Clear removes columns as well as rows, which is why both the test and conflict layouts
        ' re-add their own ColumnManagerRow and columns below.
        xgcSFTLChecks.Clear()
        xgcSFTLChecks.AllowCellNavigation = False
        xgcSFTLChecks.SelectionMode = SelectionMode.One
        xgcSFTLChecks.Trimming = StringTrimming.EllipsisCharacter
        xgcSFTLChecks.ScrollBars = Xceed.Grid.GridScrollBars.None

        ' Test layout uses three fixed-width read-only columns; conflict layout uses a single wide
        ' word-wrapped Description column so that long conflict messages stay readable.
        Select Case displayType
            Case GridDisplay.SFTLCheckTest

                Dim cmr As New Xceed.Grid.ColumnManagerRow()
                cmr.AllowCellNavigation = True
                cmr.VerticalAlignment = Xceed.Grid.VerticalAlignment.Near
                cmr.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                xgcSFTLChecks.FixedHeaderRows.Add(cmr)

                Dim ccnTmp As Xceed.Grid.Column
                ccnTmp = New Xceed.Grid.Column(MCONST_XGCFIELD_TESTID)
                ccnTmp.Title = "Test ID"
                ccnTmp.ReadOnly = True
                ccnTmp.Width = 120
                xgcSFTLChecks.Columns.Add(ccnTmp)

                ccnTmp = New Xceed.Grid.Column(MCONST_XGCFIELD_MID)
                ccnTmp.Title = "System ID"
                ccnTmp.ReadOnly = True
                ccnTmp.Width = 120
                xgcSFTLChecks.Columns.Add(ccnTmp)

                ccnTmp = New Xceed.Grid.Column(MCONST_XGCFIELD_TESTRESULT)
                ccnTmp.Title = "Test Result"
                ccnTmp.ReadOnly = True
                ccnTmp.Width = 120
                xgcSFTLChecks.Columns.Add(ccnTmp)

            Case GridDisplay.SFTLCheckConflict
                Dim cmr As New Xceed.Grid.ColumnManagerRow()
                cmr.AllowCellNavigation = True
                cmr.VerticalAlignment = Xceed.Grid.VerticalAlignment.Near
                cmr.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                xgcSFTLChecks.FixedHeaderRows.Add(cmr)

                Dim ccnTmp As Xceed.Grid.Column
                ccnTmp = New Xceed.Grid.Column(MCONST_XGCFIELD_DESCRIPTION)
                ccnTmp.Title = MCONST_XGCFIELD_DESCRIPTION
                ccnTmp.ReadOnly = True
                ccnTmp.Width = 300
                ccnTmp.Trimming = StringTrimming.Word
                ccnTmp.ClipPartialLine = False
                ccnTmp.WordWrap = True
                xgcSFTLChecks.Columns.Add(ccnTmp)

        End Select

    End Sub

    ''' <summary>
    ''' Builds the hourly data grid once, in the constructor; LoadHourlyDataGrid later only clears
    ''' and refills its rows. The time column is formatted to the hour, and the boolean columns are
    ''' typed Boolean so they display as checkboxes.
    ''' </summary>
    Private Sub InitializeSFTLDataGrid()

        xgcSFTLHourlyData.Clear()
        xgcSFTLHourlyData.AllowCellNavigation = False
        xgcSFTLHourlyData.SelectionMode = SelectionMode.One
        xgcSFTLHourlyData.Trimming = StringTrimming.EllipsisCharacter
        xgcSFTLHourlyData.ScrollBars = Xceed.Grid.GridScrollBars.None

        Dim cmr As New Xceed.Grid.ColumnManagerRow()
        cmr.AllowCellNavigation = True
        cmr.VerticalAlignment = Xceed.Grid.VerticalAlignment.Near
        cmr.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        xgcSFTLHourlyData.FixedHeaderRows.Add(cmr)

        Dim ccn As Xceed.Grid.Column
        ' Each row is one hourly timestamp, so the format stops at the hour.
        ccn = New Xceed.Grid.Column(MCONST_XGCFIELD_TSTAMP, GetType(DateTime))
        ccn.FormatSpecifier = "yyyy/MM/dd HH"
        ccn.Title = "Time"
        ccn.ReadOnly = True
        ccn.Width = 120
        xgcSFTLHourlyData.Columns.Add(ccn)

        ccn = New Xceed.Grid.Column(MCONST_XGCFIELD_ATLOAD, GetType(Boolean))
        ccn.Title = "At Load"
        ccn.ReadOnly = True
        ccn.Width = 45
        xgcSFTLHourlyData.Columns.Add(ccn)

        ccn = New Xceed.Grid.Column(MCONST_XGCFIELD_LOAD)
        ccn.Title = MCONST_XGCFIELD_LOAD
        ccn.ReadOnly = True
        ccn.Width = 100
        ' Load and the flow and error columns hold strings because an hour may read "NOT QA"; the
        ' shared comparer orders such numeric text by value.
        ccn.DataComparer = mComparer
        xgcSFTLHourlyData.Columns.Add(ccn)

        ccn = New Xceed.Grid.Column(MCONST_XGCFIELD_ADJUSTED)
        ccn.Title = "Adj"
        ccn.ReadOnly = True
        ccn.Width = 100
        ccn.DataComparer = mComparer
        xgcSFTLHourlyData.Columns.Add(ccn)

        ccn = New Xceed.Grid.Column(MCONST_XGCFIELD_ADJERROR)
        ccn.Title = "Adj Error"
        ccn.ReadOnly = True
        ccn.Width = 75
        ccn.DataComparer = mComparer
        xgcSFTLHourlyData.Columns.Add(ccn)

        ccn = New Xceed.Grid.Column(MCONST_XGCFIELD_UNADJUSTED)
        ccn.Title = "Unadj"
        ccn.ReadOnly = True
        ccn.Width = 100
        ccn.DataComparer = mComparer
        xgcSFTLHourlyData.Columns.Add(ccn)

        ccn = New Xceed.Grid.Column(MCONST_XGCFIELD_UNADJERROR)
        ccn.Title = "UnAdj Error"
        ccn.ReadOnly = True
        ccn.Width = 75
        ccn.DataComparer = mComparer
        xgcSFTLHourlyData.Columns.Add(ccn)

        ccn = New Xceed.Grid.Column(MCONST_XGCFIELD_RAMPING, GetType(Boolean))
        ccn.Title = MCONST_XGCFIELD_RAMPING
        ccn.ReadOnly = True
        ccn.Width = 60
        xgcSFTLHourlyData.Columns.Add(ccn)

        ccn = New Xceed.Grid.Column(MCONST_XGCFIELD_PRERATA, GetType(Boolean))
        ccn.Title = "Pre-RATA"
        ccn.ReadOnly = True
        ccn.Width = 60
        xgcSFTLHourlyData.Columns.Add(ccn)

    End Sub


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Configures the Stack Flow-to-load check
    ''' </summary>
    ''' <param name="mpMonPlan"></param>
    ''' <param name="emmInputs"></param>
    ''' <remarks></remarks>
    Public Sub Setup(ByVal mpMonPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, ByVal emmInputs As Lantarel.Breeze.EmissionsMain.InputOptions, ByVal tsdReferences As List(Of TestSummaryData))

        ' 1. prepare to setup
        If (mBackGroundWorkers.Count > 0) Then
            ' Detaches this editor's handlers from every running creation worker and forgets it,
            ' so its completion and progress no longer touch this editor; the workers are not
            ' cancelled. The toolbar and cursor are then restored to their idle state.
            While (mBackGroundWorkers.Count > 0)
                Dim bwT As BackgroundWorker = mBackGroundWorkers.Item(0)
                RemoveHandler bwT.RunWorkerCompleted, AddressOf BGW_CreateSFTLChecksComplete
                RemoveHandler bwT.ProgressChanged, AddressOf BGW_CreateSFTLChecksProgress
                RemoveHandler bwT.DoWork, AddressOf BGW_CreateSFTLChecksMain
                ' The cancel button handler was added once per worker, so it is removed once per
                ' worker here to keep the counts balanced.
                RemoveHandler tsbSummaryCancel.Click, AddressOf BGW_CreateSFTLChecksCancel
                mBackGroundWorkers.Remove(bwT)
            End While
            tsbSummaryCancel.Visible = False
            tspbSummaryProgress.Visible = False
            tsbCreate.Enabled = True
            tsbDelete.Enabled = False
            Me.Cursor = Cursors.Default
        End If

        ' Mark the plan
        mmpMonPlan = mpMonPlan

        ' Copy over Inputs
        memmInputs = emmInputs
        ' The reference list is stored as given; FindSFTLReferenceToUse later looks through it for
        ' references that match the system and level.
        mtsdReferences = tsdReferences

        ' reset the report variables
        mdpaReportData = Nothing

        ' Unchecking these toggles raises their CheckStateChanged handlers, which return the
        ' editor to the test list with the summary panel showing.
        tsbEvaluate.CheckState = CheckState.Unchecked
        tsbData.CheckState = CheckState.Unchecked
        tsbReference.CheckState = CheckState.Unchecked

        ' 2. load the object
        If (memmInputs Is Nothing) Then
            ' Missing inputs leave the editor disabled with an empty test layout; the check lists
            ' are not cleared on this path, unlike the successful path below.
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "BUIQA-0009", "Cannot load SFTL editor, emission input options not supplied.")

            ' Initialize the SFTL Report Grid in Test Mode
            InitializeSFTLCheckGrid(GridDisplay.SFTLCheckTest)

            SftlCheck.MonitorPlan = Nothing
            SftlCheck.QATestSummaryData = Nothing

            ' disable the control
            Me.Enabled = False

            Exit Sub
        End If
        If (mmpMonPlan Is Nothing) Then
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "BUIQA-0010", "Cannot load SFTL editor, Monitoring Plan is not supplied.")

            ' Initialize the SFTL Report Grid in Test Mode
            InitializeSFTLCheckGrid(GridDisplay.SFTLCheckTest)

            SftlCheck.QATestSummaryData = Nothing

            ' disable the control
            Me.Enabled = False

            Exit Sub
        End If
        ' Both prerequisites are present, so the editor is re-enabled and every earlier check, of
        ' any origin, is discarded before the grid is rebuilt empty.
        Me.Enabled = True

        ' Remove all previous non-report items
        msqadImportedSFTLChecks.Clear()
        msqadReportSFTLChecks.Clear()
        msqadCreatedSFTLChecks.Clear()
        mSFTLAnalysisToCheck = Nothing
        SftlCheck.QATestSummaryData = Nothing
        SftlReference.QATestSummaryData = Nothing

        ' Clear existing rows
        xgcSFTLChecks.DataRows.Clear()

        ' Initialize the SFTL Report Grid in Test Mode
        LoadTestGrid()

    End Sub

    ''' <summary>
    ''' Updates the emission inputs and references without a new plan. Cached report data is always
    ''' dropped, but the check lists are cleared only when the facility, unit, quarter or database
    ''' settings change, or when the reference set changes.
    ''' </summary>
    Public Sub ChangeEmissionInputs(ByVal emmInputs As Lantarel.Breeze.EmissionsMain.InputOptions, ByVal tsdReferences As List(Of TestSummaryData))
        Dim bChanged As Boolean = False

        mdpaReportData = Nothing

        ' depress the Evaluate button
        tsbEvaluate.CheckState = CheckState.Unchecked
        tsbData.CheckState = CheckState.Unchecked
        tsbReference.CheckState = CheckState.Unchecked

        ' check for invalid data
        If emmInputs Is Nothing Then

            ' Load the form
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "BUIQA-0011", "Cannot load Stack Flow-to-Load editor, emission input options not supplied.")

            ' Initialize the SFTL Report Grid in Test Mode
            InitializeSFTLCheckGrid(GridDisplay.SFTLCheckTest)
            ' A missing input leaves memmInputs at its previous value and disables the control;
            ' the method then continues to the plan and reference checks.
            SftlCheck.QATestSummaryData = Nothing

            ' disable the control
            Me.Enabled = False

        Else
            ' Any difference in facility, unit, first date of the quarter, or the three database
            ' settings means earlier checks were built from other data, so they must be discarded.
            If memmInputs Is Nothing OrElse memmInputs.ORIS <> emmInputs.ORIS OrElse _
               memmInputs.UnitID <> emmInputs.UnitID OrElse _
               memmInputs.FirstDateInQuarter <> emmInputs.FirstDateInQuarter OrElse _
               memmInputs.CedarDataDB <> emmInputs.CedarDataDB OrElse _
               memmInputs.CedarConfigDB <> emmInputs.CedarConfigDB OrElse _
               memmInputs.CedarUserDB <> emmInputs.CedarUserDB Then

                bChanged = True

            Else
                bChanged = False
            End If

            memmInputs = emmInputs
        End If

        If mmpMonPlan Is Nothing Then

            ' Load the form
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "BUIQA-0012", "Cannot load Stack Flow-to-Load editor, Monitoring Plan is not supplied.")

            ' Initialize the SFTL
            InitializeSFTLCheckGrid(GridDisplay.SFTLCheckTest)
            SftlCheck.QATestSummaryData = Nothing

            ' disable the control
            Me.Enabled = False

            Exit Sub
        End If

        ' References count as changed when exactly one of the two lists is Nothing, or when any
        ' entry of the new list is not found in the old one by List.Contains. For example, an old
        ' list [A, B] and a new list [A, B, C] set bChanged because C is new.
        If (tsdReferences Is Nothing) <> (mtsdReferences Is Nothing) Then
            bChanged = True
        ElseIf Not tsdReferences Is Nothing AndAlso Not mtsdReferences Is Nothing Then
            For Each tsd As TestSummaryData In tsdReferences
                If Not mtsdReferences.Contains(tsd) Then
                    bChanged = True
                End If
            Next
        End If

        mtsdReferences = tsdReferences

        ' re-initialize the object
        If bChanged Then

            ' Remove all previous non-report items
            msqadImportedSFTLChecks.Clear()
            msqadReportSFTLChecks.Clear()
            msqadCreatedSFTLChecks.Clear()
            mSFTLAnalysisToCheck = Nothing
            SftlCheck.QATestSummaryData = Nothing
            SftlReference.QATestSummaryData = Nothing

            ' Clear existing rows
            xgcSFTLChecks.DataRows.Clear()

            ' Initialize the SFTL Report Grid in Test Mode
            LoadTestGrid()
        End If

    End Sub

    ''' <summary>
    ''' Refills the check grid in test layout from the report, imported and created lists, in that
    ''' order, skipping tags without a CheckSummary. It then selects the last row and sets the
    ''' SftlCheck editor and the toolbar buttons from that row's tag. Callers clear DataRows
    ''' beforehand; this method clears only the header rows.
    ''' </summary>
    Private Sub LoadTestGrid()

        Dim intRowCount As Integer = 0
        Dim drNewRow As DataRow

        ' Clear Header Rows
        xgcSFTLChecks.HeaderRows.Clear()

        ' Add the Report Checks (if any)
        If (Not (msqadReportSFTLChecks Is Nothing)) Then
            For Each rowtag As QAUI_SFTL_RowTagData In msqadReportSFTLChecks
                If (Not (rowtag.CheckSummary Is Nothing)) Then

                    ' Add a row
                    drNewRow = xgcSFTLChecks.DataRows.AddNew()
                    ' The tag links the grid row back to its check object; every later handler
                    ' reads the check through this reference.
                    drNewRow.Tag = rowtag

                    ' Set the values
                    drNewRow.Cells(MCONST_XGCFIELD_TESTID).Value = rowtag.CheckSummary.TestNumber
                    drNewRow.Cells(MCONST_XGCFIELD_MID).Value = rowtag.CheckSummary.MonitoringSystemID
                    ' A result code equal to Nothing shows as an empty cell; otherwise
                    ' FirstEnumName turns the code into its display text.
                    If (Not (rowtag.CheckSummary.TestResultCode = Nothing)) Then
                        drNewRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(rowtag.CheckSummary.TestResultCode)
                    Else
                        drNewRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                    End If

                    intRowCount += 1
                    drNewRow.EndEdit()

                End If
            Next
        End If

        ' Add the Imported Checks (if any)
        If (Not (msqadImportedSFTLChecks Is Nothing)) Then
            For Each rowtag As QAUI_SFTL_RowTagData In msqadImportedSFTLChecks
                If (Not (rowtag.CheckSummary Is Nothing)) Then

                    ' Add a row
                    drNewRow = xgcSFTLChecks.DataRows.AddNew()
                    drNewRow.Tag = rowtag

                    ' Set the values
                    drNewRow.Cells(MCONST_XGCFIELD_TESTID).Value = rowtag.CheckSummary.TestNumber
                    drNewRow.Cells(MCONST_XGCFIELD_MID).Value = rowtag.CheckSummary.MonitoringSystemID
                    If (Not (rowtag.CheckSummary.TestResultCode = Nothing)) Then
                        drNewRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(rowtag.CheckSummary.TestResultCode)
                    Else
                        drNewRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                    End If

                    intRowCount += 1
                    drNewRow.EndEdit()

                End If
            Next
        End If

        ' Add the created checks (if any)
        If (Not (msqadCreatedSFTLChecks Is Nothing)) Then
            For Each rowtag As QAUI_SFTL_RowTagData In msqadCreatedSFTLChecks
                If (Not (rowtag.CheckSummary Is Nothing)) Then

                    ' Add a row
                    drNewRow = xgcSFTLChecks.DataRows.AddNew()
                    drNewRow.Tag = rowtag

                    ' Set the values
                    drNewRow.Cells(MCONST_XGCFIELD_TESTID).Value = rowtag.CheckSummary.TestNumber
                    drNewRow.Cells(MCONST_XGCFIELD_MID).Value = rowtag.CheckSummary.MonitoringSystemID
                    If (Not (rowtag.CheckSummary.TestResultCode = Nothing)) Then
                        drNewRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(rowtag.CheckSummary.TestResultCode)
                    Else
                        drNewRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                    End If

                    intRowCount += 1
                    drNewRow.EndEdit()

                End If
            Next
        End If

        ' Add No Reports if no rows
        If intRowCount = 0 Then
            ' With no rows, the placeholder header row appears, the editor shows no test, and
            ' every per-check button is disabled, since each of them needs a selected row.
            xgcSFTLChecks.HeaderRows.Add(MCONST_XGCROW_NOCHECKS)

            SftlCheck.QATestSummaryData = Nothing

            tsbEvaluate.Enabled = False
            tsbData.Enabled = False
            tsbReference.Enabled = False
            tsbDelete.Enabled = False
            Exit Sub
        End If


        ' else select the last row
        For intI As Integer = 0 To xgcSFTLChecks.DataRows.Count - 2
            xgcSFTLChecks.DataRows(intI).IsSelected = False
        Next

        xgcSFTLChecks.CurrentRow = xgcSFTLChecks.DataRows(xgcSFTLChecks.DataRows.Count - 1)

        If xgcSFTLChecks.CurrentRow.CanBeSelected Then xgcSFTLChecks.CurrentRow.IsSelected = True

        ' Retrieve the tag of the selected row
        Dim rowtagSelected As QAUI_SFTL_RowTagData = TryCast(xgcSFTLChecks.CurrentRow.Tag, QAUI_SFTL_RowTagData)

        ' Evaluate needs a check summary, Data needs hourly series, and Reference needs a
        ' reference test, so each button follows the matching part of the selected tag.
        If (Not (rowtagSelected Is Nothing)) Then

            SftlCheck.QATestSummaryData = rowtagSelected.CheckSummary

            ' Enable/disable buttons
            tsbEvaluate.Enabled = Not (SftlCheck.QATestSummaryData Is Nothing)
            tsbData.Enabled = Not (rowtagSelected.Data Is Nothing)
            tsbReference.Enabled = Not (rowtagSelected.ReferenceSummary Is Nothing)

        Else
            SftlCheck.QATestSummaryData = Nothing
            tsbEvaluate.Enabled = False
            tsbData.Enabled = False
            tsbReference.Enabled = False
        End If

        ' Delete is enabled whenever at least one row exists, even if the selected tag could not
        ' be read.
        tsbDelete.Enabled = True

    End Sub

    ''' <summary>
    ''' Runs the SFTL conflict check on the captured analysis alone, wrapping its check and
    ''' reference summaries in one-item lists, and shows one row per conflict description. With no
    ''' captured analysis the conflict list stays empty and only the No Conflicts placeholder shows.
    ''' The grid must already be in conflict layout, because the rows are written to the Description
    ''' column.
    ''' </summary>
    Private Sub LoadConflictGrid()

        Dim slConflicts As New List(Of DataCheck_SFTL.SFTLConflicts)

        If (Not (mSFTLAnalysisToCheck Is Nothing)) Then

            Dim tempCheck As List(Of TestSummaryData) = New List(Of TestSummaryData)()
            ' The reference summary is added even when it is Nothing, so the list passed to
            ' CheckSFTLAnalysis always holds exactly one item at each position.
            tempCheck.Add(mSFTLAnalysisToCheck.CheckSummary)
            Dim tempRef As List(Of TestSummaryData) = New List(Of TestSummaryData)()
            tempRef.Add(mSFTLAnalysisToCheck.ReferenceSummary)
            DataCheck_SFTL.CheckSFTLAnalysis(mmpMonPlan, tempCheck, tempRef, slConflicts)

        End If

        Dim intRowCount As Integer = 0
        Dim drNewRow As Xceed.Grid.DataRow

        ' Clear Header Rows
        xgcSFTLChecks.HeaderRows.Clear()

        For Each conflict As DataCheck_SFTL.SFTLConflicts In slConflicts
            drNewRow = xgcSFTLChecks.DataRows.AddNew()
            drNewRow.Cells(MCONST_XGCFIELD_DESCRIPTION).Value = conflict.Description
            intRowCount += 1
            drNewRow.EndEdit()
        Next

        If intRowCount = 0 Then
            xgcSFTLChecks.HeaderRows.Add(MCONST_XGCROW_NOCONFLICTS)
        End If

    End Sub


#End Region

#Region "Background Worker"

    ''' <summary>
    ''' Locks the toolbar, shows the progress bar and cancel button, and starts a creation worker
    ''' for the chosen system, using a snapshot of the plan, inputs, references and cached report
    ''' data. The UI stays locked until BGW_CreateSFTLChecksComplete restores it.
    ''' </summary>
    Private Sub CreateSFTLChecks(ByVal monsys As QAUIUtilities.MonSysUSP_Selection)
        ' initiate the UI
        Me.Cursor = Cursors.WaitCursor
        tsbNext.Enabled = False : tsbPrevious.Enabled = False
        tsbCreate.Enabled = False : tsbDelete.Enabled = False : tsbEvaluate.Enabled = False
        tsbData.Checked = False : tsbData.Enabled = False
        tsbReference.Checked = False : tsbReference.Enabled = False
        tsbSummaryCancel.Visible = True
        tspbSummaryProgress.Value = 0
        tspbSummaryProgress.Visible = True
        ' Clearing the displayed test avoids editing a check while the lists behind the grid are
        ' being replaced.
        SftlCheck.QATestSummaryData = Nothing

        ' define that we need a new worker
        If Not (monsys Is Nothing) Then
            Dim tmpBGW As New BackgroundWorker
            tmpBGW.WorkerReportsProgress = True
            tmpBGW.WorkerSupportsCancellation = True
            mBackGroundWorkers.Add(tmpBGW)

            AddHandler tmpBGW.DoWork, AddressOf BGW_CreateSFTLChecksMain
            AddHandler tmpBGW.RunWorkerCompleted, AddressOf BGW_CreateSFTLChecksComplete
            AddHandler tmpBGW.ProgressChanged, AddressOf BGW_CreateSFTLChecksProgress
            ' The shared cancel button gets a handler for each worker, and the completion handler
            ' removes it, so one click cancels every worker that is still running.
            AddHandler tsbSummaryCancel.Click, AddressOf BGW_CreateSFTLChecksCancel

            ' Passing the cached report data lets the worker skip the EmissionsMain run; when it
            ' is Nothing the worker regenerates it.
            Dim BGArg As New BGW_CreateSFTLArgs(mmpMonPlan, monsys.UnitStackPipe, monsys.MonitorSystem.MID_, memmInputs, mtsdReferences, mdpaReportData)

            tmpBGW.RunWorkerAsync(BGArg)
        End If

    End Sub

    ''' <summary>
    ''' Runs on a worker thread. It obtains report data, either from the argument or by running the
    ''' EmissionsMain steps with cancellation checked between them, then loads a history folder and
    ''' builds the high-level SFTL evaluation and, when the load range has a second normal level and
    ''' the high check passed or failed, a low-level one. The results are returned through e.Result;
    ''' if the sender or the argument is missing, e.Result is Nothing.
    ''' </summary>
    Private Sub BGW_CreateSFTLChecksMain(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        ' THIS FUNCTION RUNS IN A DIFFERENT THREAD
        Dim bgwThis As BackgroundWorker = TryCast(sender, BackgroundWorker)
        Dim bgwArg As BGW_CreateSFTLArgs = TryCast(e.Argument, BGW_CreateSFTLArgs)

        ' Initialize the DPATests to use
        Dim bgwResults As New BGW_CreateSFTLResults
        Dim ofHistory As HistoryFolder = Nothing

        ' Run Emissions Main
        If (Not (bgwThis Is Nothing)) AndAlso (Not (bgwArg Is Nothing)) Then

            ' Create the report data, if necessary
            If (bgwArg.ReportData Is Nothing) Then

                ' run emissions main to get report data
                Dim bOK As Boolean
                ' A new EmissionsMain instance with its own InputOptions runs the pipeline
                ' directly, without the shared clipboard updates.
                Dim emmMain As Lantarel.Breeze.EmissionsMain.Main = Nothing

                ' use BGWArg input options for Emissions Main
                ' using the direct object to prevent clipboard updates...
                emmMain = New Lantarel.Breeze.EmissionsMain.Main
                emmMain.InputOptions = bgwArg.EmissionMainOptions

                ' Step 1: Load CEDAR Data Interface
                tspbSummaryProgress.ToolTipText = "Loading CeDAR Data Interface"
                ' Each step below runs only if no cancel is pending, and bOK is chained with
                ' AndAlso, so once a step fails the later steps in the chain are skipped while the
                ' progress still advances; a pending cancel sets e.Cancel and forces bOK to False.
                bOK = emmMain.Step01_LoadCedarDI()
                bgwThis.ReportProgress(12)
                tspbSummaryProgress.ToolTipText = "Loading Monitoring Plan"

                ' Step 2: Load Monitoring Plan
                If Not bgwThis.CancellationPending Then
                    bOK = bOK AndAlso emmMain.Step02_LoadMonPlan
                    bgwThis.ReportProgress(25)
                Else
                    e.Cancel = True
                    bOK = False
                End If
                tspbSummaryProgress.ToolTipText = "Verifying Input Options"

                ' Step 3: Verify InputOptions
                If Not bgwThis.CancellationPending Then
                    bOK = bOK AndAlso emmMain.Step03_VerifyInputOptions()
                    bgwThis.ReportProgress(38)
                Else
                    e.Cancel = True
                    bOK = False
                End If
                tspbSummaryProgress.ToolTipText = "Copying Input Options"

                ' Step 4: Copy InputOptions to BreezeWorkingFolder
                If Not bgwThis.CancellationPending Then
                    bOK = bOK AndAlso emmMain.Step04_CopyInputOptions()
                    bgwThis.ReportProgress(50)
                Else
                    e.Cancel = True
                    bOK = False
                End If
                tspbSummaryProgress.ToolTipText = "Loading Breeze Hourly Configuration"

                ' Step 5: Load BREEZE Hourly Configuration
                If Not bgwThis.CancellationPending Then
                    bOK = bOK AndAlso emmMain.Step05_LoadBreezeHourlyConfig()
                    bgwThis.ReportProgress(62)
                Else
                    e.Cancel = True
                    bOK = False
                End If
                tspbSummaryProgress.ToolTipText = "Importing Raw Hourly Data"

                ' Step 6: Import Raw Hourly Data
                If Not bgwThis.CancellationPending Then
                    bOK = bOK AndAlso emmMain.Step06_ImportRawHourlyData()
                    bgwThis.ReportProgress(75)
                Else
                    e.Cancel = True
                    bOK = False
                End If
                tspbSummaryProgress.ToolTipText = "Preparing Unit Data"

                ' Step 13: Prepare Hourly Unit Data
                If Not bgwThis.CancellationPending Then
                    ' Progress jumps from 75 to 80 here because steps 7 to 12 are not run; this
                    ' check needs only the hourly unit data and the CEM preparation steps.
                    bOK = bOK AndAlso emmMain.Step13_PrepareHourlyUnitData
                    bgwThis.ReportProgress(80)
                Else
                    e.Cancel = True
                    bOK = False
                End If
                tspbSummaryProgress.ToolTipText = "Preparing CEM Data"

                ' Step 17: Prepare Hourly CEM Data
                If Not bgwThis.CancellationPending Then
                    ' The return values of steps 17 through 20 are not folded into bOK; only step
                    ' 21's result feeds the final flag.
                    emmMain.Step17_PrepareHourlyData_CEM()
                    bgwThis.ReportProgress(85)
                Else
                    e.Cancel = True
                    bOK = False
                End If
                emmMain.Step18_Load3YearsHistoryData_CEM()
                tspbSummaryProgress.ToolTipText = "Preparing CEM Data"

                ' Step 19: Prepare Hourly CEM Data with History
                If Not bgwThis.CancellationPending Then
                    emmMain.Step19_PrepareHourlyData_CEM()
                    bgwThis.ReportProgress(90)
                Else
                    e.Cancel = True
                    bOK = False
                End If
                tspbSummaryProgress.ToolTipText = "Loading CEM History"

                ' Step 20: Load CEM History
                If Not bgwThis.CancellationPending Then
                    emmMain.Step20_Load3YearsHistoryData_CEM()
                    bgwThis.ReportProgress(95)
                Else
                    e.Cancel = True
                    bOK = False
                End If
                tspbSummaryProgress.ToolTipText = "Preparing CEM Data"

                ' Step 21: Prepare Hourly CEM Data with History
                If Not bgwThis.CancellationPending Then
                    ' Step 21 is combined with a plain And, so it is called whenever no cancel is
                    ' pending, even if bOK is already False.
                    bOK = (bOK And emmMain.Step21_PrepareHourlyData_CEM())
                    bgwThis.ReportProgress(100)
                Else
                    e.Cancel = True
                    bOK = False
                End If
                tspbChecksProgress.ToolTipText = ""

                ' now let's do something with the data
                If bOK Then
                    ' On success the report data and the history folder loaded by EmissionsMain
                    ' are reused, so the official data folder does not have to be parsed a second
                    ' time.
                    bgwResults.ReportData = emmMain.ReportHourlyData
                    ' the history folder is needed and was generated by emmMain
                    ofHistory = emmMain.HistoryData.Loader.Folder
                Else
                    bgwResults.ReportData = Nothing

                    ' the history folder is loaded below
                    ofHistory = Nothing
                End If
            Else
                ' Cached report data was supplied, so EmissionsMain did not run and no history
                ' folder is loaded yet; the block below parses one.
                bgwResults.ReportData = bgwArg.ReportData

                ' the history folder is loaded below
                ofHistory = Nothing
            End If

            ' load the official data folder
            If (ofHistory Is Nothing) Then
                ' Parses the official data folder named in the editor's input options; a parse
                ' that returns False or throws leaves ofHistory Nothing, and reference lookup then
                ' uses only the supplied reference tests.
                ofHistory = New HistoryFolder(memmInputs.BreezeOfficialDataFolder)
                Try
                    If Not ofHistory.ParseFiles() Then
                        ofHistory = Nothing
                    End If
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0051", String.Format("Error in parsing history folder: " & ex.Message))
                    ofHistory = Nothing
                End Try
            End If

            ' OPTIONALLY RUN LOW AND HIGH LOAD, FROM THE BGW
            Dim msysCurrent As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData = bgwArg.UnitStack.FindMonSystem_(bgwArg.MonitorID)
            If (Not (msysCurrent Is Nothing)) Then

                ' HIGH LOAD
                Dim mlRange As Lantarel.Breeze.XmlMonPlan.MonitoringLoadData = bgwArg.UnitStack.FindMonitorLoad_(bgwArg.EmissionMainOptions.LastDateTimeInQuarter)
                ' Both the load range and the peaking qualification are taken at the last date and
                ' hour of the quarter, so they reflect the plan as it stands at the quarter's end.
                Dim bIsPeaking As Boolean = IsPeakingUnitStack(bgwArg.MonitoringPlan, bgwArg.UnitStack, bgwArg.EmissionMainOptions.LastDateTimeInQuarter)

                Dim olLevel As OperatingLevelCodeType? = Nothing
                Dim sftlHigh As New QAUI_SFTL_RowTagData()

                '   *define sftl as the high sftl level for this monsys
                '   *run sftl test on sftl using standard reference and use default procedure in Breeze to define reference unless reference is defined in XML
                '   *define shigh as sftl
                ' if the monsys is higher normal, run as non-peaking
                If Not bgwThis.CancellationPending Then

                    ' Peaking units are evaluated at the Normal operating level; other units use
                    ' the highest normal level derived from the load range, which may be Nothing
                    ' and then falls back to the enum's default through GetValueOrDefault.
                    If (bIsPeaking) Then
                        olLevel = OperatingLevelCodeType.Normal
                    Else
                        olLevel = FindHighestNormalOperatingLevel(mlRange)
                    End If

                    If Not olLevel.HasValue Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Intermediate, "BUIQA-0014", _
                                        String.Format("Unable to determine highest normal operating level for system '{0}'.", msysCurrent.MonitoringSystemID))
                    End If

                    ' Picks the newer of a matching supplied reference and a matching history
                    ' reference for this system and level; Nothing is only warned about, and the
                    ' evaluation still runs with it.
                    Dim tsdHighSFTLRefSrc As TestSummaryData = FindSFTLReferenceToUse(bgwArg.MonitoringPlan, bgwArg.UnitStack, bgwArg.MonitorID, bgwArg.EmissionMainOptions, ofHistory, olLevel.GetValueOrDefault, bgwArg.References)
                    If (tsdHighSFTLRefSrc Is Nothing) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Intermediate, "BUIQA-0015", _
                                        String.Format("Unable to find any Stack Flow-to-Load Reference data for system '{0}' level '{1}'.", msysCurrent.MonitoringSystemID, FirstEnumName(olLevel.GetValueOrDefault)))
                    End If

                    Dim dpaTmpData As New DPADictionary()
                    ' The evaluation fills dpaTmpData with the hourly series it computed, which
                    ' the row tag keeps for the Data view and the CSV export.
                    Dim tsdHighEval As TestSummaryData = DataPrep_SFTL.GetSFTLEvaluation(bgwArg.MonitoringPlan, msysCurrent, tsdHighSFTLRefSrc, bgwResults.ReportData, dpaTmpData)

                    If (Not (tsdHighEval Is Nothing)) Then
                        ' designate the test as a routine audit
                        tsdHighEval.TestReasonCode = TestReasonCodeType.QA
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Advanced, "BUIQA-0016", _
                                        String.Format("Unable to create Stack Flow-to-Load Analysis for system '{0}' level '{1}'.", msysCurrent.MonitoringSystemID, FirstEnumName(olLevel.GetValueOrDefault)))
                    End If

                    ' high sftl has been created
                    sftlHigh.UnitStack = bgwArg.UnitStack
                    sftlHigh.System = msysCurrent
                    sftlHigh.CheckSummary = tsdHighEval
                    sftlHigh.ReferenceSummary = tsdHighSFTLRefSrc
                    sftlHigh.Data = dpaTmpData
                    bgwResults.CheckData.Add(sftlHigh)
                Else
                    e.Cancel = True
                End If

                ' if the monsys is dual range
                If Not bgwThis.CancellationPending Then

                    ' A second evaluation is made only for a range marked with a second normal
                    ' level and only when the high check reached a Passed or Fail result, so a
                    ' high check with no result or another code produces no low check.
                    If mlRange IsNot Nothing AndAlso mlRange.SecondNormalIndicator = Lantarel.Breeze.XmlMonPlan.IndicatorType.Yes Then

                        ' if the high check has a failed or passed result, CREATE
                        If sftlHigh.CheckSummary IsNot Nothing AndAlso (sftlHigh.CheckSummary.TestResultCode = TestSummaryTestResultCodeType.Fail OrElse sftlHigh.CheckSummary.TestResultCode = TestSummaryTestResultCodeType.Passed) Then

                            Dim sftlLow As New QAUI_SFTL_RowTagData()

                            '   *define sftl as the low sftl level for this monsys
                            '   *run sftl test on sftl using standard reference and use default procedure in Breeze to define reference unless reference is defined in XML
                            '   *define slow as sftl
                            olLevel = FindLowestNormalOperatingLevel(mlRange)

                            If Not olLevel.HasValue Then
                                MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Intermediate, "BUIQA-0017", _
                                                String.Format("Unable to determine lowest normal operating level for system '{0}'.", msysCurrent.MonitoringSystemID))
                            End If

                            Dim tsdLowSFTLRefSrc As TestSummaryData = FindSFTLReferenceToUse(bgwArg.MonitoringPlan, bgwArg.UnitStack, bgwArg.MonitorID, bgwArg.EmissionMainOptions, ofHistory, olLevel.GetValueOrDefault, bgwArg.References)
                            If tsdLowSFTLRefSrc Is Nothing Then
                                MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Intermediate, "BUIQA-0018", _
                                                String.Format("Unable to find any Stack Flow-to-Load Reference data for system '{0}' level '{1}'.", msysCurrent.MonitoringSystemID, FirstEnumName(olLevel.GetValueOrDefault)))
                            End If

                            Dim dpaTmpData As New DPADictionary()
                            Dim tsdLowEval As TestSummaryData = DataPrep_SFTL.GetSFTLEvaluation(bgwArg.MonitoringPlan, msysCurrent, tsdLowSFTLRefSrc, bgwResults.ReportData, dpaTmpData)

                            If (Not (tsdLowEval Is Nothing)) Then
                                ' designate the test as a routine audit
                                tsdLowEval.TestReasonCode = TestReasonCodeType.QA
                            Else
                                MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Advanced, "BUIQA-0019", _
                                                String.Format("Unable to create Stack Flow-to-Load Analysis for system '{0}' level '{1}'.", msysCurrent.MonitoringSystemID, FirstEnumName(olLevel.GetValueOrDefault)))
                            End If

                            ' low sftl has been created
                            sftlLow.UnitStack = bgwArg.UnitStack
                            sftlLow.System = msysCurrent
                            sftlLow.CheckSummary = tsdLowEval
                            sftlLow.ReferenceSummary = tsdLowSFTLRefSrc
                            sftlLow.Data = dpaTmpData
                            bgwResults.CheckData.Add(sftlLow)
                        End If

                    End If
                Else
                    e.Cancel = True
                End If

            End If

            ' assign the results
            e.Result = bgwResults

        Else
            e.Result = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Runs on the UI thread for workers that are still in mBackGroundWorkers; workers dropped by
    ''' Setup are ignored. It appends every evaluation that has a CheckSummary to the report list,
    ''' caches the report data, and reports one failure message if any evaluation is missing or none
    ''' was produced. It then detaches the worker's handlers, rebuilds the grid and unlocks the
    ''' toolbar.
    ''' </summary>
    Private Sub BGW_CreateSFTLChecksComplete(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

        Dim bgwResults As BGW_CreateSFTLResults = Nothing
        Dim bgwThis As BackgroundWorker = TryCast(sender, BackgroundWorker)
        If (mBackGroundWorkers.Contains(bgwThis)) Then

            If e.Cancelled OrElse e.Error IsNot Nothing Then
                ' A cancelled or failed run may have produced partial report data, so the cache is
                ' cleared to make the next creation run EmissionsMain again.
                mdpaReportData = Nothing ' signal the report data needs to be updated
            Else
                bgwResults = TryCast(e.Result, BGW_CreateSFTLResults)
            End If

            ' assume no errors so far
            Dim bOK As Boolean = True

            ' add the new checks, if any
            If bgwResults Is Nothing OrElse bgwResults.CheckData.Count = 0 Then

                bOK = False
            Else
                For Each sqadResult As QAUI_SFTL_RowTagData In bgwResults.CheckData
                    If sqadResult.CheckSummary Is Nothing Then
                        bOK = False
                    Else
                        msqadReportSFTLChecks.Add(sqadResult)
                    End If
                Next
                ' The report data is cached even when some evaluations failed, so creating a check
                ' for another system skips the EmissionsMain run.
                mdpaReportData = bgwResults.ReportData

            End If

            If Not bOK Then
                MsgBox("Unable to create Stack Flow-to-Load check.", , My.Application.Info.ProductName)
            End If

            ' Remove the callbacks
            If (Not (bgwThis Is Nothing)) Then
                RemoveHandler bgwThis.DoWork, AddressOf BGW_CreateSFTLChecksMain
                RemoveHandler bgwThis.RunWorkerCompleted, AddressOf BGW_CreateSFTLChecksComplete
                RemoveHandler bgwThis.ProgressChanged, AddressOf BGW_CreateSFTLChecksProgress
                RemoveHandler tsbSummaryCancel.Click, AddressOf BGW_CreateSFTLChecksCancel
                mBackGroundWorkers.Remove(bgwThis)
                bgwThis = Nothing
            Else
                MessageRaising.RaiseMessage(SeverityLevel.[Error], "BUIQA-0020", "Lost reference to background worker, this should not happen!")
            End If

            ' Update the screen
            xgcSFTLChecks.DataRows.Clear()
            ' LoadTestGrid appends only rows, so the old rows are cleared first to prevent
            ' duplicates; the newest check, last in the list, ends up selected.
            LoadTestGrid()

            tspbSummaryProgress.Visible = False : tsbSummaryCancel.Visible = False
            tsbCreate.Enabled = True
            tsbNext.Enabled = True : tsbPrevious.Enabled = True
            Me.Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Raised on the UI thread through the worker's ReportProgress, so the progress bar can be set
    ''' here directly.
    ''' </summary>
    Private Sub BGW_CreateSFTLChecksProgress(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        ' THIS FUNCTION RUNS IN THE MAIN THREAD
        tspbSummaryProgress.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Requests cancellation of every tracked creation worker; each worker notices it at its next
    ''' CancellationPending check, not immediately.
    ''' </summary>
    Private Sub BGW_CreateSFTLChecksCancel(ByVal sender As Object, ByVal e As EventArgs)
        'define that we need a cancel
        For Each bwT As BackgroundWorker In mBackGroundWorkers
            bwT.CancelAsync()
        Next
    End Sub

#End Region


#Region "Load Grid"

    ''' <summary>
    ''' Fills the hourly grid from the captured check's series, with one row per hour of the load
    ''' series that has a flow MODC value; hours without one are skipped. When the MODC marks the
    ''' flow as available, the adjusted and unadjusted flows show their values or "NOT QA" if empty;
    ''' otherwise both show "NOT QA". The error columns are filled the same way regardless of MODC.
    ''' </summary>
    Private Sub LoadHourlyDataGrid()
        If mSFTLAnalysisToCheck IsNot Nothing AndAlso mSFTLAnalysisToCheck.Data IsNot Nothing Then
            ' Series keys are built from the plan's ORIS code and the check's unit or stack ID, as
            ' the evaluation stored them. A series that is absent or of another type yields
            ' Nothing here.
            Dim dpaAtLoad As DPA(Of Boolean) = TryCast(mSFTLAnalysisToCheck.Data.ItemOrNothing(AssembleSFTLDataKey(mmpMonPlan.ORISCode_, mSFTLAnalysisToCheck.UnitStack.ID_, StackFlowToLoadParamEnum.IsAtReferenceLoad)), DPA(Of Boolean))
            Dim dpaLoad As DPANumeric(Of TermiteDecimal) = TryCast(mSFTLAnalysisToCheck.Data.ItemOrNothing(AssembleSFTLDataKey(mmpMonPlan.ORISCode_, mSFTLAnalysisToCheck.UnitStack.ID_, StackFlowToLoadParamEnum.LoadValue)), DPANumeric(Of TermiteDecimal))
            Dim dpaFlowMODC As DPANumeric(Of TermiteDecimal) = TryCast(mSFTLAnalysisToCheck.Data.ItemOrNothing(AssembleSFTLDataKey(mmpMonPlan.ORISCode_, mSFTLAnalysisToCheck.UnitStack.ID_, StackFlowToLoadParamEnum.MODC)), DPANumeric(Of TermiteDecimal))
            Dim dpaAdjustedFlow As DPANumeric(Of TermiteDecimal) = TryCast(mSFTLAnalysisToCheck.Data.ItemOrNothing(AssembleSFTLDataKey(mmpMonPlan.ORISCode_, mSFTLAnalysisToCheck.UnitStack.ID_, StackFlowToLoadParamEnum.AdjustedValue)), DPANumeric(Of TermiteDecimal))
            Dim dpaAdjustedError As DPANumeric(Of TermiteDecimal) = TryCast(mSFTLAnalysisToCheck.Data.ItemOrNothing(AssembleSFTLDataKey(mmpMonPlan.ORISCode_, mSFTLAnalysisToCheck.UnitStack.ID_, StackFlowToLoadParamEnum.AdjustedError)), DPANumeric(Of TermiteDecimal))
            Dim dpaUnadjustedFlow As DPANumeric(Of TermiteDecimal) = TryCast(mSFTLAnalysisToCheck.Data.ItemOrNothing(AssembleSFTLDataKey(mmpMonPlan.ORISCode_, mSFTLAnalysisToCheck.UnitStack.ID_, StackFlowToLoadParamEnum.UnadjustedValue)), DPANumeric(Of TermiteDecimal))
            Dim dpaUnadjustedError As DPANumeric(Of TermiteDecimal) = TryCast(mSFTLAnalysisToCheck.Data.ItemOrNothing(AssembleSFTLDataKey(mmpMonPlan.ORISCode_, mSFTLAnalysisToCheck.UnitStack.ID_, StackFlowToLoadParamEnum.UnadjustedError)), DPANumeric(Of TermiteDecimal))
            Dim dpaRamping As DPA(Of Boolean) = TryCast(mSFTLAnalysisToCheck.Data.ItemOrNothing(AssembleSFTLDataKey(mmpMonPlan.ORISCode_, mSFTLAnalysisToCheck.UnitStack.ID_, StackFlowToLoadParamEnum.IsRamping)), DPA(Of Boolean))
            Dim dpaPreRata As DPA(Of Boolean) = TryCast(mSFTLAnalysisToCheck.Data.ItemOrNothing(AssembleSFTLDataKey(mmpMonPlan.ORISCode_, mSFTLAnalysisToCheck.UnitStack.ID_, StackFlowToLoadParamEnum.IsPreRata)), DPA(Of Boolean))
            xgcSFTLHourlyData.DataRows.Clear()
            If dpaLoad IsNot Nothing Then
                ' The load series drives the loop and provides the timestamps, and the other
                ' series are read at the same index, so all of them are expected to cover the same
                ' hours.
                For idx As Integer = 0 To dpaLoad.Count - 1
                    Dim tmsHourly As Date = dpaLoad.TimestampForIndex(idx)
                    Dim tdFlowMODC As TermiteDecimal = dpaFlowMODC.GetValue(idx)
                    If tdFlowMODC.HasValue Then
                        Dim drRow As DataRow = xgcSFTLHourlyData.DataRows.AddNew()
                        drRow.Cells(MCONST_XGCFIELD_TSTAMP).Value = tmsHourly
                        drRow.Cells(MCONST_XGCFIELD_ATLOAD).Value = dpaAtLoad.GetValue(idx)
                        ' An hour without a load value shows the TermiteDecimal default through
                        ' GetValueOrDefault rather than a blank.
                        drRow.Cells(MCONST_XGCFIELD_LOAD).Value = dpaLoad.GetValue(idx).GetValueOrDefault.ToString()
                        Dim temp As TermiteDecimal
                        Dim strTemp As String

                        ' The MODC is stored as a decimal series and converted to an integer code
                        ' before the availability test; for example, a stored 1.0 is tested as
                        ' code 1.
                        If MODCFunctions.IsMODCAvailable(Convert.ToInt32(tdFlowMODC.GetValueOrDefault)) Then
                            temp = dpaAdjustedFlow.GetValue(idx)

                            If temp.HasValue Then
                                strTemp = temp.GetValueOrDefault.ToString
                            Else
                                strTemp = "NOT QA"
                            End If
                            drRow.Cells(MCONST_XGCFIELD_ADJUSTED).Value = strTemp

                            temp = dpaUnadjustedFlow.GetValue(idx)

                            If temp.HasValue Then
                                strTemp = temp.GetValueOrDefault.ToString
                            Else
                                strTemp = "NOT QA"
                            End If
                            drRow.Cells(MCONST_XGCFIELD_UNADJUSTED).Value = strTemp
                        Else
                            drRow.Cells(MCONST_XGCFIELD_ADJUSTED).Value = "NOT QA"
                            drRow.Cells(MCONST_XGCFIELD_UNADJUSTED).Value = "NOT QA"
                        End If

                        temp = dpaAdjustedError.GetValue(idx)
                        If temp.HasValue Then
                            strTemp = temp.GetValueOrDefault.ToString
                        Else
                            strTemp = "NOT QA"
                        End If
                        drRow.Cells(MCONST_XGCFIELD_ADJERROR).Value = strTemp

                        temp = dpaUnadjustedError.GetValue(idx)
                        If temp.HasValue Then
                            strTemp = temp.GetValueOrDefault.ToString
                        Else
                            strTemp = "NOT QA"
                        End If

                        drRow.Cells(MCONST_XGCFIELD_UNADJERROR).Value = strTemp
                        drRow.Cells(MCONST_XGCFIELD_RAMPING).Value = dpaRamping.GetValue(idx)
                        drRow.Cells(MCONST_XGCFIELD_PRERATA).Value = dpaPreRata.GetValue(idx)
                        drRow.EndEdit()
                    End If
                Next

            End If
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Asks the user to pick a flow system from the plan as of the last date and hour of the
    ''' current quarter, or with no date when no inputs are loaded, and starts creating checks for
    ''' it; cancelling the picker starts nothing.
    ''' </summary>
    Private Sub tsbCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCreate.Click

        Dim dtLastDateTimeInQuarter As Date?

        dtLastDateTimeInQuarter = Nothing
        If memmInputs IsNot Nothing Then dtLastDateTimeInQuarter = Common.General.CalendarRoutines.GetLastDateTimeInQuarter(memmInputs.FirstDateInQuarter)
        Dim ms As QAUIUtilities.MonSysUSP_Selection = QAUIUtilities.SelectFlowSystem(mmpMonPlan, dtLastDateTimeInQuarter, True)
        'Puts up the UI to allow the user to select the name of the monitoring system and the number of the stack where it resides

        If (Not (ms Is Nothing)) Then
            CreateSFTLChecks(ms)
        End If
    End Sub

    ''' <summary>
    ''' Returns the reference test to compare against for the given system, unit or stack, and
    ''' operating level. The newest matching supplied reference competes with the last matching
    ''' history reference before the quarter end, and the supplied one wins only if it has an end
    ''' hour that is no earlier than the history one's, or if there is no history match. It returns
    ''' Nothing when neither source matches.
    ''' </summary>
    Private Function FindSFTLReferenceToUse(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, ByVal usp As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe,
                                            ByVal MID As String, ByVal inputs As Lantarel.Breeze.EmissionsMain.InputOptions, ByVal hf As HistoryFolder,
                                            ByVal lvl As OperatingLevelCodeType, ByVal references As List(Of TestSummaryData)) As TestSummaryData
        ' FIND the newest, most relevant SFTL to use as reference.
        Dim tsdRefReturn As TestSummaryData = Nothing
        Dim tsdNewRef As TestSummaryData = Nothing
        Dim tsdOldRef As TestSummaryData = Nothing

        ' Step 1: First, populate a Test Summary List of QA Tests from the HistoryFolder
        '       Pick the tests before the last date time in the quarter
        Dim sftlHistoryData As IList(Of TestSummaryData) = Nothing
        If hf IsNot Nothing Then
            ' History lookup is limited to SFTL reference tests for this plan's ORIS code and this
            ' unit or stack, up to the last date and hour of the quarter; a Nothing folder skips
            ' history entirely.
            sftlHistoryData = hf.QACertFiles.GetTestSummarySortedList(mp.ORISCode_, usp.ID_, TestTypeCodeType.SFTL, inputs.LastDateTimeInQuarter, HistoryQACertFileCollection.QATestReturnOptions.ReferenceTests).Values
        End If

        ' Step 2: Loop through the supplied references
        If references IsNot Nothing Then

            For Each tsd As TestSummaryData In references

                ' A supplied test must match type, system and unit or stack; each later match
                ' overwrites tsdNewRef, so the last match in list order is used.
                If tsd.TestTypeCode = TestTypeCodeType.SFTL AndAlso tsd.MonitoringSystemID = MID AndAlso tsd.USPID = usp.ID_ Then

                    Dim cRef As FlowToLoadReferenceData = Nothing
                    ' Only the first item is read as the flow-to-load reference; more than one
                    ' item is warned about but still uses item 0, and no items leaves cRef
                    ' Nothing.
                    If tsd.Items.Count = 1 Then
                        cRef = TryCast(tsd.Items(0), FlowToLoadReferenceData)

                    ElseIf tsd.Items.Count > 0 Then
                        cRef = TryCast(tsd.Items(0), FlowToLoadReferenceData)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0068", _
                               String.Format("Flow-to-Load Test Summary '{0}' contains too many reference data records.", tsd.TestNumber))

                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0069", _
                                String.Format("Flow-to-Load Test Summary '{0}' contains no reference data records.", tsd.TestNumber))
                    End If

                    ' A reference at another operating level is passed over silently; only a
                    ' missing or non-reference first item raises a warning.
                    If cRef IsNot Nothing AndAlso cRef.OperatingLevelCode = lvl Then
                        ' create the summary
                        tsdNewRef = tsd
                    ElseIf cRef Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0070", _
                               String.Format("Flow-to-Load Test Summary '{0}' does not contain a Flow-to-Load Reference.", tsd.TestNumber))
                    End If

                End If

            Next

        End If

        If sftlHistoryData IsNot Nothing Then

            For Each tsd As TestSummaryData In sftlHistoryData

                ' History tests were already filtered by type and unit or stack, so only the
                ' system ID is compared here; again the last matching entry in the list's order is
                ' kept.
                If tsd.MonitoringSystemID = MID Then

                    Dim cRef As FlowToLoadReferenceData = Nothing
                    If tsd.Items.Count = 1 Then
                        cRef = TryCast(tsd.Items(0), FlowToLoadReferenceData)

                    ElseIf tsd.Items.Count > 1 Then
                        cRef = TryCast(tsd.Items(0), FlowToLoadReferenceData)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0021", _
                               String.Format("Flow-to-Load Test Summary '{0}' contains too many reference data records.", tsd.TestNumber))

                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0022", _
                                String.Format("Flow-to-Load Test Summary '{0}' contains no reference data records.", tsd.TestNumber))
                    End If

                    If cRef IsNot Nothing AndAlso cRef.OperatingLevelCode = lvl Then
                        ' create the summary
                        tsdOldRef = tsd
                    ElseIf cRef Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0023", _
                               String.Format("Flow-to-Load Test Summary '{0}' does not contain a Flow-to-Load Reference.", tsd.TestNumber))
                    End If

                End If

            Next

        End If

        ' Step 3: Now, compare the two tsd and pick the most recent.
        tsdRefReturn = tsdOldRef

        ' Example: if the history reference ends at the same hour as the supplied one, the
        ' supplied one wins because the comparison is >=. A supplied reference without an end hour
        ' never replaces a history one, and neither does any supplied reference when the history
        ' reference itself has no end hour.
        If tsdNewRef IsNot Nothing Then
            If tsdNewRef.EndDateHour_.HasValue Then
                If tsdRefReturn Is Nothing OrElse (tsdRefReturn.EndDateHour_.HasValue AndAlso tsdNewRef.EndDateHour_.Value >= tsdRefReturn.EndDateHour_.Value) Then
                    tsdRefReturn = tsdNewRef
                End If
            End If
        End If

        Return tsdRefReturn
    End Function

#Region "SFTL Summary"

    ''' <summary>
    ''' Checking Evaluate switches the grid into conflict mode for the first selected check: it
    ''' commits the SftlCheck edits, hides navigation and creation, rebuilds the grid layout and
    ''' lists conflicts. Unchecking rebuilds the test list and reselects the row whose tag is the
    ''' same object as the captured analysis, then restores the toolbar.
    ''' </summary>
    Private Sub tsbEvaluate_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbEvaluate.CheckStateChanged

        If (tsbEvaluate.CheckState = CheckState.Checked) Then

            ' entering Conflict Mode

            ' Remove the previous object
            mSFTLAnalysisToCheck = Nothing

            ' Assure data is saved before switching modes
            If (Not (Me.SftlCheck.ValidateChildren())) Then
                ' If validation of the check editor fails, the toggle is reverted and the mode
                ' stays unchanged; unchecking it raises this handler again and takes the exit path
                ' below.
                tsbEvaluate.Checked = False
                Exit Sub
            End If

            ' modify UI
            tsbNext.Enabled = False : tsbPrevious.Enabled = False
            tsbData.Enabled = False : tsbReference.Enabled = False
            ToolStripSeparator2.Visible = False : ToolStripSeparator3.Visible = False
            tsbNext.Visible = False : tsbPrevious.Visible = False : tsbDelete.Visible = False
            tsbCreate.Visible = False
            tslSFTLChecks.Text = "Evaluation"


            ' Capture row
            mSFTLAnalysisToCheck = TryCast(xgcSFTLChecks.SelectedRows(0).Tag, QAUI_SFTL_RowTagData)

            ' Initialize the SFTL Report Grid in Conflict Mode
            InitializeSFTLCheckGrid(GridDisplay.SFTLCheckConflict)

            ' Re-run the summary check
            LoadConflictGrid()

        Else
            ' exiting Conflict Mode

            ' Initialize the SFTL Report Grid in Test Mode
            InitializeSFTLCheckGrid(GridDisplay.SFTLCheckTest)

            ' Restore the original summary grid of tests
            LoadTestGrid()

            ' depress any selected rows
            While xgcSFTLChecks.SelectedRows.Count > 0
                xgcSFTLChecks.SelectedRows(0).IsSelected = False
            End While

            If mSFTLAnalysisToCheck IsNot Nothing Then

                Dim drT As Row
                Dim bCurrent As Boolean = False
                Dim intIndex As Integer = 0
                ' Advances through the rows until one's tag is the captured analysis; if it was
                ' deleted or the lists were replaced, no row is selected.
                While bCurrent = False AndAlso intIndex < xgcSFTLChecks.DataRows.Count
                    drT = xgcSFTLChecks.DataRows(intIndex)
                    If TryCast(xgcSFTLChecks.DataRows(intIndex).Tag, QAUI_SFTL_RowTagData) IsNot mSFTLAnalysisToCheck Then
                        intIndex += 1
                        Continue While
                    End If
                    bCurrent = True
                    If drT.CanBeSelected Then drT.IsSelected = True
                    If drT.CanBeCurrent Then xgcSFTLChecks.CurrentRow = drT
                    drT.BringIntoView()
                End While

            End If

            ' modify UI buttons
            tsbNext.Enabled = True : tsbPrevious.Enabled = True
            tsbData.Enabled = True : tsbReference.Enabled = True
            ToolStripSeparator2.Visible = True : ToolStripSeparator3.Visible = True
            tsbNext.Visible = True : tsbPrevious.Visible = True
            tsbCreate.Visible = True : tsbDelete.Visible = True
            tslSFTLChecks.Text = "Stack Flow-to-Load Checks"

        End If

    End Sub

#End Region

#Region "Data Page"

    ''' <summary>
    ''' Checking Data shows the hourly series of the first selected check and locks every action
    ''' that would change the selection or the lists; holding Shift while checking it also exports
    ''' the series to a CSV file under the working folder's Logs directory. Unchecking returns to
    ''' the summary panel, with Evaluate enabled only if Reference is not also checked.
    ''' </summary>
    Private Sub tsbData_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbData.CheckStateChanged

        If tsbData.CheckState = CheckState.Checked Then

            ' Display the data, and exiting Test Mode
            tsbReference.Checked = False
            tsbNext.Enabled = False
            tsbPrevious.Enabled = False
            tsbCreate.Enabled = False
            tsbEvaluate.Enabled = False
            tsbDelete.Enabled = False
            Me.xgcSFTLChecks.Enabled = False

            Me.Cursor = Cursors.WaitCursor

            ' Capture the selected row
            mSFTLAnalysisToCheck = TryCast(xgcSFTLChecks.SelectedRows(0).Tag, QAUI_SFTL_RowTagData)

            ' modify the UI
            pnlSFTLTestSummary.Visible = False
            pnlSFTLReference.Visible = False
            pnlSFTLTestData.Visible = True
            If mSFTLAnalysisToCheck IsNot Nothing AndAlso My.Computer.Keyboard.ShiftKeyDown Then
                Dim ref As FlowToLoadReferenceData = Nothing
                ' The export takes the reference's first item as the flow-to-load reference, or
                ' Nothing when the reference test has no items.
                If mSFTLAnalysisToCheck.ReferenceSummary IsNot Nothing AndAlso mSFTLAnalysisToCheck.ReferenceSummary.Items.Count > 0 Then
                    ref = TryCast(mSFTLAnalysisToCheck.ReferenceSummary.Items(0), FlowToLoadReferenceData)
                End If
                ExportDataToCSV(mmpMonPlan.ORISCode_, mSFTLAnalysisToCheck.UnitStack.ID_, mSFTLAnalysisToCheck.System.MID_, IO.Path.Combine(memmInputs.BreezeWorkingFolder, "Logs"), ref, mSFTLAnalysisToCheck.Data)
            End If
            LoadHourlyDataGrid()
            Me.Cursor = Cursors.Default

        Else
            ' Hide the Data Grid
            tsbEvaluate.Enabled = Not tsbReference.Checked
            Me.pnlSFTLTestData.Visible = False
            Me.pnlSFTLReference.Visible = False
            Me.pnlSFTLTestSummary.Visible = True

            ' modify UI buttons
            tsbNext.Enabled = True : tsbPrevious.Enabled = True
            tsbCreate.Enabled = True : tsbDelete.Enabled = True
            Me.xgcSFTLChecks.Enabled = True

        End If

    End Sub

#End Region

#Region "Reference Page"
    ''' <summary>
    ''' Checking Reference shows the reference panel, whose editor was filled from the selected
    ''' row's tag when the selection changed, and locks the list and the other actions. Unchecking
    ''' returns to the summary panel, with Evaluate enabled only if Data is not also checked.
    ''' </summary>
    Private Sub tsbReference_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbReference.CheckStateChanged

        If tsbReference.CheckState = CheckState.Checked Then

            ' Display the reference, and exiting Test Mode
            tsbData.Checked = False
            tsbNext.Enabled = False
            tsbPrevious.Enabled = False
            tsbCreate.Enabled = False
            tsbDelete.Enabled = False
            tsbEvaluate.Enabled = False
            Me.xgcSFTLChecks.Enabled = False

            ' modify the UI
            Me.pnlSFTLTestSummary.Visible = False
            Me.pnlSFTLTestData.Visible = False
            Me.pnlSFTLReference.Visible = True
            Exit Sub

        Else

            ' Hide the reference
            tsbEvaluate.Enabled = Not tsbData.Checked

            ' Display the summary
            Me.pnlSFTLTestSummary.Visible = True
            Me.pnlSFTLTestData.Visible = False
            Me.pnlSFTLReference.Visible = False

            ' modify UI buttons
            tsbNext.Enabled = True : tsbPrevious.Enabled = True
            tsbCreate.Enabled = True : tsbDelete.Enabled = True
            Me.xgcSFTLChecks.Enabled = True

        End If

    End Sub

#End Region

#Region "Item Selection and Actions"

    ''' <summary>
    ''' In test mode, shows the first selected row's check and reference in their editors and
    ''' enables Evaluate, Data and Reference for the parts that are present. It does nothing in
    ''' conflict mode, where rows carry no tags.
    ''' </summary>
    Private Sub xgcSFTLChecks_SelectedRowsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles xgcSFTLChecks.SelectedRowsChanged
        'Updates the controls due to a new check selected

        'Depending on the type of check show/hide buttons that control the display of data
        If tsbEvaluate.CheckState <> CheckState.Checked Then

            If (xgcSFTLChecks.SelectedRows.Count > 0) Then

                Dim rowtagSelected As QAUI_SFTL_RowTagData = TryCast(xgcSFTLChecks.SelectedRows(0).Tag, QAUI_SFTL_RowTagData)
                SftlCheck.QATestSummaryData = rowtagSelected.CheckSummary
                SftlReference.QATestSummaryData = rowtagSelected.ReferenceSummary
                tsbEvaluate.Enabled = Not (rowtagSelected.CheckSummary Is Nothing)
                tsbData.Enabled = Not (rowtagSelected.Data Is Nothing)
                tsbReference.Enabled = Not (rowtagSelected.ReferenceSummary Is Nothing)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Moves the selection one row down after the check editor validates its pending edits; at the
    ''' last row it stays where it is.
    ''' </summary>
    Private Sub tsbNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNext.Click
        Dim dr As DataRow = TryCast(xgcSFTLChecks.CurrentRow, DataRow)

        If dr IsNot Nothing AndAlso SftlCheck.ValidateChildren() Then
            Dim intIndex As Integer = xgcSFTLChecks.DataRows.IndexOf(dr)

            If intIndex < xgcSFTLChecks.DataRows.Count - 1 Then
                dr.IsSelected = False
                dr = xgcSFTLChecks.DataRows(intIndex + 1)
                If dr.CanBeSelected Then dr.IsSelected = True
                If dr.CanBeCurrent Then xgcSFTLChecks.CurrentRow = dr
                dr.BringIntoView()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Moves the selection one row up after validation; at the first row it stays where it is.
    ''' </summary>
    Private Sub tsbPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrevious.Click
        Dim dr As DataRow = TryCast(xgcSFTLChecks.CurrentRow, DataRow)

        If dr IsNot Nothing AndAlso SftlCheck.ValidateChildren() Then
            Dim intIndex As Integer = xgcSFTLChecks.DataRows.IndexOf(dr)

            If intIndex > 0 Then
                dr.IsSelected = False
                dr = xgcSFTLChecks.DataRows(intIndex - 1)
                If dr.CanBeSelected Then dr.IsSelected = True
                If dr.CanBeCurrent Then xgcSFTLChecks.CurrentRow = dr
                dr.BringIntoView()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Removes the current row's check from whichever list holds it and from the grid, then selects
    ''' the row now at the deleted position, or the new last row when the last row was deleted. If
    ''' no rows remain, LoadTestGrid shows the empty placeholder and disables the buttons.
    ''' </summary>
    Private Sub tsbDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDelete.Click

        Dim dr As DataRow = TryCast(xgcSFTLChecks.CurrentRow, DataRow)

        If dr IsNot Nothing Then
            Dim intIndex As Integer = xgcSFTLChecks.DataRows.IndexOf(dr)
            Dim rowtag As QAUI_SFTL_RowTagData = TryCast(dr.Tag, QAUI_SFTL_RowTagData)
            If (msqadImportedSFTLChecks.Contains(rowtag)) Then msqadImportedSFTLChecks.Remove(rowtag)
            If (msqadCreatedSFTLChecks.Contains(rowtag)) Then msqadCreatedSFTLChecks.Remove(rowtag)
            If (msqadReportSFTLChecks.Contains(rowtag)) Then msqadReportSFTLChecks.Remove(rowtag)

            xgcSFTLChecks.DataRows.Remove(dr)

            ' if no checks remain, just re-run the load grid
            If (xgcSFTLChecks.DataRows.Count = 0) Then
                LoadTestGrid()
            Else

                ' select a new grid from the area near where the edit happened, if possible
                If intIndex < xgcSFTLChecks.DataRows.Count - 1 Then
                    dr = xgcSFTLChecks.DataRows(intIndex)
                    If dr.CanBeSelected Then dr.IsSelected = True
                    If dr.CanBeCurrent Then xgcSFTLChecks.CurrentRow = dr
                    dr.BringIntoView()
                Else

                    ' if we're on the last one, then move up by 1
                    dr = xgcSFTLChecks.DataRows(xgcSFTLChecks.DataRows.Count - 1)
                    If dr.CanBeSelected Then dr.IsSelected = True
                    If dr.CanBeCurrent Then xgcSFTLChecks.CurrentRow = dr
                    dr.BringIntoView()
                End If
            End If
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Keeps the grid in step with edits made in the SftlCheck editor. In conflict mode the listed
    ''' conflicts may no longer match the edited check, so they are cleared; in test mode the
    ''' current row's ID, system and result cells are rewritten from its check summary.
    ''' </summary>
    Private Sub SftlCheck_DataEdited(ByVal sender As Object, ByVal e As System.EventArgs) Handles SftlCheck.DataEdited
        If tsbEvaluate.CheckState = CheckState.Checked Then
            If mSFTLAnalysisToCheck IsNot Nothing Then
                xgcSFTLChecks.DataRows.Clear()
            End If
        Else
            Dim dr As Xceed.Grid.DataRow = TryCast(xgcSFTLChecks.CurrentRow, Xceed.Grid.DataRow)
            If dr IsNot Nothing Then


                Dim rowtag As QAUI_SFTL_RowTagData = TryCast(dr.Tag, QAUI_SFTL_RowTagData)
                If (Not (rowtag Is Nothing)) Then
                    Dim qaData As TestSummaryData = rowtag.CheckSummary
                    If (Not (qaData Is Nothing)) Then
                        ' Set the values
                        dr.Cells(MCONST_XGCFIELD_TESTID).Value = qaData.TestNumber
                        dr.Cells(MCONST_XGCFIELD_MID).Value = qaData.MonitoringSystemID
                        If (Not (qaData.TestResultCode = Nothing)) Then
                            dr.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(qaData.TestResultCode)
                        Else
                            dr.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                        End If

                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps the load range to the higher of its normal and second levels. The normal level gives
    ''' the start (Low, Medium or High), and a second level of Medium raises Low to Medium while a
    ''' second level of High raises any level to High. For example, normal Low with second Medium
    ''' gives Medium, and normal High with second Low stays High. It returns Nothing when there is
    ''' no load data or the normal level is NotDefined.
    ''' </summary>
    Private Function FindHighestNormalOperatingLevel(ByVal load As Lantarel.Breeze.XmlMonPlan.MonitoringLoadData) As OperatingLevelCodeType?
        Dim lvl As OperatingLevelCodeType? = Nothing

        If load IsNot Nothing AndAlso load.NormalLevelCode <> Lantarel.Breeze.XmlMonPlan.LevelCodeType.NotDefined Then
            ' convert the NormalLevelCodeType and SecondLevelCodeType to OperatingLevelCodeType

            Dim NormalLevelCode As Lantarel.Breeze.XmlMonPlan.LevelCodeType? = load.NormalLevelCode
            Dim SecondLevelCode As Lantarel.Breeze.XmlMonPlan.LevelCodeType? = load.SecondLevelCode

            Select Case NormalLevelCode.GetValueOrDefault

                Case Lantarel.Breeze.XmlMonPlan.LevelCodeType.Low
                    lvl = OperatingLevelCodeType.Low

                Case Lantarel.Breeze.XmlMonPlan.LevelCodeType.High
                    lvl = OperatingLevelCodeType.High

                Case Lantarel.Breeze.XmlMonPlan.LevelCodeType.Medium
                    lvl = OperatingLevelCodeType.Medium

            End Select
            ' A second level of Low has no case here, so it never lowers the result.
            If SecondLevelCode IsNot Nothing AndAlso SecondLevelCode.HasValue AndAlso SecondLevelCode.GetValueOrDefault <> Lantarel.Breeze.XmlMonPlan.LevelCodeType.NotDefined Then
                Select Case SecondLevelCode.GetValueOrDefault
                    Case Lantarel.Breeze.XmlMonPlan.LevelCodeType.Medium
                        If lvl.Value = OperatingLevelCodeType.Low Then
                            lvl = OperatingLevelCodeType.Medium
                        End If
                    Case Lantarel.Breeze.XmlMonPlan.LevelCodeType.High
                        ' A second level of High raises a Low or Medium normal level to High.
                        If lvl.Value <> OperatingLevelCodeType.High Then
                            lvl = OperatingLevelCodeType.High
                        End If
                End Select
            End If
        End If

        Return lvl
    End Function

    ''' <summary>
    ''' Mirrors FindHighestNormalOperatingLevel, but starts from the second level and lowers it
    ''' using the normal level. A normal level of Medium lowers High to Medium, and a normal level
    ''' of Low lowers any level to Low. For example, second High with normal Medium gives Medium. It
    ''' returns Nothing when there is no load data or the second level is NotDefined.
    ''' </summary>
    Private Function FindLowestNormalOperatingLevel(ByVal load As Lantarel.Breeze.XmlMonPlan.MonitoringLoadData) As OperatingLevelCodeType?
        Dim lvl As OperatingLevelCodeType? = Nothing

        If load IsNot Nothing AndAlso load.SecondLevelCode <> Lantarel.Breeze.XmlMonPlan.LevelCodeType.NotDefined Then
            ' convert the NormalLevelCodeType and SecondLevelCodeType to OperatingLevelCodeType

            Dim NormalLevelCode As Lantarel.Breeze.XmlMonPlan.LevelCodeType? = load.NormalLevelCode
            Dim SecondLevelCode As Lantarel.Breeze.XmlMonPlan.LevelCodeType? = load.SecondLevelCode

            Select Case SecondLevelCode.GetValueOrDefault

                Case Lantarel.Breeze.XmlMonPlan.LevelCodeType.Low
                    lvl = OperatingLevelCodeType.Low

                Case Lantarel.Breeze.XmlMonPlan.LevelCodeType.High
                    lvl = OperatingLevelCodeType.High

                Case Lantarel.Breeze.XmlMonPlan.LevelCodeType.Medium
                    lvl = OperatingLevelCodeType.Medium

            End Select
            If NormalLevelCode IsNot Nothing AndAlso NormalLevelCode.HasValue AndAlso NormalLevelCode.GetValueOrDefault <> Lantarel.Breeze.XmlMonPlan.LevelCodeType.NotDefined Then
                Select Case NormalLevelCode.GetValueOrDefault
                    Case Lantarel.Breeze.XmlMonPlan.LevelCodeType.Medium
                        If lvl.Value = OperatingLevelCodeType.High Then
                            lvl = OperatingLevelCodeType.Medium
                        End If
                    Case Lantarel.Breeze.XmlMonPlan.LevelCodeType.Low
                        If lvl.Value <> OperatingLevelCodeType.Low Then
                            lvl = OperatingLevelCodeType.Low
                        End If
                End Select
            End If
        End If

        Return lvl
    End Function

    ''' <summary>
    ''' Returns True as soon as any qualification of the unit or stack that is in effect at dtm is
    ''' of type PK or PM; it returns False when none match or the collection is empty.
    ''' </summary>
    Private Function IsPeakingUnitStack(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, _
                                    ByVal usp As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe, _
                                    ByVal dtm As Date) As Boolean

        ' look up the qualifications in effect at the given time
        For Each mqd As Lantarel.Breeze.XmlMonPlan.MonitoringQualificationData In usp.MonitoringQualificationData
            ' Both bounds are inclusive dates, so a qualification ending on dtm's day still counts.
            ' Either PK or PM counts as peaking.
            If mqd.BeginDate <= dtm AndAlso mqd.EndDate_ >= dtm.Date Then
                If mqd.QualificationTypeCode = Lantarel.Breeze.XmlMonPlan.QualTypeCodeType.PK OrElse mqd.QualificationTypeCode = Lantarel.Breeze.XmlMonPlan.QualTypeCodeType.PM Then
                    Return True
                End If
            End If
        Next

        Return False

    End Function

#Region "Export CSV"

    ''' <summary>
    ''' Starts a background export of the given SFTL series to a CSV file; the worker neither
    ''' reports progress nor supports cancellation, and the caller continues straight to filling the
    ''' hourly grid.
    ''' </summary>
    Private Sub ExportDataToCSV(ByVal oris As Integer, ByVal usp As String, ByVal mid As String, ByVal folder As String, ByVal reference As FlowToLoadReferenceData, ByVal data As DPADictionary)
        Dim bgw As New BackgroundWorker()
        bgw.WorkerReportsProgress = False
        bgw.WorkerSupportsCancellation = False
        AddHandler bgw.DoWork, AddressOf BGW_ExportCSVMain
        AddHandler bgw.RunWorkerCompleted, AddressOf BGW_ExportCSVComplete
        Dim bgwa As New BGW_ExportCSVDataArgs(oris, usp, mid, folder, reference, data)
        bgw.RunWorkerAsync(bgwa)
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. It writes a CSV only when all SFTL series for this ORIS code and
    ''' unit or stack are present, have the expected types, and share the same begin date, end date
    ''' and point count; otherwise it returns without writing anything. It then writes a header and
    ''' one line per hour, with full values only for hours that have a flow MODC.
    ''' </summary>
    Private Sub BGW_ExportCSVMain(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        ' THIS FUNCTION RUNS IN A DIFFERENT THREAD
        Dim bgwThis As BackgroundWorker = TryCast(sender, BackgroundWorker)
        Dim bgwArgs As BGW_ExportCSVDataArgs = TryCast(e.Argument, BGW_ExportCSVDataArgs)

        If bgwThis IsNot Nothing AndAlso bgwArgs IsNot Nothing AndAlso bgwArgs.SFTLData IsNot Nothing AndAlso bgwArgs.SFTLData.Count <> 0 AndAlso Not String.IsNullOrEmpty(bgwArgs.WorkingFolder) Then

            ' we're going to do some checks to make the columns consistent
            Dim cntDataPoints As Integer = 0
            Dim dtmMin As DateTime = DateTime.MaxValue
            Dim dtmMax As DateTime = DateTime.MinValue
            Dim dpaUnadjustedFlow As DPANumeric(Of TermiteDecimal) = Nothing
            Dim dpaAdjustedFlow As DPANumeric(Of TermiteDecimal) = Nothing
            Dim dpaFlowMODC As DPANumeric(Of TermiteDecimal) = Nothing
            Dim dpaLoad As DPANumeric(Of TermiteDecimal) = Nothing
            Dim dpaUnadjustedError As DPANumeric(Of TermiteDecimal) = Nothing
            Dim dpaAdjustedError As DPANumeric(Of TermiteDecimal) = Nothing
            Dim dpaAtLoad As DPA(Of Boolean) = Nothing
            Dim dpaRamping As DPA(Of Boolean) = Nothing
            Dim dpaPreRata As DPA(Of Boolean) = Nothing

            ' Every value of StackFlowToLoadParamEnum must have a series; a missing key or a
            ' series that does not match the others ends the export.
            For Each env As StackFlowToLoadParamEnum In [Enum].GetValues(GetType(StackFlowToLoadParamEnum))
                Dim strKey As String = AssembleSFTLDataKey(bgwArgs.ORISID, bgwArgs.USPID, env)
                If bgwArgs.SFTLData.ContainsKey(strKey) Then
                    Dim dpaTmp As IDPA = bgwArgs.SFTLData.Item(strKey)
                    ' The first series found sets the reference range and count, and every later
                    ' series must match it exactly, so one index addresses the same hour in all of
                    ' them.
                    If dtmMin = DateTime.MaxValue Then
                        dtmMin = dpaTmp.BeginDate
                        dtmMax = dpaTmp.EndDate
                        cntDataPoints = dpaTmp.Count
                    Else
                        If dtmMin <> dpaTmp.BeginDate OrElse dtmMax <> dpaTmp.EndDate OrElse cntDataPoints <> dpaTmp.Count Then
                            Exit Sub
                        End If
                    End If

                    Select Case env
                        Case StackFlowToLoadParamEnum.UnadjustedValue
                            dpaUnadjustedFlow = TryCast(dpaTmp, DPANumeric(Of TermiteDecimal))
                            If dpaUnadjustedFlow Is Nothing Then
                                Exit Sub
                            End If
                        Case StackFlowToLoadParamEnum.AdjustedValue
                            dpaAdjustedFlow = TryCast(dpaTmp, DPANumeric(Of TermiteDecimal))
                            If dpaAdjustedFlow Is Nothing Then
                                Exit Sub
                            End If
                        Case StackFlowToLoadParamEnum.MODC
                            dpaFlowMODC = TryCast(dpaTmp, DPANumeric(Of TermiteDecimal))
                            If dpaFlowMODC Is Nothing Then
                                Exit Sub
                            End If
                        Case StackFlowToLoadParamEnum.LoadValue
                            dpaLoad = TryCast(dpaTmp, DPANumeric(Of TermiteDecimal))
                            If dpaLoad Is Nothing Then
                                Exit Sub
                            End If
                        Case StackFlowToLoadParamEnum.UnadjustedError
                            dpaUnadjustedError = TryCast(dpaTmp, DPANumeric(Of TermiteDecimal))
                            If dpaUnadjustedError Is Nothing Then
                                Exit Sub
                            End If
                        Case StackFlowToLoadParamEnum.AdjustedError
                            dpaAdjustedError = TryCast(dpaTmp, DPANumeric(Of TermiteDecimal))
                            If dpaAdjustedError Is Nothing Then
                                Exit Sub
                            End If
                        Case StackFlowToLoadParamEnum.IsAtReferenceLoad
                            dpaAtLoad = TryCast(dpaTmp, DPA(Of Boolean))
                            If dpaAtLoad Is Nothing Then
                                Exit Sub
                            End If
                        Case StackFlowToLoadParamEnum.IsRamping
                            dpaRamping = TryCast(dpaTmp, DPA(Of Boolean))
                            If dpaRamping Is Nothing Then
                                Exit Sub
                            End If
                        Case StackFlowToLoadParamEnum.IsPreRata
                            dpaPreRata = TryCast(dpaTmp, DPA(Of Boolean))
                            If dpaPreRata Is Nothing Then
                                Exit Sub
                            End If

                    End Select
                Else
                    Exit Sub
                End If
            Next

            ' now let's store the date info
            Dim csvPath As String = String.Format("SFTL Test Data {0}_{1}_{2} Gen{3:yyyy-MM-dd HH.mm.ss}.csv", bgwArgs.ORISID, bgwArgs.USPID, bgwArgs.MonitorID, Date.Now)
            If bgwArgs.WorkingFolder.EndsWith("\") Then
                csvPath = bgwArgs.WorkingFolder & csvPath
            Else
                csvPath = bgwArgs.WorkingFolder & "\" & csvPath
            End If

            ' create or clear the csv file
            Dim sw As IO.StreamWriter = Nothing
            Try

                ' False for append means an existing file with the same name is overwritten.
                sw = New IO.StreamWriter(csvPath, False)

                ' add the header
                sw.WriteLine("Time,Raw Flow,Adjusted Flow,Load,Raw Error,Adjusted Error,At Load,Ramping,Pre-RATA")

                ' add each value, one by one
                For intI As Integer = 0 To cntDataPoints - 1

                    ' first, extract the time and the flow MODC
                    Dim dtmTmp As DateTime = dpaFlowMODC.TimestampForIndex(intI)
                    Dim tdMODC As TermiteDecimal = Nothing
                    Dim tdValue As TermiteDecimal = Nothing
                    Dim strTdValue As String = ""

                    tdMODC = dpaFlowMODC.GetValue(intI)
                    If tdMODC.HasValue Then

                        ' start the line with the time
                        sw.Write(String.Format("{0:yyyy/MM/dd HH},", dtmTmp))

                        ' add the unadjusted and adjusted values next
                        If MODCFunctions.IsMODCAvailable(Convert.ToInt32(tdMODC.GetValueOrDefault)) Then

                            tdValue = dpaUnadjustedFlow.GetValue(intI)
                            If tdValue.HasValue Then
                                strTdValue = tdValue.GetValueOrDefault.ToString
                            Else
                                strTdValue = "NOT QA"
                            End If
                            strTdValue += ","

                            tdValue = dpaAdjustedFlow.GetValue(intI)
                            If tdValue.HasValue Then
                                strTdValue += tdValue.GetValueOrDefault.ToString
                            Else
                                strTdValue += "NOT QA"
                            End If

                        Else
                            strTdValue = "NOT QA,NOT QA"
                        End If
                        sw.Write(strTdValue & ",")

                        ' add the load value next
                        strTdValue = dpaLoad.GetValue(intI).GetValueOrDefault.ToString
                        sw.Write(strTdValue & ",")

                        ' add the unadjusted and adjusted error values next
                        tdValue = dpaUnadjustedError.GetValue(intI)
                        If tdValue.HasValue Then
                            strTdValue = tdValue.GetValueOrDefault.ToString
                        Else
                            strTdValue = "NOT QA"
                        End If
                        sw.Write(strTdValue & ",")

                        tdValue = dpaAdjustedError.GetValue(intI)
                        If tdValue.HasValue Then
                            strTdValue = tdValue.GetValueOrDefault.ToString
                        Else
                            strTdValue = "NOT QA"
                        End If
                        sw.Write(strTdValue & ",")

                        ' add the flags for is hour at load, ramping, and pre-rata
                        If dpaAtLoad.GetValue(intI) Then
                            strTdValue = "True"
                        Else
                            strTdValue = "False"
                        End If
                        sw.Write(strTdValue & ",")

                        If dpaRamping.GetValue(intI) Then
                            strTdValue = "True"
                        Else
                            strTdValue = "False"
                        End If
                        sw.Write(strTdValue & ",")

                        ' conclude with the indicator of the pre-rata flag
                        If dpaPreRata.GetValue(intI) Then
                            strTdValue = "True"
                        Else
                            strTdValue = "False"
                        End If
                        sw.WriteLine(strTdValue)
                    Else
                        ' no MODC for this hour, so just print the time
                        sw.WriteLine(String.Format("{0:yyyy/MM/dd HH},,,,,,,,", dtmTmp))
                    End If

                Next

            Catch ex As Exception
                ' A write failure is reported as a warning with the path and message; the Finally
                ' block still closes the writer so the file handle is released.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0137", String.Format("Cannot write file {0}, {1}.", csvPath, ex.Message))

            Finally
                If sw IsNot Nothing Then
                    sw.Close()
                End If
                sw = Nothing

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Acts only for workers found in mBackGroundWorkers: it detaches the export handlers and drops
    ''' the worker from that list, or reports a lost reference when the sender is not a
    ''' BackgroundWorker.
    ''' </summary>
    Private Sub BGW_ExportCSVComplete(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Dim bgwThis As BackgroundWorker = TryCast(sender, BackgroundWorker)
        If (mBackGroundWorkers.Contains(bgwThis)) Then

            ' Remove the callbacks
            If (Not (bgwThis Is Nothing)) Then
                RemoveHandler bgwThis.DoWork, AddressOf BGW_ExportCSVMain
                RemoveHandler bgwThis.RunWorkerCompleted, AddressOf BGW_ExportCSVComplete
                mBackGroundWorkers.Remove(bgwThis)
                bgwThis = Nothing
            Else
                MessageRaising.RaiseMessage(SeverityLevel.[Error], "BUIQA-0138", "Lost reference to background worker, this should not happen!")
            End If

        End If

    End Sub


#End Region


End Class
End Namespace
