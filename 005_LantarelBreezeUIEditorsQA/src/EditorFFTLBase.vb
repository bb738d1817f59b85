' Edits fuel flow-to-load baselines. A grid lists baselines, a summary control (FftlBase) shows
' the selected one, and an hourly-data panel and a conflict view share the same screen area. Setup
' or ChangeEmissionInputs resets the three baseline lists and calls LoadTestGrid. tsbCreate starts
' a BackgroundWorker that prepares emissions and history data, finds meter accuracy and PEI tests
' and builds a baseline, which the completion handler adds and shows. Each grid row's Tag holds a
' QAUI_FFBase_RowTagData; the option toolbar edits it and RecalculateSummary writes the results
' back into the baseline's stored averages, ratio, units and exclusion counts.
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Breeze
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class EditorFFTLBase
    Implements IQATestEditor

#Region "Class Level Variables"

#Region "Constants"
    'grid control control column fields
    Private Const MCONST_XGCFIELD_TESTID As String = "TestID"
    ''' <summary>
    ''' Each field name here is both the Xceed column key created in the Initialize routines and the
    ''' key used to read or write cells. A rename must be matched in both places, or cell lookups
    ''' will not find the column.
    ''' </summary>
    Private Const MCONST_XGCFIELD_MID As String = "MID"
    Private Const MCONST_XGCFIELD_DESCRIPTION As String = "Description"
    Private Const MCONST_XGCFIELD_TSTAMP As String = "TStamp"
    Private Const MCONST_XGCFIELD_FLOWVALUE As String = "FlowValue"
    Private Const MCONST_XGCFIELD_HEATVALUE As String = "HeatValue"
    Private Const MCONST_XGCFIELD_LOADVALUE As String = "LoadValue"
    Private Const MCONST_XGCFIELD_COFIRE As String = "CoFire"
    Private Const MCONST_XGCFIELD_RAMPING As String = "Ramping"
    Private Const MCONST_XGCFIELD_LOWLOAD As String = "LowLoad"
    '==================================
    Private MCONST_XGCROW_NOCHECKS As New Xceed.Grid.TextRow("No Fuel Flow-to-Load Baselines Found")
    ''' <summary>
    ''' These two text rows are created once per editor and re-added as header rows whenever a grid
    ''' has no data rows. LoadTestGrid and LoadConflictGrid clear HeaderRows first, so the
    ''' placeholder does not stack.
    ''' </summary>
    Private MCONST_XGCROW_NOCONFLICTS As New Xceed.Grid.TextRow("No Conflicts Found")
    ''' <summary>
    ''' The combo texts double as state flags: the selection handlers compare the combo Text against
    ''' these strings. Default Finish means FinishTime is Nothing, and Fuel Flow-to-Load means
    ''' UseFuelFlow is True.
    ''' </summary>
    Private Const MCONST_COMBO_DEFAULTFINISH As String = "Default Finish"
    Private Const MCONST_COMBO_SPECIFICFINISH As String = "Specific Finish"
    Private Const MCONST_COMBO_FTL As String = "Fuel Flow-to-Load"
    Private Const MCONST_COMBO_GHR As String = "Heat Rate Ratio"

#End Region

#Region "Variables"
    ''' <summary>
    ''' Assigned as DataComparer to the flow, heat and load columns. Their cells hold strings
    ''' (numbers or "NOT QA") rather than numeric values.
    ''' </summary>
    Private mComparer As New QAUIUtilities.TextNumberComparer
    ''' <summary>
    ''' The plan supplies the ORIS code used to build hourly data keys and the
    ''' ReportsAcidRainProgram_ flag read when RecalculateSummary picks OILM units.
    ''' </summary>
    Private mmpMonPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan
    ''' <summary>
    ''' Kept so ChangeEmissionInputs can compare the old and new key fields and decide whether the
    ''' loaded baselines are still valid.
    ''' </summary>
    Private memmInputs As Lantarel.Breeze.EmissionsMain.InputOptions
    ''' <summary>
    ''' Report and history data cached after a successful creation run. When both are set, the next
    ''' worker reuses them and skips the data preparation steps. Setup, every ChangeEmissionInputs
    ''' call and a cancelled or failed run clear them.
    ''' </summary>
    Private mReportData As Lantarel.Common.General.DPADictionary
    Private mHistory As Lantarel.Breeze.EmissionsMain.HistoryData

    ''' <summary>
    ''' The row tag the evaluation or hourly-data view is working on. It is taken from the selected
    ''' row when either toggle is turned on. After evaluation it is matched by reference to reselect
    ''' the same row.
    ''' </summary>
    Private mFFTLBaseToCheck As QAUI_FFBase_RowTagData
    ''' <summary>
    ''' The three sources of baselines. LoadTestGrid shows them in report, imported, created order,
    ''' and tsbDelete removes an entry from whichever list holds it. In this class only the worker
    ''' completion handler adds entries, to the report list.
    ''' </summary>
    Private mfbadImportedFFTLBases As New List(Of QAUI_FFBase_RowTagData)
    Private mfbadReportFFTLBases As New List(Of QAUI_FFBase_RowTagData)
    Private mfbadCreatedFFTLBases As New List(Of QAUI_FFBase_RowTagData)

    ''' <summary>
    ''' Workers still running. Entries are removed, with their handlers, either in the completion
    ''' handler or when Setup resets the editor.
    ''' </summary>
    Private mBackGroundWorkers As New List(Of System.ComponentModel.BackgroundWorker)

#End Region

#End Region

