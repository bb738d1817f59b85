' Sets up a RATA test editor control: it builds the grid, checks and stores its inputs, and fills
' the grid with tests or data-check conflicts. The constructor starts in a non-CeDAR5 state with
' load, save, progress and cancel items hidden. SetUp validates the DI wrapper, monitoring plan
' and emission inputs, loads Breeze configuration by the wrapper's COM version, clears the three
' test lists and refills the grid. ChangeEmissionInputs reloads only when key input fields differ.
' Cells are addressed by column name, so each loader needs the grid built by InitializeRATAGrid in
' the matching layout.
Imports System.ComponentModel
Imports Xceed
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Common.PDFEngine
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.QACertMain

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class EditorRATA
    Inherits System.Windows.Forms.UserControl
    Implements IQATestEditor

    ''' <summary>
    ''' One grid serves two layouts, the test list or the conflict list, depending on the
    ''' GridDisplay last passed to InitializeRATAGrid.
    ''' </summary>
    Private WithEvents xgcRATAs As Xceed.Grid.GridControl
    Private WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Private WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow

    ''' <summary>
    ''' These shared rows go into HeaderRows when a load finds nothing; both loaders clear
    ''' HeaderRows first, so the message never stacks.
    ''' </summary>
    Private MCONST_XGCROW_NORATAS As New Xceed.Grid.TextRow("No RATAs Found")
    Private MCONST_XGCROW_NOCONFLICTS As New Xceed.Grid.TextRow("No Conflicts Found")

    Private MCONST_DBTESTNAME As String = "ECMPSRATA"

    ''' <summary>
    ''' Three sources of tests; LoadTestGrid lists retrieved, then imported, then created rows, and
    ''' SetUp and ChangeEmissionInputs empty all three together.
    ''' </summary>
    Private mrtdImportedRATAs As List(Of QAUI_RATA_RowTagData) = New List(Of QAUI_RATA_RowTagData)
    Private mrtdRetrievedRATAs As List(Of QAUI_RATA_RowTagData) = New List(Of QAUI_RATA_RowTagData)
    Private mrtdCreatedRATAs As List(Of QAUI_RATA_RowTagData) = New List(Of QAUI_RATA_RowTagData)

    ''' <summary>
    ''' SetUp empties this list and restores the default cursor whenever it holds any workers.
    ''' </summary>
    Private mBackGroundWorkers As New List(Of BackgroundWorker)

    Public Sub New()
        InitializeComponent()
        ' Load and save stay hidden and disabled until SetUp finds a CeDAR5 wrapper.
        mUsesCeDAR5 = False
        tsbLoad.Visible = False
        tsbLoad.Enabled = False
        tsbSave.Visible = False
        tsbSave.Enabled = False
        tsbRATAsCancel.Visible = False
        tspbRATAsProgress.Visible = False
        tsbDataCancel.Visible = False
        tspbDataProgress.Visible = False
        pnlTopData.Dock = DockStyle.Fill
        pnlBottomData.Dock = DockStyle.Fill
        tsbAddNode2.Enabled = False
        tsbAddNode2.Visible = False
        tsbDeleteNode2.Enabled = False
        tsbDeleteNode2.Visible = False
        tsbDelete.Enabled = False
        ' The control opens in the test layout with no rows loaded yet.
        InitializeRATAGrid(GridDisplay.RATATest)
        SetAddNodeToolBarDisplay(ElementAddLevelEnum.None)
        SetAddTestQualToolBarDisplay(False)
    End Sub

    ''' <summary>
    ''' Rebuilds the grid for one layout. A GridDisplay value other than RATATest or RATAConflict
    ''' gets only the shared settings below, with no header row or columns added.
    ''' </summary>
    Private Sub InitializeRATAGrid(ByVal displayType As GridDisplay)
        xgcRATAs.Clear()
        xgcRATAs.AllowCellNavigation = False
        xgcRATAs.SelectionMode = System.Windows.Forms.SelectionMode.One
        xgcRATAs.Trimming = StringTrimming.EllipsisCharacter
        ' With scroll bars off, rows beyond the visible area cannot be scrolled to inside the
        ' grid.
        xgcRATAs.ScrollBars = Xceed.Grid.GridScrollBars.None

        Select Case displayType
            Case GridDisplay.RATATest
                Dim cmrTests As New Xceed.Grid.ColumnManagerRow()
                cmrTests.AllowCellNavigation = True
                cmrTests.VerticalAlignment = CType(0, Xceed.Grid.VerticalAlignment)
                cmrTests.HorizontalAlignment = CType(1, Xceed.Grid.HorizontalAlignment)
                xgcRATAs.FixedHeaderRows.Add(cmrTests)

                Dim colTest As New Xceed.Grid.Column(MCONST_XGCFIELD_TESTID)
                colTest.Title = "Test ID"
                colTest.ReadOnly = True
                colTest.Width = 120
                xgcRATAs.Columns.Add(colTest)

                colTest = New Xceed.Grid.Column(MCONST_XGCFIELD_MID)
                colTest.Title = "System ID"
                colTest.ReadOnly = True
                colTest.Width = 120
                xgcRATAs.Columns.Add(colTest)

                colTest = New Xceed.Grid.Column(MCONST_XGCFIELD_TESTRESULT)
                colTest.Title = "Test Result"
                colTest.ReadOnly = True
                colTest.Width = 120
                xgcRATAs.Columns.Add(colTest)

            Case GridDisplay.RATAConflict
                Dim cmrConflicts As New Xceed.Grid.ColumnManagerRow()
                cmrConflicts.AllowCellNavigation = True
                cmrConflicts.VerticalAlignment = CType(0, Xceed.Grid.VerticalAlignment)
                cmrConflicts.HorizontalAlignment = CType(1, Xceed.Grid.HorizontalAlignment)
                xgcRATAs.FixedHeaderRows.Add(cmrConflicts)

                ' The description field name doubles as the column title; word wrap without
                ' partial-line clipping lets long conflict texts show in full within the 300-pixel
                ' width.
                Dim colConflict As New Xceed.Grid.Column(MCONST_XGCFIELD_DESCRIPTION)
                colConflict.Title = MCONST_XGCFIELD_DESCRIPTION
                colConflict.ReadOnly = True
                colConflict.Width = 300
                colConflict.Trimming = StringTrimming.Word
                colConflict.ClipPartialLine = False
                colConflict.WordWrap = True
                xgcRATAs.Columns.Add(colConflict)
        End Select
    End Sub

    ''' <summary>
    ''' Each failed check raises its coded error, resets the grid to the test layout, clears Rata1
    ''' and disables the control before exiting. The wrapper and plan are stored before they are
    ''' checked, while the inputs are stored only after their own check passes.
    ''' </summary>
    Public Sub SetUp(ByVal diDI As Lantarel.Common.CedarAxBridge.DIWrapper, ByVal mpMonPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, ByVal emmInputs As Lantarel.Breeze.EmissionsMain.InputOptions)
        ' Entries are only removed from the list here; the cursor reset clears any wait cursor
        ' left from earlier work.
        If mBackGroundWorkers.Count > 0 Then
            While mBackGroundWorkers.Count > 0
                mBackGroundWorkers.Remove(mBackGroundWorkers(0))
            End While
            Me.Cursor = Cursors.Default
        End If

        mdiDIWrapper = diDI
        mUsesCeDAR5 = False
        mmpMonPlan = mpMonPlan
        ' Rata1 receives the plan before validation, so it also receives it when the plan is
        ' Nothing and setup then stops.
        Rata1.Setup(Nothing, mmpMonPlan)

        If emmInputs Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0092", "Cannot load RATA editor, emission input options not supplied.")
            InitializeRATAGrid(GridDisplay.RATATest)
            Rata1.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If
        memmInputs = emmInputs

        If mdiDIWrapper Is Nothing OrElse Not mdiDIWrapper.SetupIsOK Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0093", "Cannot load RATA editor, DI wrapper is not supplied.")
            InitializeRATAGrid(GridDisplay.RATATest)
            Rata1.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If

        If mmpMonPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0094", "Cannot load RATA editor, Monitoring Plan is not supplied.")
            InitializeRATAGrid(GridDisplay.RATATest)
            Rata1.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If

        Me.Enabled = True

        ' CeDAR4 loads configuration by the config database named in the inputs, and CeDAR5 loads
        ' it through the wrapper. Any other version leaves mbcngBreezeConfig unchanged and
        ' mUsesCeDAR5 False.
        Select Case mdiDIWrapper.COMVersion
            Case COMWrapperVersion.CeDAR4
                mbcngBreezeConfig = BreezeHourlyConfigLoader.LoadRecords(emmInputs.CedarConfigDB, mmpMonPlan.ORISCode_(), CType(Nothing, String))
            Case COMWrapperVersion.CeDAR5
                mbcngBreezeConfig = BreezeHourlyConfigLoader.LoadRecords(mdiDIWrapper, mmpMonPlan.ORISCode_(), CType(Nothing, List(Of String)))
                mUsesCeDAR5 = True
        End Select

        tsbLoad.Visible = mUsesCeDAR5
        tsbLoad.Enabled = mUsesCeDAR5
        tsbSave.Visible = mUsesCeDAR5
        tsbSave.Enabled = mUsesCeDAR5

        ' Missing configuration only raises an error message; setup still goes on and enables the
        ' control.
        If mbcngBreezeConfig Is Nothing OrElse mbcngBreezeConfig.Count = 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0095", "Cannot determine 1-minute load values without Breeze configuration data.")
        End If

        ' Because all three lists were just emptied, LoadTestGrid finds zero rows and shows the
        ' "No RATAs Found" row.
        mrtdImportedRATAs.Clear()
        mrtdRetrievedRATAs.Clear()
        mrtdCreatedRATAs.Clear()
        mtsdTestToCheck = Nothing
        Rata1.QATestSummaryData = Nothing
        xgcRATAs.DataRows.Clear()
        tsbEvaluate.CheckState = CheckState.Unchecked
        LoadTestGrid()
    End Sub

    ''' <summary>
    ''' Reloads only when one of six fields differs from the stored inputs: ORIS, unit, first date
    ''' in quarter, or any of the three Cedar database names. For example, the same ORIS and unit
    ''' with a later quarter start date triggers a reload.
    ''' </summary>
    Public Sub ChangeEmissionInputs(ByVal emmInputs As Lantarel.Breeze.EmissionsMain.InputOptions)
        Dim blnInputsChanged As Boolean = False

        ' Null inputs disable the control but do not exit. The changed flag stays False and
        ' memmInputs keeps its old value, so no reload follows.
        If emmInputs Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0096", "Cannot load RATA editor, emission input options not supplied.")
            InitializeRATAGrid(GridDisplay.RATATest)
            Rata1.QATestSummaryData = Nothing
            Me.Enabled = False
        Else
            If memmInputs Is Nothing OrElse memmInputs.ORIS <> emmInputs.ORIS OrElse memmInputs.UnitID <> emmInputs.UnitID OrElse memmInputs.FirstDateInQuarter <> emmInputs.FirstDateInQuarter OrElse memmInputs.CedarDataDB <> emmInputs.CedarDataDB OrElse memmInputs.CedarConfigDB <> emmInputs.CedarConfigDB OrElse memmInputs.CedarUserDB <> emmInputs.CedarUserDB Then
                blnInputsChanged = True
            Else
                blnInputsChanged = False
            End If
            memmInputs = emmInputs
        End If

        ' The plan check runs even when the inputs were null.
        If mmpMonPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0097", "Cannot load RATA editor, Monitoring Plan is not supplied.")
            InitializeRATAGrid(GridDisplay.RATATest)
            Rata1.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If

        If blnInputsChanged Then
            mrtdImportedRATAs.Clear()
            mrtdRetrievedRATAs.Clear()
            mrtdCreatedRATAs.Clear()
            mtsdTestToCheck = Nothing
            Rata1.QATestSummaryData = Nothing
            xgcRATAs.DataRows.Clear()
            tsbEvaluate.CheckState = CheckState.Unchecked
            LoadTestGrid()
        End If
    End Sub

    ''' <summary>
    ''' Appends rows without clearing DataRows, so callers clear them first, as SetUp and
    ''' ChangeEmissionInputs do. Each row's Tag keeps its row data for later selection, and list
    ''' entries that are Nothing or lack a TestSummary are skipped and not counted.
    ''' </summary>
    Private Sub LoadTestGrid()
        Dim intRowCount As Integer = 0
        xgcRATAs.HeaderRows.Clear()
        Dim xgcRow As Xceed.Grid.DataRow

        If mrtdRetrievedRATAs IsNot Nothing Then
            For Each rtdRetrieved As QAUI_RATA_RowTagData In mrtdRetrievedRATAs
                If rtdRetrieved IsNot Nothing AndAlso rtdRetrieved.TestSummary IsNot Nothing Then
                    xgcRow = xgcRATAs.DataRows.AddNew()
                    xgcRow.Tag = rtdRetrieved
                    xgcRow.Cells(MCONST_XGCFIELD_TESTID).Value = rtdRetrieved.TestSummary.TestNumber
                    xgcRow.Cells(MCONST_XGCFIELD_MID).Value = rtdRetrieved.TestSummary.MonitoringSystemID
                    ' A None result shows as an empty cell; any other code shows its first enum
                    ' name.
                    If rtdRetrieved.TestSummary.TestResultCode <> TestSummaryTestResultCodeType.None Then
                        xgcRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(rtdRetrieved.TestSummary.TestResultCode)
                    Else
                        xgcRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                    End If
                    intRowCount += 1
                    xgcRow.EndEdit()
                End If
            Next
        End If

        If mrtdImportedRATAs IsNot Nothing Then
            For Each rtdImported As QAUI_RATA_RowTagData In mrtdImportedRATAs
                If rtdImported IsNot Nothing AndAlso rtdImported.TestSummary IsNot Nothing Then
                    xgcRow = xgcRATAs.DataRows.AddNew()
                    xgcRow.Tag = rtdImported
                    xgcRow.Cells(MCONST_XGCFIELD_TESTID).Value = rtdImported.TestSummary.TestNumber
                    xgcRow.Cells(MCONST_XGCFIELD_MID).Value = rtdImported.TestSummary.MonitoringSystemID
                    If rtdImported.TestSummary.TestResultCode <> TestSummaryTestResultCodeType.None Then
                        xgcRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(rtdImported.TestSummary.TestResultCode)
                    Else
                        xgcRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                    End If
                    intRowCount += 1
                    xgcRow.EndEdit()
                End If
            Next
        End If

        If mrtdCreatedRATAs IsNot Nothing Then
            For Each rtdCreated As QAUI_RATA_RowTagData In mrtdCreatedRATAs
                If rtdCreated IsNot Nothing AndAlso rtdCreated.TestSummary IsNot Nothing Then
                    xgcRow = xgcRATAs.DataRows.AddNew()
                    xgcRow.Tag = rtdCreated
                    xgcRow.Cells(MCONST_XGCFIELD_TESTID).Value = rtdCreated.TestSummary.TestNumber
                    xgcRow.Cells(MCONST_XGCFIELD_MID).Value = rtdCreated.TestSummary.MonitoringSystemID
                    If rtdCreated.TestSummary.TestResultCode <> TestSummaryTestResultCodeType.None Then
                        xgcRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(rtdCreated.TestSummary.TestResultCode)
                    Else
                        xgcRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                    End If
                    intRowCount += 1
                    xgcRow.EndEdit()
                End If
            Next
        End If

        ' With no rows, delete, save and evaluate are disabled, Rata1 is cleared and both add
        ' toolbars are hidden.
        If intRowCount = 0 Then
            xgcRATAs.HeaderRows.Add(MCONST_XGCROW_NORATAS)
            tsbDelete.Enabled = False
            tsbSave.Enabled = False
            Rata1.QATestSummaryData = Nothing
            tsbEvaluate.Enabled = False
            SetAddNodeToolBarDisplay(ElementAddLevelEnum.None)
            SetAddTestQualToolBarDisplay(False)
            Exit Sub
        End If

        Dim rtdSelected As QAUI_RATA_RowTagData
        ' Deselects every row except the last, which then becomes current. With 3 rows, rows 0 and
        ' 1 are deselected and row 2 is selected if it can be.
        For intRow As Integer = 0 To xgcRATAs.DataRows.Count - 2
            xgcRATAs.DataRows(intRow).IsSelected = False
        Next
        xgcRATAs.CurrentRow = xgcRATAs.DataRows(xgcRATAs.DataRows.Count - 1)
        If xgcRATAs.CurrentRow.CanBeSelected Then
            xgcRATAs.CurrentRow.IsSelected = True
        End If

        ' The current row's test summary goes to Rata1 for editing; save is enabled only under
        ' CeDAR5.
        rtdSelected = TryCast(xgcRATAs.CurrentRow.Tag, QAUI_RATA_RowTagData)
        Rata1.QATestSummaryData = rtdSelected.TestSummary
        tsbDelete.Enabled = True
        tsbSave.Enabled = mUsesCeDAR5
    End Sub

    ''' <summary>
    ''' Runs the RATA data check against the plan for mtsdTestToCheck and lists each conflict
    ''' description. When no test is set, the list stays empty and only "No Conflicts Found"
    ''' appears. Unlike LoadTestGrid, it clears its own data rows.
    ''' </summary>
    Private Sub LoadConflictGrid()
        Dim lstConflicts As New List(Of DataCheck_RATA.RATAConflict)
        If mtsdTestToCheck IsNot Nothing Then
            DataCheck_RATA.CheckRATAs(mmpMonPlan, mtsdTestToCheck, lstConflicts)
        End If

        Dim intRowCount As Integer = 0
        xgcRATAs.HeaderRows.Clear()
        xgcRATAs.DataRows.Clear()

        For Each rcConflict As DataCheck_RATA.RATAConflict In lstConflicts
            Dim xgcRow As Xceed.Grid.DataRow = xgcRATAs.DataRows.AddNew()
            xgcRow.Cells(MCONST_XGCFIELD_DESCRIPTION).Value = rcConflict.Description
            intRowCount += 1
            xgcRow.EndEdit()
        Next

        If intRowCount = 0 Then
            xgcRATAs.HeaderRows.Add(MCONST_XGCROW_NOCONFLICTS)
        End If
    End Sub

End Class
End Namespace