#Region "Class Sub New and related routines"

    ''' <summary>
    ''' Both panels are docked to fill the same area, so whichever one is visible takes the whole
    ''' space. The summary panel starts visible and the hourly data panel hidden.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitializeToolStripItems()
        pnlFFTLTestData.Visible = False
        pnlFFTLTestData.Dock = DockStyle.Fill
        pnlFFTLTestSummary.Visible = True
        pnlFFTLTestSummary.Dock = DockStyle.Fill
        pnlFFTLTopData.Visible = True
        pnlFFTLTopData.Dock = DockStyle.Fill

        ' The shared baseline grid starts in the test-list layout; evaluation later switches it to
        ' the conflict layout.
        InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest)
        InitializeFFTLDataGrid()
    End Sub

    ''' <summary>
    ''' Sets the initial toolbar state: default finish selected with its text box and refresh button
    ''' hidden, fuel flow-to-load ratio selected, and both progress/cancel pairs hidden until a
    ''' worker runs.
    ''' </summary>
    Private Sub InitializeToolStripItems()
        tsbDelete.Enabled = False
        tscmbFinishTime.Items.Add(MCONST_COMBO_DEFAULTFINISH)
        tscmbFinishTime.Items.Add(MCONST_COMBO_SPECIFICFINISH)
        ' No grid rows exist yet, so the combo SelectedIndexChanged handlers this selection raises
        ' skip all row work through their SelectedRows.Count guard.
        tscmbFinishTime.SelectedItem = MCONST_COMBO_DEFAULTFINISH
        tstbFinishTime.Text = ""
        tstbFinishTime.Visible = False
        tsbRefreshFinish.Visible = False

        tscmbFTLGHR.Items.Add(MCONST_COMBO_FTL)
        tscmbFTLGHR.Items.Add(MCONST_COMBO_GHR)
        tscmbFTLGHR.SelectedItem = MCONST_COMBO_FTL

        ' Hides the options strip until a row with hourly data is selected.
        SetOptionBar(Nothing)

        tsbBaselinesCancel.Visible = False
        tspbBaselinesProgress.Visible = False
        tsbDataCancel.Visible = False
        tspbDataProgress.Visible = False

    End Sub

    ''' <summary>
    ''' One Xceed grid (xgcFFTLBases) is reused for two layouts; this enum chooses which columns
    ''' InitializeFFTLBaseGrid builds.
    ''' </summary>
    Private Enum GridDisplay
        FFTLBaseTest
        FFTLBaseConflict
    End Enum

    ''' <summary>
    ''' Clear removes both rows and columns, which is what lets the grid switch between the
    ''' two-column test list and the single Description column. Every caller must reload rows
    ''' afterwards.
    ''' </summary>
    Private Sub InitializeFFTLBaseGrid(ByVal displayType As GridDisplay)
        xgcFFTLBases.Clear()
        xgcFFTLBases.AllowCellNavigation = False
        xgcFFTLBases.SelectionMode = SelectionMode.One
        xgcFFTLBases.Trimming = StringTrimming.EllipsisCharacter
        xgcFFTLBases.ScrollBars = Xceed.Grid.GridScrollBars.None

        ' In the test layout the header row lets users work with the Test ID and System ID
        ' columns; their cells are only written from code.
        Select Case displayType
            Case Is = GridDisplay.FFTLBaseTest
                Dim cmrowFFTLBase As New Xceed.Grid.ColumnManagerRow
                cmrowFFTLBase.AllowCellNavigation = True
                cmrowFFTLBase.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
                cmrowFFTLBase.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                xgcFFTLBases.FixedHeaderRows.Add(cmrowFFTLBase)

                Dim cTestID As New Xceed.Grid.Column(MCONST_XGCFIELD_TESTID)
                cTestID.Title = "Test ID"
                cTestID.ReadOnly = True
                cTestID.Width = 120
                xgcFFTLBases.Columns.Add(cTestID)

                cTestID = New Xceed.Grid.Column(MCONST_XGCFIELD_MID)
                cTestID.Title = "System ID"
                cTestID.ReadOnly = True
                cTestID.Width = 120
                xgcFFTLBases.Columns.Add(cTestID)

            ' The conflict layout has one wide read-only column with word wrapping, so long
            ' conflict descriptions wrap instead of being cut off with an ellipsis.
            Case Is = GridDisplay.FFTLBaseConflict
                Dim cmrowFFTLBase As New Xceed.Grid.ColumnManagerRow
                cmrowFFTLBase.AllowCellNavigation = True
                cmrowFFTLBase.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
                cmrowFFTLBase.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                xgcFFTLBases.FixedHeaderRows.Add(cmrowFFTLBase)

                Dim cDescription As New Xceed.Grid.Column(MCONST_XGCFIELD_DESCRIPTION)
                cDescription.Title = MCONST_XGCFIELD_DESCRIPTION
                cDescription.ReadOnly = True
                cDescription.Width = 300
                cDescription.Trimming = StringTrimming.Word
                cDescription.ClipPartialLine = False
                cDescription.WordWrap = True
                xgcFFTLBases.Columns.Add(cDescription)

        End Select

    End Sub

    ''' <summary>
    ''' Builds the hourly data grid once. The time column is typed Date, the three flags are typed
    ''' Boolean, and the numeric columns are untyped because they may hold "NOT QA".
    ''' </summary>
    Private Sub InitializeFFTLDataGrid()
        xgcFFTLHourlyData.Clear()
        xgcFFTLHourlyData.AllowCellNavigation = False
        xgcFFTLHourlyData.SelectionMode = SelectionMode.One
        xgcFFTLHourlyData.Trimming = StringTrimming.EllipsisCharacter
        xgcFFTLHourlyData.ScrollBars = Xceed.Grid.GridScrollBars.None

        Dim cmrowFFTLData As New Xceed.Grid.ColumnManagerRow
        cmrowFFTLData.AllowCellNavigation = True
        cmrowFFTLData.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
        cmrowFFTLData.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        xgcFFTLHourlyData.FixedHeaderRows.Add(cmrowFFTLData)

        Dim [cDate] As New Xceed.Grid.Column(MCONST_XGCFIELD_TSTAMP, GetType(Date))
        ' Hour resolution only: a timestamp at 13:00 appears with "13" after the date and no
        ' minutes.
        [cDate].FormatSpecifier = "yyyy/MM/dd HH"
        [cDate].Title = "Time"
        [cDate].ReadOnly = True
        [cDate].Width = 120
        xgcFFTLHourlyData.Columns.Add([cDate])

        ' Values here are written as strings by LoadHourlyDataGrid, so mComparer is attached to
        ' give these columns a sort order suited to numeric text.
        [cDate] = New Xceed.Grid.Column(MCONST_XGCFIELD_FLOWVALUE)
        [cDate].Title = "Fuel Flow"
        [cDate].ReadOnly = True
        [cDate].Width = 100
        [cDate].DataComparer = mComparer
        xgcFFTLHourlyData.Columns.Add([cDate])

        [cDate] = New Xceed.Grid.Column(MCONST_XGCFIELD_HEATVALUE)
        [cDate].Title = "Heat Rate"
        [cDate].ReadOnly = True
        [cDate].Width = 100
        [cDate].DataComparer = mComparer
        xgcFFTLHourlyData.Columns.Add([cDate])

        [cDate] = New Xceed.Grid.Column(MCONST_XGCFIELD_LOADVALUE)
        [cDate].Title = "Load"
        [cDate].ReadOnly = True
        [cDate].Width = 100
        [cDate].DataComparer = mComparer
        xgcFFTLHourlyData.Columns.Add([cDate])

        ' Boolean columns receive the cofire, ramping and low-load flags straight from their
        ' hourly series.
        [cDate] = New Xceed.Grid.Column(MCONST_XGCFIELD_COFIRE, GetType(Boolean))
        [cDate].Title = "Cofiring"
        [cDate].ReadOnly = True
        [cDate].Width = 60
        xgcFFTLHourlyData.Columns.Add([cDate])

        [cDate] = New Xceed.Grid.Column(MCONST_XGCFIELD_RAMPING, GetType(Boolean))
        [cDate].Title = "Ramping"
        [cDate].ReadOnly = True
        [cDate].Width = 60
        xgcFFTLHourlyData.Columns.Add([cDate])

        [cDate] = New Xceed.Grid.Column(MCONST_XGCFIELD_LOWLOAD, GetType(Boolean))
        [cDate].Title = "Low Load"
        [cDate].ReadOnly = True
        [cDate].Width = 60
        xgcFFTLHourlyData.Columns.Add([cDate])

    End Sub

    ''' <summary>
    ''' Resets the editor for a new monitoring plan and inputs. Running workers are detached first,
    ''' so a late completion cannot add a baseline built from the previous plan. Then the inputs are
    ''' checked, the state is cleared and the empty list is reloaded.
    ''' </summary>
    Public Sub Setup(ByVal mpMonPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan,
                     ByVal emmInputs As Lantarel.Breeze.EmissionsMain.InputOptions)
        ' Removes this editor's handlers, including the cancel button handler, and drops each
        ' worker from the list. The workers are not cancelled; their completion simply no longer
        ' reaches this editor. The UI locked by CreateFFTLBaseline is unlocked here because no
        ' completion handler will do it now.
        If mBackGroundWorkers.Count > 0 Then
            Do While mBackGroundWorkers.Count > 0
                Dim BGW As System.ComponentModel.BackgroundWorker = mBackGroundWorkers(0)
                RemoveHandler BGW.RunWorkerCompleted, AddressOf BGW_CreateFFTLBaselineComplete
                RemoveHandler BGW.ProgressChanged, AddressOf BGW_CreateFFTLBaselineProgress
                RemoveHandler BGW.DoWork, AddressOf BGW_CreateFFTLBaseMain
                RemoveHandler tsbBaselinesCancel.Click, AddressOf BGW_CreateFFTLBaselineCancel
                mBackGroundWorkers.Remove(BGW)
            Loop

            tsbBaselinesCancel.Visible = False
            tspbBaselinesProgress.Visible = False
            tsbCreate.Enabled = True
            Me.Cursor = Cursors.Default
        End If

        SetOptionBar(Nothing)

        ' The plan and inputs are stored before they are checked, so a later ChangeEmissionInputs
        ' call sees whatever was supplied here, even Nothing.
        mmpMonPlan = mpMonPlan
        memmInputs = emmInputs

        ' Cached report and history data belong to the previous inputs, so they are dropped and
        ' the next creation run prepares fresh data.
        mReportData = Nothing
        mHistory = Nothing

        ' If either toggle was checked, unchecking it raises its CheckStateChanged handler, which
        ' restores the normal test view before the grid is rebuilt.
        tsbEvaluate.CheckState = CheckState.Unchecked
        tsbData.CheckState = CheckState.Unchecked

        ' A missing input or plan leaves the editor disabled, with an empty test-list layout and
        ' no summary shown. It is re-enabled only by a later successful Setup.
        If memmInputs Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0041", "Cannot load FFTL editor, emission input options not supplied.")
            InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest)
            Me.FftlBase.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If

        If mmpMonPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0042", "Cannot load FFTL editor, Monitoring Plan is not supplied.")
            InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest)
            Me.FftlBase.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If
        ' Re-enabled explicitly because an earlier call may have disabled the editor.
        Me.Enabled = True

        ' All three baseline lists start empty after Setup, so LoadTestGrid shows the no-baselines
        ' placeholder until a baseline is created.
        mfbadImportedFFTLBases.Clear()
        mfbadReportFFTLBases.Clear()
        mfbadCreatedFFTLBases.Clear()
        mFFTLBaseToCheck = Nothing
        Me.FftlBase.QATestSummaryData = Nothing

        xgcFFTLBases.DataRows.Clear()

        LoadTestGrid()

    End Sub

    ''' <summary>
    ''' Applies new emission inputs without replacing the plan. Cached report and history data are
    ''' always dropped, but the baseline lists are reset only when a key input field differs from
    ''' the stored one.
    ''' </summary>
    Public Sub ChangeEmissionInputs(ByVal emmInputs As Lantarel.Breeze.EmissionsMain.InputOptions)
        Dim bChanged As Boolean = False
        mReportData = Nothing
        mHistory = Nothing

        tsbEvaluate.CheckState = CheckState.Unchecked
        tsbData.CheckState = CheckState.Unchecked

        ' With Nothing supplied, bChanged stays False and memmInputs keeps its previous value. The
        ' editor is disabled and the baseline lists are left as they were.
        If emmInputs Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0043",
                                        "Cannot load Fuel Flow-to-Load editor, emission input options not supplied.")
            InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest)
            Me.FftlBase.QATestSummaryData = Nothing
            Me.Enabled = False
        Else
            ' Any difference in ORIS, unit, quarter start or the three CeDAR database settings
            ' counts as a change. For example, same ORIS and unit but a new FirstDateInQuarter
            ' sets bChanged and discards every loaded baseline.
            If memmInputs Is Nothing OrElse memmInputs.ORIS <> emmInputs.ORIS OrElse
               memmInputs.UnitID <> emmInputs.UnitID OrElse
               memmInputs.FirstDateInQuarter <> emmInputs.FirstDateInQuarter OrElse
               memmInputs.CedarDataDB <> emmInputs.CedarDataDB OrElse
               memmInputs.CedarConfigDB <> emmInputs.CedarConfigDB OrElse
               memmInputs.CedarUserDB <> emmInputs.CedarUserDB Then
                bChanged = True
            Else
                bChanged = False
            End If
            memmInputs = emmInputs
        End If

        ' The plan check runs after the inputs have been handled, so valid inputs are stored even
        ' when the plan is missing.
        If mmpMonPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0044",
                                        "Cannot load Fuel Flow-to-Load editor, Monitoring Plan is not supplied.")
            InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest)
            Me.FftlBase.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If


        ' Only a real change clears the lists and rebuilds the grid; identical inputs keep the
        ' current baselines and selection.
        If bChanged Then
            mfbadImportedFFTLBases.Clear()
            mfbadReportFFTLBases.Clear()
            mfbadCreatedFFTLBases.Clear()
            mFFTLBaseToCheck = Nothing
            Me.FftlBase.QATestSummaryData = Nothing
            SetOptionBar(Nothing)

            xgcFFTLBases.DataRows.Clear()

            LoadTestGrid()
        End If

    End Sub

#End Region

#Region "Display grid routines"

    ''' <summary>
    ''' Appends one row per baseline summary and selects the last row, pushing its data to the
    ''' summary control and option bar. It does not clear DataRows, so callers clear or
    ''' re-initialize the grid first; otherwise rows would be duplicated.
    ''' </summary>
    Private Sub LoadTestGrid()

        Dim totalRows As Integer = 0
        ' Removes the placeholder text row left by an earlier empty load.
        xgcFFTLBases.HeaderRows.Clear()

        If Me.mfbadReportFFTLBases IsNot Nothing Then
            Dim dr As Xceed.Grid.DataRow

            'add report baseline tests
            For Each fbad As QAUI_FFBase_RowTagData In Me.mfbadReportFFTLBases

                ' Entries whose BaseSummary is Nothing stay in the list but get no row. For
                ' example, after RecalculateSummary fails and clears the summary, that baseline
                ' drops out of the grid on the next reload while its tag remains in the list.
                If fbad.BaseSummary IsNot Nothing Then
                    dr = xgcFFTLBases.DataRows.AddNew()
                    ' The Tag holds the same object that sits in the list, so toolbar edits made
                    ' through the row change the list entry directly.
                    dr.Tag = fbad

                    dr.Cells(MCONST_XGCFIELD_TESTID).Value = fbad.BaseSummary.TestNumber
                    dr.Cells(MCONST_XGCFIELD_MID).Value = fbad.BaseSummary.MonitoringSystemID
                    dr.IsSelected = False

                    totalRows += 1
                    ' EndEdit commits the new row so it becomes part of the grid's data rows.
                    dr.EndEdit()
                End If
            Next

        End If


        ' Imported baselines follow the report baselines, using the same row layout and the same
        ' skip rule for a missing summary.
        If Me.mfbadImportedFFTLBases IsNot Nothing Then
            Dim dr As Xceed.Grid.DataRow

            'add imported baseline tests
            For Each fbad As QAUI_FFBase_RowTagData In Me.mfbadImportedFFTLBases

                If fbad.BaseSummary IsNot Nothing Then
                    dr = xgcFFTLBases.DataRows.AddNew()
                    dr.Tag = fbad

                    dr.Cells(MCONST_XGCFIELD_TESTID).Value = fbad.BaseSummary.TestNumber
                    dr.Cells(MCONST_XGCFIELD_MID).Value = fbad.BaseSummary.MonitoringSystemID
                    dr.IsSelected = False

                    totalRows += 1
                    dr.EndEdit()
                End If
            Next

        End If

        ' Created baselines come last in the grid order.
        If Me.mfbadCreatedFFTLBases IsNot Nothing Then
            Dim dr As Xceed.Grid.DataRow

            'add created baseline tests
            For Each fbad As QAUI_FFBase_RowTagData In Me.mfbadCreatedFFTLBases

                If fbad.BaseSummary IsNot Nothing Then
                    dr = xgcFFTLBases.DataRows.AddNew()
                    dr.Tag = fbad

                    dr.Cells(MCONST_XGCFIELD_TESTID).Value = fbad.BaseSummary.TestNumber
                    dr.Cells(MCONST_XGCFIELD_MID).Value = fbad.BaseSummary.MonitoringSystemID
                    dr.IsSelected = False

                    totalRows += 1
                    dr.EndEdit()
                End If
            Next

        End If

        ' With no rows, the placeholder is shown and every action that needs a selected baseline
        ' is disabled.
        If totalRows = 0 Then
            xgcFFTLBases.HeaderRows.Add(MCONST_XGCROW_NOCHECKS)
            tsbDelete.Enabled = False
            Me.FftlBase.QATestSummaryData = Nothing
            tsbEvaluate.Enabled = False
            tsbData.Enabled = False
            SetOptionBar(Nothing)
        Else
            ' Deselects every row except the last. With three rows, indices 0 and 1 are deselected
            ' and index 2 becomes current and selected.
            For lcv As Integer = 0 To xgcFFTLBases.DataRows.Count - 2
                xgcFFTLBases.DataRows(lcv).IsSelected = False
            Next

            xgcFFTLBases.CurrentRow = xgcFFTLBases.DataRows(xgcFFTLBases.DataRows.Count - 1)
            If xgcFFTLBases.CurrentRow.CanBeSelected Then
                xgcFFTLBases.CurrentRow.IsSelected = True
            End If

            ' The last row's tag drives the summary control and toolbar. Evaluate needs a summary
            ' and Data needs hourly data, so each button is enabled separately.
            Dim data As QAUI_FFBase_RowTagData = TryCast(xgcFFTLBases.CurrentRow.Tag, QAUI_FFBase_RowTagData)
            If data IsNot Nothing Then
                Me.FftlBase.QATestSummaryData = data.BaseSummary
                tsbEvaluate.Enabled = (Me.FftlBase.QATestSummaryData IsNot Nothing)
                tsbData.Enabled = (data.Data IsNot Nothing)
                SetOptionBar(data)
            Else
                Me.FftlBase.QATestSummaryData = Nothing
                tsbEvaluate.Enabled = False
                tsbData.Enabled = False
                SetOptionBar(Nothing)
            End If

            tsbDelete.Enabled = True
        End If


    End Sub

    ''' <summary>
    ''' Fills the hourly grid for mFFTLBaseToCheck, up to the baseline's end hour. With no target or
    ''' no hourly data it returns before clearing, so the grid keeps whatever rows it already had.
    ''' </summary>
    Private Sub LoadHourlyDataGrid()

        If mFFTLBaseToCheck Is Nothing OrElse mFFTLBaseToCheck.Data Is Nothing Then
            Exit Sub
        End If

        ' Every series is looked up by a key built from ORIS code, unit ID, fuel code and
        ' parameter. TryCast yields Nothing when the key is absent or the item has another type.
        Dim dataFlow As DPANumeric(Of TermiteDecimal) = TryCast(mFFTLBaseToCheck.Data.ItemOrNothing(DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_,
                    mFFTLBaseToCheck.UnitPipe.ID_, mFFTLBaseToCheck.FuelSystem.FuelCode, DataPrep_FFTL.FuelFlowBaselineParamEnum.FlowValue)), DPANumeric(Of TermiteDecimal))
        Dim dataHeat As DPANumeric(Of TermiteDecimal) = TryCast(mFFTLBaseToCheck.Data.ItemOrNothing(DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_,
                    mFFTLBaseToCheck.UnitPipe.ID_, mFFTLBaseToCheck.FuelSystem.FuelCode, DataPrep_FFTL.FuelFlowBaselineParamEnum.HeatRateValue)), DPANumeric(Of TermiteDecimal))
        ' The FlowMODC series decides, hour by hour, whether the flow and heat values are
        ' displayed or marked "NOT QA".
        Dim dataFtL As DPANumeric(Of TermiteDecimal) = TryCast(mFFTLBaseToCheck.Data.ItemOrNothing(DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_,
                    mFFTLBaseToCheck.UnitPipe.ID_, mFFTLBaseToCheck.FuelSystem.FuelCode, DataPrep_FFTL.FuelFlowBaselineParamEnum.FlowMODC)), DPANumeric(Of TermiteDecimal))
        Dim dataLoad As DPANumeric(Of TermiteDecimal) = TryCast(mFFTLBaseToCheck.Data.ItemOrNothing(DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_,
                    mFFTLBaseToCheck.UnitPipe.ID_, mFFTLBaseToCheck.FuelSystem.FuelCode, DataPrep_FFTL.FuelFlowBaselineParamEnum.LoadValue)), DPANumeric(Of TermiteDecimal))
        Dim dataCofire As DPA(Of Boolean) = TryCast(mFFTLBaseToCheck.Data.ItemOrNothing(DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_,
                    mFFTLBaseToCheck.UnitPipe.ID_, mFFTLBaseToCheck.FuelSystem.FuelCode, DataPrep_FFTL.FuelFlowBaselineParamEnum.IsCoFire)), DPA(Of Boolean))
        Dim dataRampingHour As DPA(Of Boolean) = TryCast(mFFTLBaseToCheck.Data.ItemOrNothing(DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_,
                    mFFTLBaseToCheck.UnitPipe.ID_, mFFTLBaseToCheck.FuelSystem.FuelCode, DataPrep_FFTL.FuelFlowBaselineParamEnum.IsRamping)), DPA(Of Boolean))
        Dim dataLowLoad As DPA(Of Boolean) = TryCast(mFFTLBaseToCheck.Data.ItemOrNothing(DataPrep_FFTL.AssembleFFTLDataKey(mmpMonPlan.ORISCode_,
                    mFFTLBaseToCheck.UnitPipe.ID_, mFFTLBaseToCheck.FuelSystem.FuelCode, DataPrep_FFTL.FuelFlowBaselineParamEnum.IsLowLoad)), DPA(Of Boolean))

        xgcFFTLHourlyData.DataRows.Clear()

        ' The load series sets the timeline. The other series are read at the same index, so they
        ' are expected to line up with it hour by hour.
        If dataLoad IsNot Nothing Then

            Dim endIndex As Integer = -1
            ' With a baseline end hour, the rows stop at that hour's index in the load series.
            ' Otherwise every hour is shown. An empty load series gives an endIndex of -1 and no
            ' rows.
            If mFFTLBaseToCheck.BaseSummary IsNot Nothing AndAlso
                mFFTLBaseToCheck.BaseSummary.EndDateHour_.HasValue Then
                endIndex = dataLoad.IndexForTimestamp(mFFTLBaseToCheck.BaseSummary.EndDateHour_.Value)
            Else
                endIndex = dataLoad.Count - 1
            End If

            ' For example, if the baseline ends at the hour with index 59, indices 0 through 59
            ' are considered, which is up to 60 rows.
            For lcv As Integer = 0 To endIndex
                Dim dtStamp As DateTime = dataLoad.TimestampForIndex(lcv)
                Dim ftlVal As TermiteDecimal = dataFtL.GetValue(lcv)

                ' Hours with no FlowMODC value are skipped entirely and get no row.
                If ftlVal.HasValue Then
                    Dim rowData As Xceed.Grid.DataRow = xgcFFTLHourlyData.DataRows.AddNew()

                    rowData.Cells(MCONST_XGCFIELD_TSTAMP).Value = dtStamp
                    ' A FlowMODC of 0 shows the stored flow and heat values, or "NOT QA" where a
                    ' value is missing. Any other FlowMODC value shows "NOT QA" in both columns.
                    ' For example, a 0 hour with flow 12.5 shows "12.5".
                    If ftlVal.GetValueOrDefault = 0D Then
                        Dim ffVal As TermiteDecimal = dataFlow.GetValue(lcv)
                        Dim dispVal As String
                        If ffVal.HasValue Then
                            dispVal = ffVal.GetValueOrDefault.ToString
                        Else
                            dispVal = "NOT QA"
                        End If
                        rowData.Cells(MCONST_XGCFIELD_FLOWVALUE).Value = dispVal

                        ffVal = dataHeat.GetValue(lcv)
                        If ffVal.HasValue Then
                            dispVal = ffVal.GetValueOrDefault.ToString
                        Else
                            dispVal = "NOT QA"
                        End If
                        rowData.Cells(MCONST_XGCFIELD_HEATVALUE).Value = dispVal
                    Else
                        rowData.Cells(MCONST_XGCFIELD_FLOWVALUE).Value = "NOT QA"
                        rowData.Cells(MCONST_XGCFIELD_HEATVALUE).Value = "NOT QA"
                    End If


                    ' A missing load value is shown as the type's default value, not left blank.
                    rowData.Cells(MCONST_XGCFIELD_LOADVALUE).Value = dataLoad.GetValue(lcv).GetValueOrDefault.ToString
                    rowData.Cells(MCONST_XGCFIELD_COFIRE).Value = dataCofire.GetValue(lcv)
                    rowData.Cells(MCONST_XGCFIELD_RAMPING).Value = dataRampingHour.GetValue(lcv)
                    rowData.Cells(MCONST_XGCFIELD_LOWLOAD).Value = dataLowLoad.GetValue(lcv)
                    rowData.EndEdit()
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Runs the baseline conflict check for mFFTLBaseToCheck and lists each conflict description.
    ''' It does not clear DataRows; InitializeFFTLBaseGrid or FftlBase_DataEdited clears them first.
    ''' </summary>
    Private Sub LoadConflictGrid()

        Dim conflicts As New List(Of DataCheck_FFTL.FFTLConflicts)
        If mFFTLBaseToCheck IsNot Nothing Then
            ' The checker takes lists, so each summary of the one baseline under check is wrapped
            ' in a single-element list. A missing accuracy or PEI test goes in as a Nothing entry.
            Dim baseSummaries As New List(Of TestSummaryData)
            baseSummaries.Add(mFFTLBaseToCheck.BaseSummary)
            Dim accuracySummaries As New List(Of TestSummaryData)
            accuracySummaries.Add(mFFTLBaseToCheck.AccuracyTestSummary)
            Dim peiSummaries As New List(Of TestSummaryData)
            peiSummaries.Add(mFFTLBaseToCheck.PEITestSummary)

            ' CheckFFTLBaseline fills the conflicts list passed to it. With no target the list
            ' stays empty and only the "No Conflicts Found" row appears.
            DataCheck_FFTL.CheckFFTLBaseline(mmpMonPlan, baseSummaries,
                                             accuracySummaries, peiSummaries, conflicts)
        End If

        Dim totalRows As Integer = 0
        xgcFFTLBases.HeaderRows.Clear()
        For Each conflict As DataCheck_FFTL.FFTLConflicts In conflicts
            Dim dr As Xceed.Grid.DataRow = xgcFFTLBases.DataRows.AddNew()

            dr.Cells(MCONST_XGCFIELD_DESCRIPTION).Value = conflict.Description
            totalRows += 1
            dr.EndEdit()
        Next
        ' The placeholder header row stands in for an empty result so the grid never looks blank.
        If totalRows = 0 Then
            xgcFFTLBases.HeaderRows.Add(MCONST_XGCROW_NOCONFLICTS)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' The selection is limited to the current quarter's last date and time when inputs exist.
    ''' Without inputs, Nothing is passed as the cutoff.
    ''' </summary>
    Private Sub tsbCreate_Click(sender As Object, e As EventArgs) Handles tsbCreate.Click

        Dim cutoffDate As Date? = Nothing
        If Me.memmInputs IsNot Nothing Then
            cutoffDate = CalendarRoutines.GetLastDateTimeInQuarter(Me.memmInputs.FirstDateInQuarter)
        End If
        ' Nothing returned from the selection means no system was picked, and no baseline is
        ' created.
        Dim monsys As QAUIUtilities.MonSysUSP_Selection = QAUIUtilities.SelectFuelSystem(Me.mmpMonPlan, cutoffDate, True)
        If monsys IsNot Nothing Then
            CreateFFTLBaseline(monsys)
        End If

    End Sub

#Region "Baseline Creations Routines"

    ''' <summary>
    ''' Locks the toolbar and starts a worker to build a baseline for the chosen system. The UI
    ''' stays locked until the completion handler, or Setup, restores it.
    ''' </summary>
    Private Sub CreateFFTLBaseline(ByVal monsys As QAUIUtilities.MonSysUSP_Selection)

        Me.Cursor = Cursors.WaitCursor
        tsbNext.Enabled = False
        tsbPrevious.Enabled = False
        tsbEvaluate.Enabled = False
        tsbData.Checked = False
        tsbData.Enabled = False
        SetOptionBar(Nothing)
        tsbCreate.Enabled = False
        tsbDelete.Enabled = False

        tsbBaselinesCancel.Visible = True
        tspbBaselinesProgress.Value = 0
        tspbBaselinesProgress.Visible = True

        Me.FftlBase.QATestSummaryData = Nothing

        If monsys IsNot Nothing Then

            ' The worker is added to mBackGroundWorkers before it starts. The completion handler
            ' ignores any worker not found in that list.
            Dim BGW As New System.ComponentModel.BackgroundWorker
            BGW.WorkerReportsProgress = True
            BGW.WorkerSupportsCancellation = True
            mBackGroundWorkers.Add(BGW)
            AddHandler BGW.DoWork, AddressOf BGW_CreateFFTLBaseMain
            AddHandler BGW.RunWorkerCompleted, AddressOf BGW_CreateFFTLBaselineComplete
            AddHandler BGW.ProgressChanged, AddressOf BGW_CreateFFTLBaselineProgress
            ' A cancel handler is attached per worker and removed again in the completion handler
            ' or in Setup, so one click cancels every worker in the list.
            AddHandler tsbBaselinesCancel.Click, AddressOf BGW_CreateFFTLBaselineCancel

            ' The arguments carry the cached report and history data when present, which lets the
            ' worker skip data preparation on later runs.
            Dim newArgs As New BGW_CreateFFTLArgs(mmpMonPlan, monsys.UnitStackPipe, monsys.MonitorSystem.MID_,
                                                  memmInputs, mReportData, mHistory)
            BGW.RunWorkerAsync(newArgs)
        End If

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It prepares or reuses report and history data, finds the meter
    ''' tests, builds the baseline and returns everything in a BGW_CreateFFTLResults through
    ''' e.Result.
    ''' </summary>
    Private Sub BGW_CreateFFTLBaseMain(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim BGW As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
        Dim bgwParams As BGW_CreateFFTLArgs = TryCast(e.Argument, BGW_CreateFFTLArgs)
        Dim bgwResults As New BGW_CreateFFTLResults

        ' If the sender or argument is not of the expected type, e.Result stays Nothing and the
        ' completion handler reports that no baseline could be made.
        If BGW IsNot Nothing AndAlso bgwParams IsNot Nothing Then
            ' Both cached items are needed to skip preparation; if either is missing, the whole
            ' emissions step chain runs again.
            If bgwParams.ReportData Is Nothing OrElse bgwParams.HistoryData Is Nothing Then
                Dim bSuccess As Boolean
                Dim emmMain As EmissionsMain.Main = Nothing
                emmMain = New EmissionsMain.Main
                emmMain.InputOptions = bgwParams.EmissionMainOptions
                Try

                    tspbBaselinesProgress.ToolTipText = "Loading CeDAR Data Interface"
                    ' Each step runs only while bSuccess is still True, because AndAlso
                    ' short-circuits. After the first failing step the later steps are not called,
                    ' though progress is still reported.
                    bSuccess = emmMain.Step01_LoadCedarDI
                    BGW.ReportProgress(12)

                    ' Cancellation is checked before each step. Once pending, every remaining
                    ' check sets e.Cancel and bSuccess to False, so no report or history data is
                    ' kept.
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step02_LoadMonPlan
                        BGW.ReportProgress(25)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If

                    tspbBaselinesProgress.ToolTipText = "Verifying Input Options"
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step03_VerifyInputOptions
                        BGW.ReportProgress(38)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If

                    tspbBaselinesProgress.ToolTipText = "Copying Input Options"
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step04_CopyInputOptions
                        BGW.ReportProgress(50)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If

                    tspbBaselinesProgress.ToolTipText = "Loading Breeze Hourly Configuration"
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step05_LoadBreezeHourlyConfig
                        ' Copies the Acid Rain Program flag from the plan loaded by the emissions
                        ' run onto the plan passed in the arguments.
                        bgwParams.MonitoringPlan.ReportsAcidRainProgram_ = emmMain.MonPlan.ReportsAcidRainProgram_
                        BGW.ReportProgress(62)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If

                    tspbBaselinesProgress.ToolTipText = "Importing Raw Hourly Data"
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step06_ImportRawHourlyData
                        BGW.ReportProgress(75)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If

                    tspbBaselinesProgress.ToolTipText = "Preparing Unit Data"
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step13_PrepareHourlyUnitData
                        BGW.ReportProgress(80)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If

                    tspbBaselinesProgress.ToolTipText = "Preparing Raw Appendix D Data"
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step14_PrepareHourlyData_AppendixD
                        BGW.ReportProgress(80)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If

                    tspbBaselinesProgress.ToolTipText = "Loading Appendix D History"
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step15_Load3YearsHistoryData_AppendixD
                        BGW.ReportProgress(80)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If

                    tspbBaselinesProgress.ToolTipText = "Preparing Reported Appendix D Data"
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step16_PrepareHourlyData_AppendixD
                        BGW.ReportProgress(80)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If

                    tspbBaselinesProgress.ToolTipText = "Preparing Raw CEM Data"
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step17_PrepareHourlyData_CEM
                        BGW.ReportProgress(90)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If

                    tspbBaselinesProgress.ToolTipText = "Loading Historic CEM Data"
                    If Not BGW.CancellationPending Then
                        bSuccess = bSuccess AndAlso emmMain.Step18_Load3YearsHistoryData_CEM
                        BGW.ReportProgress(100)
                    Else
                        e.Cancel = True
                        bSuccess = False
                    End If
                    tspbBaselinesProgress.ToolTipText = ""
                    ' Only a run where every step succeeded returns its report and history data;
                    ' any failure returns neither.
                    If bSuccess Then
                        bgwResults.ReportData = emmMain.ReportHourlyData
                        bgwResults.HistoryData = emmMain.HistoryData
                    Else
                        bgwResults.ReportData = Nothing
                        bgwResults.HistoryData = Nothing
                    End If
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0045",
                                                String.Format("Error in creating emissions data: " & ex.Message))
                    bgwResults.ReportData = Nothing
                    bgwResults.HistoryData = Nothing
                End Try

            Else
                ' Cached data from an earlier successful run is passed straight through.
                bgwResults.ReportData = bgwParams.ReportData
                bgwResults.HistoryData = bgwParams.HistoryData
            End If

            ' Only the history is rebuilt here. If ParseFiles fails or throws, both results are
            ' cleared, so the system check below skips baseline creation.
            If bgwResults.HistoryData Is Nothing Then
                'this should have been created by the emissions wizard run, but just in case
                bgwResults.HistoryData = New EmissionsMain.HistoryData(memmInputs.BreezeOfficialDataFolder)
                Try

                    If Not bgwResults.HistoryData.Loader.Folder.ParseFiles() Then
                        bgwResults.ReportData = Nothing
                        bgwResults.HistoryData = Nothing
                    End If
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0046",
                                                String.Format("Error in creating emissions data: " & ex.Message))
                    bgwResults.ReportData = Nothing
                    bgwResults.HistoryData = Nothing
                End Try
            End If

            ' The monitoring system is looked up by its MID on the chosen unit or pipe.
            Dim monSystem As XmlMonPlan.MonitoringSystemData = bgwParams.UnitPipe.FindMonSystem_(bgwParams.MonitorID)

            ' Without the system or history data, e.Result is Nothing and the completion handler
            ' shows its failure message.
            If monSystem IsNot Nothing AndAlso
                bgwResults.HistoryData IsNot Nothing Then
                Dim fbadData As New QAUI_FFBase_RowTagData
                ' Cancellation is checked once more before the test searches and baseline
                ' calculation.
                If Not BGW.CancellationPending Then
                    ' The accuracy test is found first because its end time sets the PEI search
                    ' window of 30 days either side.
                    Dim accuracyTest As TestSummaryData = FindHistoryMeterAccuracyTest(bgwParams.MonitoringPlan, bgwParams.UnitPipe,
                                                            bgwParams.MonitorID, bgwParams.EmissionMainOptions, bgwResults.HistoryData.Loader.Folder)

                    Dim dtAccuracy? As Date = Nothing
                    If accuracyTest IsNot Nothing Then
                        dtAccuracy = accuracyTest.EndDateTime_
                    End If
                    Dim peiTest As TestSummaryData = FindHistoryMeterPEITest(bgwParams.MonitoringPlan, bgwParams.UnitPipe,
                                                            bgwParams.MonitorID, bgwParams.EmissionMainOptions, dtAccuracy, bgwResults.HistoryData.Loader.Folder)

                    ' Missing meter tests are reported as an error, but creation still goes on
                    ' with whatever was found.
                    If accuracyTest Is Nothing AndAlso peiTest Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.User, "BUIQA-0047",
                                                    String.Format("Unable to find any Fuel Meter qa test data for system '{0}'.", bgwParams.MonitorID))
                    End If


                    ' GetFFTLBaseline fills baseData with the hourly series that
                    ' LoadHourlyDataGrid and RecalculateSummary later read. An exception is logged
                    ' and treated like a Nothing result.
                    Dim baseSummary As TestSummaryData = Nothing
                    Dim baseData As New DPADictionary
                    Try
                        baseSummary = DataPrep_FFTL.GetFFTLBaseline(bgwParams.MonitoringPlan, bgwParams.UnitPipe, bgwParams.MonitorID,
                                                                accuracyTest, peiTest, bgwResults.ReportData, bgwResults.HistoryData,
                                                                baseData, True, True, True, DataPrep_FFTL.BaselineRatioType.FuelFlowToLoad,
                                                                Date.MinValue, False)
                    Catch ex As Exception
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0161",
                                                    String.Format("Unable to create Fuel Flow-to-Load Baseline for system '{0}'.", monSystem.MonitoringSystemID), ex)
                        baseSummary = Nothing
                    End Try
                    If baseSummary Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.End_User, "BUIQA-0048",
                                                    String.Format("Unable to create Fuel Flow-to-Load Baseline for system '{0}'.", monSystem.MonitoringSystemID))
                    End If

                    ' The tag starts excluding cofire, ramping and low-load hours, uses the fuel
                    ' flow ratio and has no specific finish time. This matches the toolbar
                    ' defaults shown by SetOptionBar.
                    fbadData.UnitPipe = bgwParams.UnitPipe
                    fbadData.FuelSystem = monSystem
                    fbadData.BaseSummary = baseSummary
                    fbadData.AccuracyTestSummary = accuracyTest
                    fbadData.PEITestSummary = peiTest
                    fbadData.Data = baseData
                    fbadData.UseFuelFlow = True
                    fbadData.ExcludeCoFire = True
                    fbadData.ExcludeRamping = True
                    fbadData.ExcludeLowLoad = True
                    fbadData.FinishTime = Nothing
                    ' The tag is returned only when a baseline summary was produced; otherwise the
                    ' completion handler shows its failure message.
                    If fbadData.BaseSummary IsNot Nothing Then
                        bgwResults.CheckData = fbadData
                    End If
                Else
                    e.Cancel = True
                End If

                ' Results are returned even when CheckData is empty, so the prepared report and
                ' history data can still be cached. The completion handler reads them only when
                ' CheckData is set.
                e.Result = bgwResults
            Else
                e.Result = Nothing
            End If

        End If

    End Sub


    ''' <summary>
    ''' Runs on the UI thread. It adds a successful baseline to the report list, caches its data,
    ''' detaches the worker and unlocks the toolbar.
    ''' </summary>
    Private Sub BGW_CreateFFTLBaselineComplete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        Dim results As BGW_CreateFFTLResults = Nothing
        Dim BGW As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
        ' Workers already detached by Setup are ignored.
        If mBackGroundWorkers.Contains(BGW) Then
            ' Cancelled or failed runs are checked before reading e.Result, because
            ' BackgroundWorker throws when Result is read after cancellation or an error. Cached
            ' data is dropped in that case.
            If e.Cancelled OrElse e.Error IsNot Nothing Then
                mReportData = Nothing
                mHistory = Nothing
            Else
                results = TryCast(e.Result, BGW_CreateFFTLResults)
            End If

            If results Is Nothing OrElse results.CheckData Is Nothing Then
                MsgBox("Unable to create Fuel Flow-to-Load baseline.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Else
                ' The new baseline goes to the report list, and its report and history data become
                ' the cache for the next creation run.
                mfbadReportFFTLBases.Add(results.CheckData)
                mReportData = results.ReportData
                mHistory = results.HistoryData
            End If

            ' Detaching every handler keeps the worker from reaching this editor again. The cancel
            ' button handler must also go, or later clicks would call it.
            If BGW IsNot Nothing Then
                RemoveHandler BGW.DoWork, AddressOf BGW_CreateFFTLBaseMain
                RemoveHandler BGW.RunWorkerCompleted, AddressOf BGW_CreateFFTLBaselineComplete
                RemoveHandler BGW.ProgressChanged, AddressOf BGW_CreateFFTLBaselineProgress
                RemoveHandler tsbBaselinesCancel.Click, AddressOf BGW_CreateFFTLBaselineCancel
                mBackGroundWorkers.Remove(BGW)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0049",
                                            "Lost reference to background worker, this should not happen!")
            End If

            ' LoadTestGrid selects the last row. That is the new baseline only when the imported
            ' and created lists, which are loaded after the report list, are empty.
            xgcFFTLBases.DataRows.Clear()
            LoadTestGrid()

            tspbBaselinesProgress.Visible = False
            tsbBaselinesCancel.Visible = False
            ' The placeholder is a header row, so the row count is 0 exactly when no baselines are
            ' listed.
            tsbDelete.Enabled = (xgcFFTLBases.DataRows.Count > 0)
            tsbCreate.Enabled = True
            tsbData.Enabled = (xgcFFTLBases.DataRows.Count > 0)
            tsbEvaluate.Enabled = (xgcFFTLBases.DataRows.Count > 0)
            tsbNext.Enabled = True
            tsbPrevious.Enabled = True

            Me.Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the worker's percentage (0 to 100) onto the toolbar progress bar.
    ''' </summary>
    Private Sub BGW_CreateFFTLBaselineProgress(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        tspbBaselinesProgress.Value = e.ProgressPercentage

    End Sub

    ''' <summary>
    ''' Requests cancellation from every running worker. Each worker notices it at its next
    ''' CancellationPending check.
    ''' </summary>
    Private Sub BGW_CreateFFTLBaselineCancel(ByVal sender As Object, ByVal e As System.EventArgs)
        For Each BGW As System.ComponentModel.BackgroundWorker In mBackGroundWorkers
            BGW.CancelAsync()
        Next
    End Sub

    ''' <summary>
    ''' Returns the latest FFACC or FFACCTT test, up to the quarter end, for any component of the
    ''' system. For an FFACC test, its end time is replaced by the reinstallation date plus hour
    ''' when both are given and parse. Returns Nothing when the system or the history folder is
    ''' missing.
    ''' </summary>
    Private Function FindHistoryMeterAccuracyTest(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe,
                                                  ByVal MID As String, ByVal inputs As EmissionsMain.InputOptions,
                                                  ByVal hf As OfficialData.HistoryFolder) As TestSummaryData

        Dim retVal As TestSummaryData = Nothing
        Dim histFFACC As IList(Of TestSummaryData) = Nothing
        Dim histFFACCTT As IList(Of TestSummaryData) = Nothing
        Dim monsys As XmlMonPlan.MonitoringSystemData = usp.FindMonSystem_(MID)

        If monsys Is Nothing Then
            Return retVal
        End If

        ' All tests of both types up to the last date and time of the quarter, each as a list of
        ' summaries.
        If hf IsNot Nothing Then
            histFFACC = hf.QACertFiles.GetTestSummarySortedList(mp.ORISCode_, usp.ID_, XmlQACert.TestTypeCodeType.FFACC,
                                                        inputs.LastDateTimeInQuarter,
                                                        OfficialData.HistoryQACertFileCollection.QATestReturnOptions.AllTests).Values
            histFFACCTT = hf.QACertFiles.GetTestSummarySortedList(mp.ORISCode_, usp.ID_, XmlQACert.TestTypeCodeType.FFACCTT,
                                                               inputs.LastDateTimeInQuarter,
                                                               OfficialData.HistoryQACertFileCollection.QATestReturnOptions.AllTests).Values
        End If

        ' Exit For leaves only the component loop, so each test is compared against the current
        ' best at most once.
        If histFFACC IsNot Nothing Then
            For Each sumData As XmlQACert.TestSummaryData In histFFACC
                For Each c As XmlMonPlan.MonitoringSystemComponentData In monsys.MonitoringSystemComponentData
                    If sumData.ComponentID = c.ComponentID Then
                        If retVal Is Nothing Then
                            retVal = sumData
                            Exit For
                        Else
                            ' The candidate's effective end starts as its EndDateTime_, or the
                            ' default Date when it has none.
                            Dim newEndTime As Date = sumData.EndDateTime_.GetValueOrDefault
                            Dim fuelData As XmlQACert.FuelFlowmeterAccuracyData = Nothing
                            If sumData.Items.Count > 0 Then
                                fuelData = TryCast(sumData.Items(0), XmlQACert.FuelFlowmeterAccuracyData)
                            End If
                            If fuelData IsNot Nothing Then
                                ' Both reinstallation fields must be non-empty. If only the date
                                ' is present, the Xor is True and the plain EndDateTime_ is used
                                ' instead.
                                If Not (String.IsNullOrEmpty(fuelData.ReinstallationDate) Xor
                                        String.IsNullOrEmpty(fuelData.ReinstallationHour)) AndAlso
                                    Not String.IsNullOrEmpty(fuelData.ReinstallationDate) Then
                                    Dim dtDate As Date = Date.MinValue
                                    Dim iHour As Integer = 0
                                    If Date.TryParse(fuelData.ReinstallationDate, dtDate) AndAlso
                                       Integer.TryParse(fuelData.ReinstallationHour, iHour) Then
                                        ' For example, a ReinstallationHour of "14" gives 14:00 on
                                        ' the reinstallation date.
                                        newEndTime = dtDate.AddHours(iHour)
                                    End If
                                End If
                            End If
                            fuelData = Nothing

                            ' The current best gets the same reinstallation adjustment, so both
                            ' sides are compared on equal terms.
                            Dim oldEndTime As Date = retVal.EndDateTime_.GetValueOrDefault
                            If retVal.Items.Count > 0 Then
                                fuelData = TryCast(retVal.Items(0), XmlQACert.FuelFlowmeterAccuracyData)
                            End If
                            If fuelData IsNot Nothing Then
                                If Not (String.IsNullOrEmpty(fuelData.ReinstallationDate) Xor
                                        String.IsNullOrEmpty(fuelData.ReinstallationHour)) AndAlso
                                    Not String.IsNullOrEmpty(fuelData.ReinstallationDate) Then
                                    Dim dtDate As Date = Date.MinValue
                                    Dim iHour As Integer = 0
                                    If Date.TryParse(fuelData.ReinstallationDate, dtDate) AndAlso
                                       Integer.TryParse(fuelData.ReinstallationHour, iHour) Then
                                        oldEndTime = dtDate.AddHours(iHour)
                                    End If
                                End If
                            End If
                            ' On a tie the earlier-found test is kept; a strictly later effective
                            ' end replaces it.
                            If newEndTime <= oldEndTime Then
                                Exit For
                            Else
                                retVal = sumData
                                Exit For
                            End If
                        End If
                    End If
                Next
            Next
        End If


        ' FFACCTT candidates are compared by their own EndDateTime_. Only the current best is
        ' adjusted for reinstallation, and only when it is an FFACC test.
        If histFFACCTT IsNot Nothing Then
            For Each sumData As XmlQACert.TestSummaryData In histFFACCTT
                For Each c As XmlMonPlan.MonitoringSystemComponentData In monsys.MonitoringSystemComponentData
                    If sumData.ComponentID = c.ComponentID Then
                        If retVal Is Nothing Then
                            retVal = sumData
                            Exit For
                        Else
                            Dim newEndTime As Date = sumData.EndDateTime_.GetValueOrDefault
                            Dim oldEndTime As Date = retVal.EndDateTime_.GetValueOrDefault
                            Dim fuelData As XmlQACert.FuelFlowmeterAccuracyData = Nothing
                            If retVal.TestTypeCode = XmlQACert.TestTypeCodeType.FFACC AndAlso
                               retVal.Items.Count > 0 Then
                                fuelData = TryCast(retVal.Items(0), XmlQACert.FuelFlowmeterAccuracyData)
                            End If
                            If fuelData IsNot Nothing Then
                                If Not (String.IsNullOrEmpty(fuelData.ReinstallationDate) Xor
                                        String.IsNullOrEmpty(fuelData.ReinstallationHour)) AndAlso
                                    Not String.IsNullOrEmpty(fuelData.ReinstallationDate) Then
                                    Dim dtDate As Date = Date.MinValue
                                    Dim iHour As Integer = 0
                                    If Date.TryParse(fuelData.ReinstallationDate, dtDate) AndAlso
                                       Integer.TryParse(fuelData.ReinstallationHour, iHour) Then
                                        oldEndTime = dtDate.AddHours(iHour)
                                    End If
                                End If
                            End If

                            If newEndTime <= oldEndTime Then
                                Exit For
                            Else
                                retVal = sumData
                                Exit For
                            End If
                        End If
                    End If
                Next
            Next

        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Picks the latest FF test of one of the system's components that either falls in the
    ''' component's active period or ends within 30 days either side of the accuracy test. With no
    ''' accuracy date, only the first condition can match.
    ''' </summary>
    Private Function FindHistoryMeterPEITest(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe,
                                              ByVal MID As String, ByVal inputs As EmissionsMain.InputOptions,
                                             ByVal dateOfAccuracyTest As Date?, ByVal hf As OfficialData.HistoryFolder) As TestSummaryData

        Dim retVal As TestSummaryData = Nothing
        Dim histTest As IList(Of TestSummaryData) = Nothing
        Dim monsys As XmlMonPlan.MonitoringSystemData = usp.FindMonSystem_(MID)

        If monsys Is Nothing Then
            Return retVal
        End If

        If hf IsNot Nothing Then
            ' PEI tests up to the quarter end for this unit or pipe. An empty result is logged
            ' with the lookup values for diagnosis.
            histTest = hf.QACertFiles.GetTestSummarySortedList(mp.ORISCode_, usp.ID_, XmlQACert.TestTypeCodeType.PEI,
                                                        inputs.LastDateTimeInQuarter,
                                                        OfficialData.HistoryQACertFileCollection.QATestReturnOptions.AllTests).Values
            If histTest Is Nothing OrElse histTest.Count = 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BUIQA-0159",
                                            "Did not find any fuel flowmeter PEI tests.",
                                            {"ORIS=" & mp.ORISCode_, "USPID=" & usp.ID_, "LastDateTimeInQuarter=" & inputs.LastDateTimeInQuarter,
                                             "Folder=" & hf.FolderName})
            End If

        End If

        ' Exit For leaves only the component loop, so each PEI test is weighed once against the
        ' current best.
        If histTest IsNot Nothing Then
            For Each sumData As XmlQACert.TestSummaryData In histTest
                For Each c As XmlMonPlan.MonitoringSystemComponentData In monsys.MonitoringSystemComponentData
                    'we need to make sure the test date matches the component date by no more than 30 days
                    If (sumData.ComponentID = c.ComponentID AndAlso sumData.EndDateTime_.HasValue AndAlso
                        (sumData.EndDateTime_.Value >= c.BeginDateHour_ AndAlso sumData.EndDateTime_.Value <= c.EndDateHour_)) OrElse
                       (sumData.ComponentID = c.ComponentID AndAlso sumData.EndDateTime_.HasValue AndAlso
                        (sumData.EndDateTime_.Value <= c.EndDateHour_ AndAlso
                         dateOfAccuracyTest.HasValue AndAlso
                         Math.Abs(DateDiff(DateInterval.Day, dateOfAccuracyTest.Value, sumData.EndDateTime_.Value)) <= 30)) Then

                        ' Keeps the latest matching end time; on a tie the earlier-found test
                        ' stays. For example, with the accuracy test ending on day D, a PEI test
                        ' ending 20 days before D and before the component's end matches even
                        ' outside the component's active hours.
                        If retVal IsNot Nothing AndAlso sumData.EndDateTime_.GetValueOrDefault <= retVal.EndDateTime_.GetValueOrDefault Then
                            Exit For
                        Else
                            retVal = sumData
                            Exit For
                        End If
                    End If
                Next

                ' While nothing has matched, an info message is raised for each PEI test examined,
                ' naming its component, end time and test number.
                If retVal Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BUIQA-0160",
                                                String.Format("Did not find active component for PEI test date/time. Or, PEI test not within +/- {0} days of accuracy test.",
                                                              30),
                                                 {"CID=" & sumData.ComponentID, "PEITestEndDateTime=" & sumData.EndDateTime_.GetValueOrDefault, "AccuracyTestDate=" & dateOfAccuracyTest.GetValueOrDefault,
                                                 "TestNumber=" & sumData.TestNumber})
                End If
            Next
        End If

        Return retVal

    End Function
#End Region

#Region "Load Test Summary"
    ''' <summary>
    ''' Checked swaps the summary panel for the hourly data panel and locks the list and toolbar
    ''' until it is unchecked. Unchecked restores them. The target row is the first selected row of
    ''' the baseline grid.
    ''' </summary>
    Private Sub tsbData_CheckStateChanged(sender As Object, e As EventArgs) Handles tsbData.CheckStateChanged

        If tsbData.CheckState = CheckState.Checked Then
            tsbNext.Enabled = False
            tsbPrevious.Enabled = False
            tsbEvaluate.Enabled = False
            tsbCreate.Enabled = False
            tsbDelete.Enabled = False

            xgcFFTLBases.Enabled = False
            tsBaselineOptions.Enabled = False

            Me.Cursor = Cursors.WaitCursor
            ' The selected row's tag becomes mFFTLBaseToCheck, which LoadHourlyDataGrid reads.
            mFFTLBaseToCheck = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)
            pnlFFTLTestSummary.Visible = False
            pnlFFTLTestData.Visible = True
            LoadHourlyDataGrid()
            Me.Cursor = Cursors.Default
        Else
            pnlFFTLTestData.Visible = False
            pnlFFTLTestSummary.Visible = True
            tsBaselineOptions.Enabled = True
            tsbNext.Enabled = True
            tsbPrevious.Enabled = True
            tsbCreate.Enabled = True
            tsbDelete.Enabled = True

            xgcFFTLBases.Enabled = True
            tsbEvaluate.Enabled = True
        End If

    End Sub

#End Region

#Region "Evaluation Results Handling"
    ''' <summary>
    ''' Checked switches the shared grid to the conflict layout for the selected baseline. Unchecked
    ''' rebuilds the test list and reselects the same baseline.
    ''' </summary>
    Private Sub tsbEvaluate_CheckStateChanged(sender As Object, e As EventArgs) Handles tsbEvaluate.CheckStateChanged
        If tsbEvaluate.CheckState = CheckState.Checked Then
            mFFTLBaseToCheck = Nothing

            ' Pending edits in the summary control must validate first. Unchecking here raises
            ' this handler again with the Else branch, which rebuilds the list; the toolbar has
            ' not been hidden yet, so nothing needs restoring.
            If Not Me.FftlBase.ValidateChildren() Then
                tsbEvaluate.Checked = False
                Exit Sub
            End If

            ' Navigation, creation, deletion and the data toggle are hidden or disabled so the
            ' evaluated baseline cannot change under the conflict view.
            tsbNext.Enabled = False
            tsbPrevious.Enabled = False
            tsbData.Enabled = False
            ToolStripSeparator4.Visible = False
            ToolStripSeparator5.Visible = False
            tsbNext.Visible = False
            tsbPrevious.Visible = False
            tsbCreate.Visible = False
            tsbDelete.Visible = False

            tslBaselines.Text = "Evaluation"
            mFFTLBaseToCheck = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)
            ' Re-initializing clears all rows and columns before LoadConflictGrid adds the
            ' conflict rows.
            InitializeFFTLBaseGrid(GridDisplay.FFTLBaseConflict)

            LoadConflictGrid()
        Else

            ' LoadTestGrid selects the last row. The loop below clears every selection so the
            ' search can reselect the evaluated baseline instead.
            InitializeFFTLBaseGrid(GridDisplay.FFTLBaseTest)
            LoadTestGrid()

            Do While xgcFFTLBases.SelectedRows.Count > 0
                xgcFFTLBases.SelectedRows(0).IsSelected = False
            Loop

            ' The hidden toolbar items are restored only when an evaluation target was set.
            If mFFTLBaseToCheck IsNot Nothing Then

                Dim tstRow As Xceed.Grid.Row
                Dim bFound As Boolean = False
                Dim rowIndex As Integer = 0
                Do Until bFound OrElse rowIndex >= xgcFFTLBases.DataRows.Count
                    tstRow = xgcFFTLBases.DataRows(rowIndex)
                    ' The match is by object reference against the stored tag, so the reselected
                    ' row is the exact baseline that was evaluated.
                    If TryCast(xgcFFTLBases.DataRows(rowIndex).Tag, QAUI_FFBase_RowTagData) Is mFFTLBaseToCheck Then
                        bFound = True
                        If tstRow.CanBeSelected Then
                            tstRow.IsSelected = True
                        End If
                        If tstRow.CanBeCurrent Then
                            xgcFFTLBases.CurrentRow = tstRow
                        End If
                        tstRow.BringIntoView()
                    Else
                        rowIndex += 1
                    End If
                Loop

                tsbNext.Enabled = True
                tsbPrevious.Enabled = True
                tsbData.Enabled = True
                ToolStripSeparator4.Visible = True
                ToolStripSeparator5.Visible = True
                tsbNext.Visible = True
                tsbPrevious.Visible = True
                tsbCreate.Visible = True
                tsbDelete.Visible = True

                tslBaselines.Text = "Fuel Flow-to-Load Baselines"
            End If

        End If
    End Sub

    ''' <summary>
    ''' Outside evaluation, it refreshes the current row's Test ID and System ID cells from its
    ''' summary. During evaluation, it reruns the conflict check so the conflict list follows each
    ''' edit.
    ''' </summary>
    Private Sub FftlBase_DataEdited(ByVal sender As Object, ByVal e As System.EventArgs) Handles FftlBase.DataEdited
        If tsbEvaluate.CheckState <> CheckState.Checked Then
            Dim rowData As Xceed.Grid.DataRow = TryCast(xgcFFTLBases.CurrentRow, Xceed.Grid.DataRow)
            If rowData IsNot Nothing Then
                Dim tagData As QAUI_FFBase_RowTagData = TryCast(rowData.Tag, QAUI_FFBase_RowTagData)
                If tagData IsNot Nothing Then
                    Dim baseSummary As TestSummaryData = tagData.BaseSummary
                    If baseSummary IsNot Nothing Then
                        rowData.Cells(MCONST_XGCFIELD_TESTID).Value = baseSummary.TestNumber
                        rowData.Cells(MCONST_XGCFIELD_MID).Value = baseSummary.MonitoringSystemID
                    End If
                End If
            End If
        Else
            If mFFTLBaseToCheck IsNot Nothing Then
                xgcFFTLBases.DataRows.Clear()
                LoadConflictGrid()
            End If
        End If
    End Sub
#End Region

#Region "Button Events"
    ''' <summary>
    ''' Ignored during evaluation, when the grid holds conflict rows. Otherwise it pushes the
    ''' selected baseline into the summary control and sets the button states and option bar to
    ''' match it.
    ''' </summary>
    Private Sub xgcFFTLBases_SelectedRowsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles xgcFFTLBases.SelectedRowsChanged
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLBases.SelectedRows.Count > 0 Then
            Dim data As QAUI_FFBase_RowTagData = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)
            Me.FftlBase.QATestSummaryData = data.BaseSummary
            If data IsNot Nothing Then
                tsbEvaluate.Enabled = (data.BaseSummary IsNot Nothing)
                tsbData.Enabled = (data.Data IsNot Nothing)
                SetOptionBar(data)
            Else
                tsbEvaluate.Enabled = False
                tsbData.Enabled = False
                SetOptionBar(Nothing)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves the selection one row down after the summary control validates. Invalid edits block
    ''' the move, and the last row stays selected.
    ''' </summary>
    Private Sub tsbNext_Click(sender As Object, e As EventArgs) Handles tsbNext.Click
        Dim currentRow As Xceed.Grid.DataRow = TryCast(xgcFFTLBases.CurrentRow, Xceed.Grid.DataRow)

        If currentRow IsNot Nothing Then
            If Not Me.FftlBase.ValidateChildren() Then
                Exit Sub
            End If

            Dim rowIndex As Integer = xgcFFTLBases.DataRows.IndexOf(currentRow)
            If rowIndex < xgcFFTLBases.DataRows.Count - 1 Then
                currentRow.IsSelected = False
                currentRow = xgcFFTLBases.DataRows(rowIndex + 1)
                If currentRow.CanBeSelected Then
                    currentRow.IsSelected = True
                End If
                If currentRow.CanBeCurrent Then
                    xgcFFTLBases.CurrentRow = currentRow
                End If
                currentRow.BringIntoView()
            Else
                'stay at current row
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of tsbNext_Click, one row up; the first row stays selected.
    ''' </summary>
    Private Sub tsbPrevious_Click(sender As Object, e As EventArgs) Handles tsbPrevious.Click
        Dim currentRow As Xceed.Grid.DataRow = TryCast(xgcFFTLBases.CurrentRow, Xceed.Grid.DataRow)

        If currentRow IsNot Nothing Then
            If Not Me.FftlBase.ValidateChildren() Then
                Exit Sub
            End If

            Dim rowIndex As Integer = xgcFFTLBases.DataRows.IndexOf(currentRow)
            If rowIndex > 0 Then
                currentRow.IsSelected = False
                currentRow = xgcFFTLBases.DataRows(rowIndex - 1)
                If currentRow.CanBeSelected Then
                    currentRow.IsSelected = True
                End If
                If currentRow.CanBeCurrent Then
                    xgcFFTLBases.CurrentRow = currentRow
                End If
                currentRow.BringIntoView()
            Else
                'stay at current row
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the current baseline from whichever source list holds it, by reference, and from the
    ''' grid, then selects a neighbouring row.
    ''' </summary>
    Private Sub tsbDelete_Click(sender As Object, e As EventArgs) Handles tsbDelete.Click
        Dim currentRow As Xceed.Grid.DataRow = TryCast(xgcFFTLBases.CurrentRow, Xceed.Grid.DataRow)
        If currentRow IsNot Nothing Then
            Dim rowIndex As Integer = xgcFFTLBases.DataRows.IndexOf(currentRow)
            Dim fbadData As QAUI_FFBase_RowTagData = TryCast(currentRow.Tag, QAUI_FFBase_RowTagData)

            If mfbadImportedFFTLBases.Contains(fbadData) Then
                mfbadImportedFFTLBases.Remove(fbadData)
            End If
            If mfbadReportFFTLBases.Contains(fbadData) Then
                mfbadReportFFTLBases.Remove(fbadData)
            End If
            If mfbadCreatedFFTLBases.Contains(fbadData) Then
                mfbadCreatedFFTLBases.Remove(fbadData)
            End If

            xgcFFTLBases.DataRows.Remove(currentRow)
            ' When the last row goes, LoadTestGrid shows the placeholder and disables the
            ' selection-dependent buttons.
            If xgcFFTLBases.DataRows.Count = 0 Then
                LoadTestGrid()
            Else
                ' With five rows, deleting index 2 leaves four rows; since 2 < 3, the row now at
                ' index 2, formerly index 3, is selected. Deleting the last row selects the new
                ' last row.
                If rowIndex < xgcFFTLBases.DataRows.Count - 1 Then
                    currentRow = xgcFFTLBases.DataRows(rowIndex)
                    If currentRow.CanBeSelected Then
                        currentRow.IsSelected = True
                    End If
                    If currentRow.CanBeCurrent Then
                        xgcFFTLBases.CurrentRow = currentRow
                    End If
                    currentRow.BringIntoView()
                Else
                    currentRow = xgcFFTLBases.DataRows(xgcFFTLBases.DataRows.Count - 1)
                    If currentRow.CanBeSelected Then
                        currentRow.IsSelected = True
                    End If
                    If currentRow.CanBeCurrent Then
                        xgcFFTLBases.CurrentRow = currentRow
                    End If
                    currentRow.BringIntoView()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each option handler stores the toolbar state in the selected tag and recalculates its
    ''' summary. It then re-runs the selection handler so the summary control and the exclusion
    ''' counts on the buttons show the new results.
    ''' </summary>
    Private Sub tsbCofire_Click(sender As Object, e As EventArgs) Handles tsbCofire.Click
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLBases.SelectedRows.Count > 0 Then
            Dim data As QAUI_FFBase_RowTagData = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)
            data.ExcludeCoFire = tsbCofire.Checked
            RecalculateSummary(data)
            xgcFFTLBases_SelectedRowsChanged(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the cofire option, for low-load hours.
    ''' </summary>
    Private Sub tsbLowLoad_Click(sender As Object, e As EventArgs) Handles tsbLowLoad.Click
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLBases.SelectedRows.Count > 0 Then
            Dim data As QAUI_FFBase_RowTagData = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)
            data.ExcludeLowLoad = tsbLowLoad.Checked
            RecalculateSummary(data)
            xgcFFTLBases_SelectedRowsChanged(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the cofire option, for ramping hours.
    ''' </summary>
    Private Sub tsbRamping_Click(sender As Object, e As EventArgs) Handles tsbRamping.Click
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLBases.SelectedRows.Count > 0 Then
            Dim data As QAUI_FFBase_RowTagData = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)
            data.ExcludeRamping = tsbRamping.Checked
            RecalculateSummary(data)
            xgcFFTLBases_SelectedRowsChanged(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' The fuel flow-to-load choice sets UseFuelFlow True; the heat rate ratio choice sets it
    ''' False, which makes RecalculateSummary use the gross heat rate ratio instead.
    ''' </summary>
    Private Sub tscmbFTLGHR_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tscmbFTLGHR.SelectedIndexChanged
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLBases.SelectedRows.Count > 0 Then
            Dim data As QAUI_FFBase_RowTagData = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)

            If tscmbFTLGHR.Text = MCONST_COMBO_FTL Then
                data.UseFuelFlow = True
            Else
                data.UseFuelFlow = False
            End If
            RecalculateSummary(data)
            xgcFFTLBases_SelectedRowsChanged(Me, New System.EventArgs)

        End If

    End Sub

    ''' <summary>
    ''' Default finish hides the time box and clears FinishTime. Specific finish shows the box,
    ''' seeded with the baseline's current end hour, and uses its parsed text as FinishTime.
    ''' </summary>
    Private Sub tscmbFinishTime_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tscmbFinishTime.SelectedIndexChanged
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLBases.SelectedRows.Count > 0 Then
            Dim data As QAUI_FFBase_RowTagData = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)

            If tscmbFinishTime.Text = MCONST_COMBO_DEFAULTFINISH Then
                tstbFinishTime.Visible = False
                tstbFinishTime.Text = ""
                tsbRefreshFinish.Visible = False
            Else
                ' When the summary has no end hour, the box starts empty and FinishTime ends up
                ' Nothing, the same as the default finish.
                If data.BaseSummary.EndDateHour_.HasValue Then
                    tstbFinishTime.Text = data.BaseSummary.EndDateHour_.ToString
                Else
                    tstbFinishTime.Text = ""
                End If
                tstbFinishTime.Visible = True
                tsbRefreshFinish.Visible = True
            End If

            data = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)
            If tscmbFinishTime.Text = MCONST_COMBO_DEFAULTFINISH Then
                data.FinishTime = Nothing
            Else
                Dim finishTime As DateTime
                If DateTime.TryParse(tstbFinishTime.Text, finishTime) Then
                    data.FinishTime = finishTime
                Else
                    data.FinishTime = Nothing
                End If
            End If

            RecalculateSummary(data)
            xgcFFTLBases_SelectedRowsChanged(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Copies every option from the toolbar into the selected tag at once, then recalculates. This
    ''' is how a typed specific finish time is applied.
    ''' </summary>
    Private Sub tsbRefreshFinish_Click(sender As Object, e As EventArgs) Handles tsbRefreshFinish.Click
        If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLBases.SelectedRows.Count > 0 Then
            Dim data As QAUI_FFBase_RowTagData = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)

            data.ExcludeCoFire = tsbCofire.Checked
            data.ExcludeRamping = tsbRamping.Checked
            data.ExcludeLowLoad = tsbLowLoad.Checked

            If tscmbFTLGHR.Text = MCONST_COMBO_FTL Then
                data.UseFuelFlow = True
            Else
                data.UseFuelFlow = False
            End If

            If tscmbFinishTime.Text = MCONST_COMBO_DEFAULTFINISH Then
                data.FinishTime = Nothing
            Else
                Dim finishTime As DateTime
                If DateTime.TryParse(tstbFinishTime.Text, finishTime) Then
                    data.FinishTime = finishTime
                Else
                    data.FinishTime = Nothing
                End If
            End If

            RecalculateSummary(data)
            xgcFFTLBases_SelectedRowsChanged(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Enter applies a typed finish time only if it parses and falls within the begin and end dates
    ''' of the first hourly series. Other input is left for Validating to report.
    ''' </summary>
    Private Sub tstbFinishTime_KeyUp(sender As Object, e As KeyEventArgs) Handles tstbFinishTime.KeyUp

        Dim finishTime As DateTime
        If e.KeyCode = Keys.Enter AndAlso DateTime.TryParse(tstbFinishTime.Text, finishTime) Then
            Dim data As QAUI_FFBase_RowTagData = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)
            Dim firstDPA As IDPA = data.Data.FirstItem
            If finishTime >= firstDPA.BeginDate AndAlso finishTime <= firstDPA.EndDate Then
                tsbRefreshFinish_Click(sender, New System.EventArgs)
            End If
        End If

    End Sub

    Private Sub tstbFinishTime_Validated(sender As Object, e As EventArgs) Handles tstbFinishTime.Validated
    End Sub

    ''' <summary>
    ''' In specific-finish mode, text that does not parse as a date is rejected. A parsed time
    ''' outside the first hourly series' begin and end dates is also rejected, with the valid range
    ''' shown. In both cases e.Cancel keeps the focus in the box.
    ''' </summary>
    Private Sub tstbFinishTime_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles tstbFinishTime.Validating
        Dim finishTime As DateTime
        If Not DateTime.TryParse(tstbFinishTime.Text, finishTime) AndAlso tscmbFinishTime.Text <> MCONST_COMBO_DEFAULTFINISH Then
            MsgBox(String.Format("{0} is not a valid time entry.", tstbFinishTime.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        Else
            If tsbEvaluate.CheckState <> CheckState.Checked AndAlso xgcFFTLBases.SelectedRows.Count > 0 Then
                Dim data As QAUI_FFBase_RowTagData = TryCast(xgcFFTLBases.SelectedRows(0).Tag, QAUI_FFBase_RowTagData)
                Dim firstDPA As IDPA = data.Data.FirstItem
                If finishTime < firstDPA.BeginDate OrElse finishTime > firstDPA.EndDate Then
                    MsgBox(String.Format("Valid time entries must be between {0} and {1}.", firstDPA.BeginDate.ToString, firstDPA.EndDate.ToString))
                    e.Cancel = True
                End If
            End If

        End If
    End Sub

#End Region

#Region "Get inserted and final records by finished status of work"

    ''' <summary>
    ''' Returns the non-empty baseline summaries in imported, report, created order. This differs
    ''' from the grid's report, imported, created order.
    ''' </summary>
    Public ReadOnly Property QATests() As List(Of TestSummaryData) Implements IQATestEditor.QATests
        Get
            Dim retVal As New List(Of TestSummaryData)

            Dim fftlData As QAUI_FFBase_RowTagData
            For Each fftlData In mfbadImportedFFTLBases
                If fftlData.BaseSummary IsNot Nothing Then
                    retVal.Add(fftlData.BaseSummary)
                End If
            Next
            For Each fftlData In mfbadReportFFTLBases
                If fftlData.BaseSummary IsNot Nothing Then
                    retVal.Add(fftlData.BaseSummary)
                End If
            Next

            For Each fftlData In mfbadCreatedFFTLBases
                If fftlData.BaseSummary IsNot Nothing Then
                    retVal.Add(fftlData.BaseSummary)
                End If
            Next

            Return retVal
        End Get
    End Property

#End Region

#Region "Set Display OptionBar"
    ''' <summary>
    ''' Shows the options strip only for baselines with hourly data. It mirrors the tag's exclusion
    ''' flags, finish time and ratio type onto the toolbar and labels the buttons with the
    ''' baseline's excluded-hour counts.
    ''' </summary>
    Private Sub SetOptionBar(ByVal data As QAUI_FFBase_RowTagData)
        If data Is Nothing OrElse data.Data Is Nothing Then
            tsBaselineOptions.Visible = False
            Exit Sub
        End If

        tsBaselineOptions.Visible = True
        ' DISPLAY PARAMETERS FROM THE DATA STORED IN THE ROWTAG DATA CLASS
        tsbCofire.Checked = data.ExcludeCoFire
        tsbRamping.Checked = data.ExcludeRamping
        tsbLowLoad.Checked = data.ExcludeLowLoad
        ' Changing a combo selection here raises its SelectedIndexChanged handler. For the
        ' selected row, that handler writes the combo state back into the tag and recalculates.
        If data.FinishTime.HasValue Then
            tscmbFinishTime.SelectedItem = MCONST_COMBO_SPECIFICFINISH
            tstbFinishTime.Visible = True
            tstbFinishTime.Text = data.FinishTime.Value.ToString
            tsbRefreshFinish.Visible = True
        Else
            tscmbFinishTime.SelectedItem = MCONST_COMBO_DEFAULTFINISH
        End If
        If data.UseFuelFlow Then
            tscmbFTLGHR.SelectedItem = MCONST_COMBO_FTL
        Else
            tscmbFTLGHR.SelectedItem = MCONST_COMBO_GHR
        End If

        ' The counts come from the baseline's first item when that item is fuel flow-to-load
        ' baseline data. In every other case the buttons show 0.
        Dim fftlBaselineData As XmlQACert.FuelFlowToLoadBaselineData = Nothing
        If data.BaseSummary IsNot Nothing AndAlso data.BaseSummary.Items.Count > 0 Then
            fftlBaselineData = TryCast(data.BaseSummary.Items(0), XmlQACert.FuelFlowToLoadBaselineData)
        End If

        If fftlBaselineData IsNot Nothing Then
            If fftlBaselineData.NumberOfHoursExcludedCofiring_.HasValue Then
                ' For example, 12 excluded cofiring hours label the button "12 Cofire"; a missing
                ' count shows "0 Cofire".
                tsbCofire.Text = String.Format("{0} Cofire", fftlBaselineData.NumberOfHoursExcludedCofiring_.Value)
            Else
                tsbCofire.Text = "0 Cofire"
            End If
            If fftlBaselineData.NumberOfHoursExcludedRamping_.HasValue Then
                tsbRamping.Text = String.Format("{0} Ramping", fftlBaselineData.NumberOfHoursExcludedRamping_.Value)
            Else
                tsbRamping.Text = "0 Ramping"
            End If
            If fftlBaselineData.NumberOfHoursExcludedLowRange_.HasValue Then
                tsbLowLoad.Text = String.Format("{0} Low Load", fftlBaselineData.NumberOfHoursExcludedLowRange_.Value)
            Else
                tsbLowLoad.Text = "0 Low Load"
            End If
        Else
            tsbCofire.Text = "0 Cofire"
            tsbRamping.Text = "0 Ramping"
            tsbLowLoad.Text = "0 Low Load"
        End If
    End Sub
#End Region

#Region "structures"

    ''' <summary>
    ''' Per-row state for one baseline: its unit or pipe, fuel system, baseline, accuracy and PEI
    ''' summaries, hourly series and user options. The same instance sits in one source list and on
    ''' its grid row's Tag. The defaults exclude all three hour types and use the fuel flow ratio.
    ''' </summary>
    Friend Class QAUI_FFBase_RowTagData
        Friend UnitPipe As XmlMonPlan.IUnitStackPipe
        Friend FuelSystem As XmlMonPlan.MonitoringSystemData
        Friend BaseSummary As XmlQACert.TestSummaryData = Nothing
        Friend AccuracyTestSummary As XmlQACert.TestSummaryData = Nothing
        Friend PEITestSummary As XmlQACert.TestSummaryData = Nothing
        Friend Data As DPADictionary = Nothing
        Friend ExcludeCoFire As Boolean = True
        Friend ExcludeRamping As Boolean = True
        Friend ExcludeLowLoad As Boolean = True
        Friend UseFuelFlow As Boolean = True
        Friend FinishTime As Date? = Nothing
    End Class

    ''' <summary>
    ''' Recomputes the baseline from the tag's hourly data and options, then writes the end hour,
    ''' averages, ratio, units and exclusion counts into the baseline's first item. If the data
    ''' yields nothing, the tag's BaseSummary is cleared.
    ''' </summary>
    Private Sub RecalculateSummary(ByRef fftlData As QAUI_FFBase_RowTagData)
        ' CHANGE CALCULATION RESULTS BASED ON NEW DATA RANGE
        If fftlData Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQIQA-0040",
                                        "Cannot recalculate Fuel Flow-to-Load baseline without data.")
            Exit Sub
        End If

        ' UseFuelFlow picks the ratio type: fuel flow-to-load when True, gross heat rate ratio
        ' when False.
        Dim baselineType As DataPrep_FFTL.BaselineRatioType = DataPrep_FFTL.BaselineRatioType.FuelFlowToLoad
        If Not fftlData.UseFuelFlow Then
            baselineType = DataPrep_FFTL.BaselineRatioType.GrossHeatRateRatio
        End If


        ' The hours used and the excluded-hour counts come from the tag's hourly data, after
        ' cofire, ramping and low-load hours are excluded as set in the tag and the series is cut
        ' at FinishTime when one is given.
        Dim newData? As DataPrep_FFTL.FuelFlowBaselineDataSummary = DataPrep_FFTL.FuelFlowBaselineFromData(fftlData.Data, mmpMonPlan.ORISCode_,
                                                                 fftlData.UnitPipe.ID_, fftlData.FuelSystem.FuelCode,
                                                                 fftlData.ExcludeCoFire, fftlData.ExcludeRamping,
                                                                 fftlData.ExcludeLowLoad, baselineType, fftlData.FinishTime)
        If newData.HasValue Then

            ' Fewer than 168 hours used leaves the baseline without an end hour. For example, 150
            ' hours clears it, while 200 hours stores the computed end hour.
            If newData.Value.HoursUsed < 168 Then
                fftlData.BaseSummary.EndDateHour_ = Nothing
            Else
                fftlData.BaseSummary.EndDateHour_ = newData.Value.EndDateHour
            End If

            Dim monLoad As XmlMonPlan.MonitoringLoadData = Nothing
            Dim loadUOM As XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType = Nothing

            ' The monitoring load record is found at the computed end hour, or at the end of the
            ' first hourly series when there is none. Its units decide the unit codes below.
            If newData.Value.EndDateHour.HasValue Then
                monLoad = fftlData.UnitPipe.FindMonitorLoad_(newData.Value.EndDateHour.Value)
            Else
                monLoad = fftlData.UnitPipe.FindMonitorLoad_(fftlData.Data.FirstItem.EndDate)
            End If

            If monLoad IsNot Nothing Then
                loadUOM = monLoad.MaximumLoadUnitsOfMeasureCode
            End If

            ' UPDATES FUEL FLOW BASELINE CALCULATIONS BASED ON NEW DATA
            Dim baselineData As XmlQACert.FuelFlowToLoadBaselineData = Nothing
            ' Only a first item of fuel flow-to-load baseline data is updated. With any other item
            ' type, the end hour is still changed but nothing else is.
            If fftlData.BaseSummary.Items.Count > 0 Then
                baselineData = TryCast(fftlData.BaseSummary.Items(0), XmlQACert.FuelFlowToLoadBaselineData)
            End If
            If baselineData IsNot Nothing Then
                'Fuel Flow-to-Load Baseline Calculation Section
                baselineData.AverageLoad_ = newData.Value.AverageLoad
                ' The fuel flow branch clears the heat rate fields and sets the ratio to average
                ' flow over average load. For example, 500 over 250 gives 2. A missing value or a
                ' zero average load leaves the ratio Nothing.
                If fftlData.UseFuelFlow Then
                    baselineData.AverageFuelFlowRate_ = newData.Value.AverageFuelFlow
                    baselineData.AverageHourlyHeatInputRate_ = Nothing
                    baselineData.GHRUnitsOfMeasureCode = Nothing
                    baselineData.BaselineGHR_ = Nothing
                    'average fuel flow-to-load
                    If newData.Value.AverageFuelFlow.HasValue AndAlso
                        newData.Value.AverageLoad.HasValue AndAlso newData.Value.AverageLoad.Value <> 0D Then
                        baselineData.BaselineFuelFlowToLoadRatio_ = newData.Value.AverageFuelFlow.Value / newData.Value.AverageLoad.Value
                    Else
                        baselineData.BaselineFuelFlowToLoadRatio_ = Nothing
                    End If

                    'Fuel Flow-to-load units
                    Select Case loadUOM
                        ' The unit code depends on the load units and the system type. For MMBTUHR
                        ' load: GAS gives Item7, OILV gives Item9, and OILM gives Item9 for Acid
                        ' Rain Program plans or Item8 otherwise.
                        Case Is = XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.MMBTUHR
                            Select Case fftlData.FuelSystem.SystemTypeCode
                                Case Is = XmlMonPlan.SystemTypeCodeType.GAS
                                    baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item7
                                Case Is = XmlMonPlan.SystemTypeCodeType.OILV
                                    baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item9
                                Case Is = XmlMonPlan.SystemTypeCodeType.OILM
                                    ' OILM systems take the OILV code when the plan reports under
                                    ' the Acid Rain Program.
                                    If mmpMonPlan.ReportsAcidRainProgram_ Then
                                        baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item9
                                    Else
                                        baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item8
                                    End If
                                Case Else
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0034",
                                                                String.Format("Invalid system used in determining fuel flow-to-load baseline, system '{0}' is a '{1}' system and not a fuel system.",
                                                                              fftlData.FuelSystem.MID_, fftlData.FuelSystem.SystemTypeCode.ToString))
                                    baselineData.FuelFlowToLoadUOMCode = Nothing
                            End Select


                        ' KLBHR load: GAS gives Item4, OILV gives Item6, and OILM gives Item6 or
                        ' Item5 by the same Acid Rain Program rule.
                        Case Is = XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.KLBHR
                            Select Case fftlData.FuelSystem.SystemTypeCode
                                Case Is = XmlMonPlan.SystemTypeCodeType.GAS
                                    baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item4
                                Case Is = XmlMonPlan.SystemTypeCodeType.OILV
                                    baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item6
                                Case Is = XmlMonPlan.SystemTypeCodeType.OILM
                                    If mmpMonPlan.ReportsAcidRainProgram_ Then
                                        baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item6
                                    Else
                                        baselineData.FuelFlowToLoadUOMCode =
                                            XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item5
                                    End If
                                Case Else
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0035",
                                                                String.Format("Invalid system used in determining fuel flow-to-load baseline, system '{0}' is a '{1}' system and not a fuel system.",
                                                                              fftlData.FuelSystem.MID_, fftlData.FuelSystem.SystemTypeCode.ToString))
                                    baselineData.FuelFlowToLoadUOMCode = Nothing
                            End Select

                        ' MW load: GAS gives Item1, OILV gives Item3, and OILM gives Item3 or
                        ' Item2 by the same Acid Rain Program rule.
                        Case Is = XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.MW
                            Select Case fftlData.FuelSystem.SystemTypeCode
                                Case Is = XmlMonPlan.SystemTypeCodeType.GAS
                                    baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item1
                                Case Is = XmlMonPlan.SystemTypeCodeType.OILV
                                    baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item3
                                Case Is = XmlMonPlan.SystemTypeCodeType.OILM
                                    If mmpMonPlan.ReportsAcidRainProgram_ Then
                                        baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item3
                                    Else
                                        baselineData.FuelFlowToLoadUOMCode = XmlQACert.FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item2
                                    End If
                                Case Else
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0036",
                                                                String.Format("Invalid system used in determining fuel flow-to-load baseline, system '{0}' is a '{1}' system and not a fuel system.",
                                                                              fftlData.FuelSystem.MID_, fftlData.FuelSystem.SystemTypeCode.ToString))
                                    baselineData.FuelFlowToLoadUOMCode = Nothing
                            End Select

                        ' No load record, or unrecognized load units, leaves the unit code empty
                        ' and logs an error.
                        Case Else
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQIUI-0037",
                                                        String.Format("Unable to determine load units of measurement for USP '{0}'.",
                                                                      fftlData.UnitPipe.ID_))
                            baselineData.FuelFlowToLoadUOMCode = Nothing
                    End Select
                Else
                    'average heat rate-to-load
                    baselineData.AverageHourlyHeatInputRate_ = newData.Value.AverageHeatRate
                    ' The heat rate branch clears the fuel flow fields and stores the average heat
                    ' input rate.
                    baselineData.AverageFuelFlowRate_ = Nothing
                    baselineData.FuelFlowToLoadUOMCode = Nothing
                    baselineData.BaselineFuelFlowToLoadRatio_ = Nothing
                    ' The ratio is average heat rate times 1000, divided by average load. For
                    ' example, 1,500 times 1000 over 150 gives 10,000. A missing value or a zero
                    ' load leaves it Nothing.
                    If newData.Value.AverageHeatRate.HasValue AndAlso
                        newData.Value.AverageLoad.HasValue AndAlso newData.Value.AverageLoad.Value <> 0D Then
                        'report as btu per kwh
                        baselineData.BaselineGHR_ = (newData.Value.AverageHeatRate.Value * 1000) / newData.Value.AverageLoad.Value
                    Else
                        baselineData.BaselineGHR_ = Nothing
                    End If

                    Select Case loadUOM
                        ' The heat rate ratio units follow the load units alone: MMBTUHR gives
                        ' MMBtuperMMBtu, KLBHR gives BTULB, MW gives kWh, and anything else leaves
                        ' the code empty.
                        Case Is = XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.MMBTUHR
                            baselineData.GHRUnitsOfMeasureCode = XmlQACert.GHRUnitsOfMeasureCodeType.MMBtuperMMBtu
                        Case Is = XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.KLBHR
                            baselineData.GHRUnitsOfMeasureCode = XmlQACert.GHRUnitsOfMeasureCodeType.BTULB
                        Case Is = XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.MW
                            baselineData.GHRUnitsOfMeasureCode = XmlQACert.GHRUnitsOfMeasureCodeType.kWh
                        Case Else
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQIUI-0038",
                                                        String.Format("Unable to determine load units of measurement for USP '{0}'.",
                                                                      fftlData.UnitPipe.ID_))
                            baselineData.GHRUnitsOfMeasureCode = Nothing

                    End Select

                End If

                ' An exclusion count is stored only from 1 to 9999. A count of 0 is stored as
                ' Nothing. A count of 10000 or more is also stored as Nothing and is reported both
                ' in the log and in a message box.
                If newData.Value.CoFireExclusionCount > 0 AndAlso
                    newData.Value.CoFireExclusionCount < 10000 Then
                    baselineData.NumberOfHoursExcludedCofiring_ = newData.Value.CoFireExclusionCount
                Else
                    baselineData.NumberOfHoursExcludedCofiring_ = Nothing
                    If newData.Value.CoFireExclusionCount >= 10000 Then
                        Dim strMsg As String = String.Format("CoFiring exclusion count of {0} exceeds schema specifications.",
                                                             newData.Value.CoFireExclusionCount)
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQIUI-0073",
                                                    strMsg)

                        MsgBox(strMsg, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                    End If
                End If

                ' Same 1 to 9999 rule for ramping hours.
                If newData.Value.RampingExclusionCount > 0 AndAlso
                    newData.Value.RampingExclusionCount < 10000 Then
                    baselineData.NumberOfHoursExcludedRamping_ = newData.Value.RampingExclusionCount
                Else
                    baselineData.NumberOfHoursExcludedRamping_ = Nothing
                    If newData.Value.RampingExclusionCount >= 10000 Then
                        Dim strMsg As String = String.Format("Ramping exclusion count of {0} exceeds schema specifications.",
                                                             newData.Value.RampingExclusionCount)
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BQIUI-0074",
                                                    strMsg)

                        MsgBox(strMsg, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                    End If
                End If

                ' Same 1 to 9999 rule for low-load hours, stored as the low range count.
                If newData.Value.LowLoadExclusionCount > 0 AndAlso
                    newData.Value.LowLoadExclusionCount < 10000 Then
                    baselineData.NumberOfHoursExcludedLowRange_ = newData.Value.LowLoadExclusionCount
                Else
                    baselineData.NumberOfHoursExcludedLowRange_ = Nothing
                    If newData.Value.LowLoadExclusionCount >= 10000 Then
                        Dim strMsg As String = String.Format("Low load exclusion count of {0} exceeds schema specifications.",
                                                             newData.Value.LowLoadExclusionCount)
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BQIUI-0075",
                                                    strMsg)

                        MsgBox(strMsg, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                    End If
                End If
            End If
        Else
            ' With no result, the summary is dropped. The baseline vanishes from the grid on the
            ' next LoadTestGrid and from QATests, while its tag stays in its source list.
            fftlData.BaseSummary = Nothing
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0039",
                                        "Unable to recalculate Fuel Flow-to-Load baseline results.")
        End If

    End Sub

    ''' <summary>
    ''' Carries everything the worker needs, set on the UI thread before RunWorkerAsync: plan, unit
    ''' or pipe, system MID, emission inputs and any cached report and history data.
    ''' </summary>
    Friend Class BGW_CreateFFTLArgs
        Friend MonitoringPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan
        Friend UnitPipe As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe
        Friend MonitorID As String
        Friend EmissionMainOptions As Lantarel.Breeze.EmissionsMain.InputOptions
        Friend ReportData As Lantarel.Common.General.DPADictionary
        Friend HistoryData As Lantarel.Breeze.EmissionsMain.HistoryData

        Friend Sub New()
        End Sub
        Friend Sub New(mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan,
                       up As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe,
                       ByVal MID As String,
                       ByVal inputs As Lantarel.Breeze.EmissionsMain.InputOptions,
                       ByVal report As Lantarel.Common.General.DPADictionary,
                       ByVal history As Lantarel.Breeze.EmissionsMain.HistoryData)
            Me.MonitoringPlan = mp
            Me.UnitPipe = up
            Me.MonitorID = MID
            Me.EmissionMainOptions = inputs
            Me.ReportData = report
            Me.HistoryData = history
        End Sub

    End Class

    ''' <summary>
    ''' Carries the worker's output back through e.Result. CheckData is set only when a baseline was
    ''' built. ReportData and HistoryData are returned even without it, but the completion handler
    ''' caches them only alongside a baseline.
    ''' </summary>
    Friend Class BGW_CreateFFTLResults
        Friend CheckData As QAUI_FFBase_RowTagData = Nothing
        Friend ReportData As Common.General.DPADictionary = Nothing
        Friend HistoryData As EmissionsMain.HistoryData

        Friend Sub New()
        End Sub

    End Class

#End Region

End Class
End Namespace
