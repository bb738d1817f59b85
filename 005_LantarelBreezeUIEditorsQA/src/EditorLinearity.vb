Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Common.General.CalendarRoutines
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Breeze.General


Namespace Lantarel.Breeze.UI.Editors.QA
Public Class EditorLinearity
    Inherits System.Windows.Forms.UserControl
    Implements IQATestEditor


#Region "Constants"

    'Grid Column Constants
    Private Const MCONST_XGCFIELD_TESTID As String = "TestID"
    ''' <summary>
    ''' Field names link grid cells to columns. Description doubles as the conflict column's title.
    ''' </summary>
    Private Const MCONST_XGCFIELD_CID As String = "CID"
    Private Const MCONST_XGCFIELD_TESTRESULT As String = "TestResult"
    Private Const MCONST_XGCFIELD_DESCRIPTION As String = "Description"

    'Grid No Row Found Constants
    Private MCONST_XGCROW_NOLINEARITIES As New Xceed.Grid.TextRow("No Linearities Found")
    Private MCONST_XGCROW_NOCONFLICTS As New Xceed.Grid.TextRow("No Conflicts Found")

#End Region

#Region "EnumerationTypes"

    ''' <summary>
    ''' Selects which column layout InitializeLinearityGrid builds.
    ''' </summary>
    Private Enum GridDisplay
        LinearityTest
        LinearityConflict
    End Enum

#End Region

#Region "Class Level Members"

    'Class Variables
    Private mmpMonPlan As MonitoringPlan
    Private mdiDIWrapper As DIWrapper
    Private mdtmRetrieveQTRDate As DateTime
    Private memmInputs As InputOptions
    Private mLKUsagePeriods As List(Of Breeze.General.ILKAnalyzerUsagePeriod)
    Private mdpadRawData As Lantarel.Common.General.DPADictionary

    'Test Summary Data
    Private mtsdTestToCheck As TestSummaryData
    Private mtsdImportedLinearities As New List(Of TestSummaryData)
    Private mtsdRetrievedLinearities As New List(Of TestSummaryData)
    Private mtsdCreatedLinearities As New List(Of TestSummaryData)

    'Background Worker List
    Private mBackGroundWorkers As New List(Of ComponentModel.BackgroundWorker)

#End Region

#Region "Public Methods"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'Initialize all the tool strip items
        InitializeToolStripItems()

        'Initialize the QA Wizard Grid
        InitializeLinearityGrid(GridDisplay.LinearityTest)

    End Sub

    Private Sub InitializeToolStripItems()

        ' Creating linearities is switched off. The cylinder buttons stay hidden until the display
        ' navigates to the PGVP level.
        Me.tsbAdd.Visible = False
        Me.tsbAdd.Enabled = False
        Me.tsbAdd.ToolTipText = "Create Linearity is disabled"

        'Hide the progress items
        Me.tspbLinearities.Visible = False
        Me.tsbLinearitiesCancel.Visible = False
        Me.tspbTestSummary.Visible = False
        Me.tsbSummaryCancel.Visible = False

        Me.tssNode.Visible = False
        Me.tsbAddNode.Visible = False
        Me.tsbAddNode.Text = "Add Cylinder"
        Me.tsbAddNode.ToolTipText = "Add Cylinder"

        Me.tsbDeleteNode.Visible = False
        Me.tsbDeleteNode.ToolTipText = "Delete Cylinder"

    End Sub

    ''' <summary>
    ''' Switches the grid between the test list and the conflict list. Cells are addressed by the
    ''' field-name constants, so each layout only supports its own fields.
    ''' </summary>
    Private Sub InitializeLinearityGrid(ByVal displayType As GridDisplay)

        'Clear the grid
        Me.xgcLinearities.Clear()

        'Setup properties
        Me.xgcLinearities.AllowCellNavigation = False
        Me.xgcLinearities.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.xgcLinearities.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
        Me.xgcLinearities.ScrollBars = Xceed.Grid.GridScrollBars.None

        'Setup columns
        Select Case displayType

            Case GridDisplay.LinearityTest
                'Add the header row for the grid
                Dim mgcr As New Xceed.Grid.ColumnManagerRow
                mgcr.AllowCellNavigation = True
                mgcr.VerticalAlignment = Xceed.Grid.VerticalAlignment.Default
                mgcr.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left
                Me.xgcLinearities.FixedHeaderRows.Add(mgcr)

                'Test ID
                Dim mtid As New Xceed.Grid.Column(MCONST_XGCFIELD_TESTID)
                mtid.Title = "Test ID"
                mtid.ReadOnly = True
                mtid.Width = 120
                Me.xgcLinearities.Columns.Add(mtid)

                'Component ID
                mtid = New Xceed.Grid.Column(MCONST_XGCFIELD_CID)
                mtid.Title = "Component ID"
                mtid.ReadOnly = True
                mtid.Width = 120
                Me.xgcLinearities.Columns.Add(mtid)

                'TestResult
                mtid = New Xceed.Grid.Column(MCONST_XGCFIELD_TESTRESULT)
                mtid.Title = "Test Result"
                mtid.ReadOnly = True
                mtid.Width = 120
                Me.xgcLinearities.Columns.Add(mtid)

            Case GridDisplay.LinearityConflict
                'Add the header row for the grid
                Dim mgcr As New Xceed.Grid.ColumnManagerRow
                mgcr.AllowCellNavigation = True
                mgcr.VerticalAlignment = Xceed.Grid.VerticalAlignment.Default
                mgcr.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left
                Me.xgcLinearities.FixedHeaderRows.Add(mgcr)

                'Description
                Dim mtid As New Xceed.Grid.Column(MCONST_XGCFIELD_DESCRIPTION)
                mtid.Title = MCONST_XGCFIELD_DESCRIPTION
                mtid.ReadOnly = True
                mtid.Width = 300
                mtid.Trimming = System.Drawing.StringTrimming.Word
                mtid.ClipPartialLine = False
                mtid.WordWrap = True
                Me.xgcLinearities.Columns.Add(mtid)

        End Select

    End Sub

    Public Sub Setup(ByVal diDI As Common.CedarAxBridge.DIWrapper,
                     ByVal mpMonPlan As XmlMonPlan.MonitoringPlan,
                     ByVal emmInputs As EmissionsMain.InputOptions)

        'Empty the background worker array
        If Me.mBackGroundWorkers.Count > 0 Then

            Dim bgw As ComponentModel.BackgroundWorker = Nothing

            While Me.mBackGroundWorkers.Count > 0

                bgw = Me.mBackGroundWorkers.Item(0)

                ' Detaching the handlers means a worker that is still running can no longer update
                ' this control when it finishes. The list is emptied either way.
                RemoveHandler bgw.DoWork, AddressOf Me.BGW_LoadLinearities
                RemoveHandler bgw.DoWork, AddressOf Me.BGW_LoadHourlyData

                RemoveHandler bgw.RunWorkerCompleted, AddressOf Me.BGW_LineartiesLoaded
                RemoveHandler bgw.RunWorkerCompleted, AddressOf Me.BGW_HourlyDataLoaded
                RemoveHandler bgw.ProgressChanged, AddressOf Me.BGW_HourlyDataProgress
                ' The cancel button's handler is attached once per hourly-data load, so it is
                ' removed here together with the worker's handlers.
                RemoveHandler Me.tsbSummaryCancel.Click, AddressOf Me.BGW_HourlyDataCancel

                Me.mBackGroundWorkers.Remove(bgw)

            End While

            ' Restores the idle toolbar state that the completion handlers would otherwise have
            ' restored.
            Me.tsbSummaryCancel.Visible = False
            Me.tspbTestSummary.Visible = False
            Me.tspbLinearities.Visible = False

            Me.tspbLinearities.Style = System.Windows.Forms.ProgressBarStyle.Blocks

            Me.tsbEvaluate.Enabled = True
            Me.LinearityCheckDisplay.Enabled = True
            Me.tsbNext.Enabled = True
            Me.tsbPrevious.Enabled = True

            Me.xgcLinearities.Enabled = True
            Me.tsbReload.Enabled = True

            Me.Cursor = System.Windows.Forms.Cursors.Default

        End If

        'Clear all the temp information
        Me.mdpadRawData = Nothing

        'Save a copy of the DI
        Me.mdiDIWrapper = diDI

        'Save a copy the MonPlan
        Me.mmpMonPlan = mpMonPlan
        Me.LinearityCheckDisplay.MonitorPlan = Me.mmpMonPlan

        'Make sure the evaluate button is not checked
        Me.tsbEvaluate.CheckState = System.Windows.Forms.CheckState.Unchecked

        'Set up the LK Analyzer data to be used
        'Check the inputs
        If emmInputs Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0001", "Cannot load Linearity editor, emission input options not supplied.")
            Me.InitializeLinearityGrid(GridDisplay.LinearityTest)
            Me.LinearityCheckDisplay.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        Else
            Me.memmInputs = emmInputs
            Me.mdtmRetrieveQTRDate = Me.memmInputs.FirstDateInQuarter
        End If

        'Check to be sure we have a DI wrapper and it's setup correctly
        If Me.mdiDIWrapper Is Nothing OrElse Not Me.mdiDIWrapper.SetupIsOK Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0002", "Cannot load Linearity editor, DI wrapper is not supplied.")
            Me.InitializeLinearityGrid(GridDisplay.LinearityTest)
            Me.LinearityCheckDisplay.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If

        'Check to be sure we have a Monitorng Plan
        If Me.mmpMonPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0003", "Cannot load Linearity editor, Monitoring Plan is not supplied.")
            Me.InitializeLinearityGrid(GridDisplay.LinearityTest)
            Me.LinearityCheckDisplay.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If
        Me.Enabled = True

        'Now we can setup our LK Usage Period data
        Me.mLKUsagePeriods = New List(Of Breeze.General.ILKAnalyzerUsagePeriod)
        Dim mdtmLastQDate As DateTime = GetLastDateTimeInQuarter(Me.mdtmRetrieveQTRDate)
        If Me.memmInputs.LKAnalyzerUsagePeriods IsNot Nothing Then
            For Each testLK As Breeze.General.ILKAnalyzerUsagePeriod In Me.memmInputs.LKAnalyzerUsagePeriods
                ' Keeps an LK usage period only if it overlaps the quarter, with both bounds
                ' inclusive, and the plan accepts it. A period ending exactly on the quarter's
                ' first hour still counts. One starting after the quarter's last hour does not.
                If Me.mdtmRetrieveQTRDate <= testLK.LastDateHour AndAlso _
                   mdtmLastQDate >= testLK.FirstDateHour AndAlso _
                   Me.mmpMonPlan.IsLKUsagePeriodValid(testLK) Then
                    Me.mLKUsagePeriods.Add(testLK)
                End If
            Next
        End If

        'Clear the test summary arrays
        Me.mtsdImportedLinearities.Clear()
        Me.mtsdRetrievedLinearities.Clear()
        Me.mtsdCreatedLinearities.Clear()

        'Clear the Class level members
        Me.mtsdTestToCheck = Nothing
        Me.LinearityCheckDisplay.QATestSummaryData = Nothing

        'Clear the grid
        Me.xgcLinearities.DataRows.Clear()

        'Call the function to load up the test grid
        Me.LoadTestGrid()

    End Sub

    Public Sub ChangeEmissionInputs(ByVal emmInputs As EmissionsMain.InputOptions)

        'Flag for reload
        Dim isReloadRequired As Boolean = False

        'Clear all the temp information
        Me.mdpadRawData = Nothing

        'Make sure the evaluate button is not checked
        Me.tsbEvaluate.CheckState = System.Windows.Forms.CheckState.Unchecked

        'Set up the LK Analyzer data to be used
        'Check the inputs
        If emmInputs Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0004", "Cannot load Linearity editor, emission input options not supplied.")
            Me.InitializeLinearityGrid(GridDisplay.LinearityTest)
            Me.LinearityCheckDisplay.QATestSummaryData = Nothing
            Me.Enabled = False
        Else
            ' A reload happens only when no inputs are stored yet, or when the unit, the quarter,
            ' or one of the three database names changes. Otherwise loaded tests and unsaved
            ' cylinder edits stay in the grid, while cached hourly data and LK periods are still
            ' rebuilt.
            If Me.memmInputs Is Nothing OrElse
               Me.memmInputs.ORIS <> emmInputs.ORIS OrElse
               Me.memmInputs.UnitID <> emmInputs.UnitID OrElse
               Me.memmInputs.FirstDateInQuarter <> emmInputs.FirstDateInQuarter OrElse
               Me.memmInputs.CedarDataDB <> emmInputs.CedarDataDB OrElse
               Me.memmInputs.CedarConfigDB <> emmInputs.CedarConfigDB OrElse
               Me.memmInputs.CedarUserDB <> emmInputs.CedarUserDB Then
                'We need to reload our linearities
                isReloadRequired = True
            Else
                isReloadRequired = False
            End If
            Me.memmInputs = emmInputs
            Me.mdtmRetrieveQTRDate = Me.memmInputs.FirstDateInQuarter
        End If

        'Check to be sure we have a DI wrapper
        If Me.mdiDIWrapper Is Nothing OrElse Not Me.mdiDIWrapper.SetupIsOK Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0005", "Cannot load Linearity editor, DI wrapper is not supplied.")
            Me.InitializeLinearityGrid(GridDisplay.LinearityTest)
            Me.LinearityCheckDisplay.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If

        'Check to be sure we have a Monitoring Plan
        If Me.mmpMonPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0006", "Cannot load Linearity editor, Monitoring Plan is not supplied.")
            Me.InitializeLinearityGrid(GridDisplay.LinearityTest)
            Me.LinearityCheckDisplay.QATestSummaryData = Nothing
            Me.Enabled = False
            Exit Sub
        End If

        'Now we can setup our LK Usage Period data
        Me.mLKUsagePeriods = New List(Of Breeze.General.ILKAnalyzerUsagePeriod)
        Dim mdtmLastQDate As DateTime = GetLastDateTimeInQuarter(Me.mdtmRetrieveQTRDate)
        If Me.memmInputs.LKAnalyzerUsagePeriods IsNot Nothing Then
            For Each testLK As Breeze.General.ILKAnalyzerUsagePeriod In Me.memmInputs.LKAnalyzerUsagePeriods
                If Me.mdtmRetrieveQTRDate <= testLK.LastDateHour AndAlso _
                   mdtmLastQDate >= testLK.FirstDateHour AndAlso _
                   Me.mmpMonPlan.IsLKUsagePeriodValid(testLK) Then
                    Me.mLKUsagePeriods.Add(testLK)
                End If
            Next
        End If

        'See if we have to reload
        If isReloadRequired Then
            'Clear the test summary arrays
            Me.mtsdImportedLinearities.Clear()
            Me.mtsdRetrievedLinearities.Clear()
            Me.mtsdCreatedLinearities.Clear()

            'Clear the Class level members
            Me.mtsdTestToCheck = Nothing
            Me.LinearityCheckDisplay.QATestSummaryData = Nothing

            'Clear the grid
            Me.xgcLinearities.DataRows.Clear()

            'Call the function to load up the test grid
            Me.LoadTestGrid()
        End If

    End Sub

    Private Sub LoadTestGrid()

        'Clear the header rows
        Dim mintTestCount As Integer = 0
        ' HeaderRows holds only the "no rows" message row, so clearing it first leaves at most one
        ' message showing.
        Me.xgcLinearities.HeaderRows.Clear()

        'Load up the retrieved linearities
        If Me.mtsdRetrievedLinearities IsNot Nothing Then
            ' Rows are added in the order retrieved, imported, created. QATests returns imported
            ' before retrieved, so grid positions do not match that list's order.
            For Each testELC As TestSummaryData In Me.mtsdRetrievedLinearities

                Dim mgdrRowToLoad As Xceed.Grid.DataRow = Nothing

                'Add the row for the specified gas type
                mgdrRowToLoad = Me.xgcLinearities.DataRows.AddNew

                'Add the test summary data object to the tag
                mgdrRowToLoad.Tag = testELC

                'Add the test identifer to the row, test and component
                mgdrRowToLoad.Cells(MCONST_XGCFIELD_TESTID).Value = testELC.TestNumber
                mgdrRowToLoad.Cells(MCONST_XGCFIELD_CID).Value = testELC.ComponentID

                'Add the test result if we have one
                If testELC.TestResultCode <> TestSummaryTestResultCodeType.PASSED Then
                    mgdrRowToLoad.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(testELC.TestResultCode)
                Else
                    mgdrRowToLoad.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                End If

                'Set the Count
                mintTestCount += 1

                mgdrRowToLoad.EndEdit()
            Next
        End If

        'Load up the imported linearities
        If Me.mtsdImportedLinearities IsNot Nothing Then
            For Each testELC As TestSummaryData In Me.mtsdImportedLinearities

                Dim mgdrRowToLoad As Xceed.Grid.DataRow = Nothing

                'Add the row for the specified gas type
                mgdrRowToLoad = Me.xgcLinearities.DataRows.AddNew

                'Add the test summary data object to the tag
                mgdrRowToLoad.Tag = testELC

                'Add the test identifer to the row, test and component
                mgdrRowToLoad.Cells(MCONST_XGCFIELD_TESTID).Value = testELC.TestNumber
                mgdrRowToLoad.Cells(MCONST_XGCFIELD_CID).Value = testELC.ComponentID

                'Add the test result if we have one
                If testELC.TestResultCode <> TestSummaryTestResultCodeType.PASSED Then
                    mgdrRowToLoad.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(testELC.TestResultCode)
                Else
                    mgdrRowToLoad.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                End If

                'Set the Count
                mintTestCount += 1

                mgdrRowToLoad.EndEdit()
            Next
        End If

        'Load up the converted linearities
        If Me.mtsdCreatedLinearities IsNot Nothing Then
            For Each testELC As TestSummaryData In Me.mtsdCreatedLinearities

                Dim mgdrRowToLoad As Xceed.Grid.DataRow = Nothing

                'Add the row for the specified gas type
                mgdrRowToLoad = Me.xgcLinearities.DataRows.AddNew

                'Add the test summary data object to the tag
                mgdrRowToLoad.Tag = testELC

                'Add the test identifer to the row, test and component
                mgdrRowToLoad.Cells(MCONST_XGCFIELD_TESTID).Value = testELC.TestNumber
                mgdrRowToLoad.Cells(MCONST_XGCFIELD_CID).Value = testELC.ComponentID

                'Add the test result if we have one
                If testELC.TestResultCode <> TestSummaryTestResultCodeType.PASSED Then
                    mgdrRowToLoad.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(testELC.TestResultCode)
                Else
                    mgdrRowToLoad.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                End If

                'Set the Count
                mintTestCount += 1

                mgdrRowToLoad.EndEdit()
            Next
        End If

        'Check rows to see if we need to display a message
        If mintTestCount = 0 Then
            Me.xgcLinearities.HeaderRows.Add(Me.MCONST_XGCROW_NOLINEARITIES)
            Me.LinearityCheckDisplay.QATestSummaryData = Nothing
            Me.tsbEvaluate.Enabled = False
        Else
            Me.xgcLinearities.CurrentRow = Me.xgcLinearities.DataRows(0)
            Me.LinearityCheckDisplay.QATestSummaryData = TryCast(Me.xgcLinearities.CurrentRow.Tag, TestSummaryData)
            'Do not allow the evaluation to run if we have no test summary data
            Me.tsbEvaluate.Enabled = (Me.LinearityCheckDisplay.QATestSummaryData IsNot Nothing)
        End If

    End Sub

    Private Sub LoadConflictGrid()

        'Run the test check
        Dim mtclConflicts As New List(Of DataCheck_Linearities.LinearityConflicts)
        ' With no test to check, the conflict list stays empty and the grid reports no conflicts.
        If Me.mtsdTestToCheck IsNot Nothing Then
            DataCheck_Linearities.CheckLinearities(Me.mmpMonPlan, Me.mtsdTestToCheck, mtclConflicts, Me.mdpadRawData, Me.mLKUsagePeriods)
        End If

        'Clear the header rows
        Dim intConflictCount As Integer = 0
        ' HeaderRows is cleared so a leftover "No Conflicts Found" row does not remain after
        ' conflicts appear.
        Me.xgcLinearities.HeaderRows.Clear()
        For Each testLC As DataCheck_Linearities.LinearityConflicts In mtclConflicts
            Dim mgdrRowToLoad As Xceed.Grid.DataRow = Nothing
            'Add the row for the specified gas type
            mgdrRowToLoad = Me.xgcLinearities.DataRows.AddNew

            'Add the test identifer to the row, test and component
            mgdrRowToLoad.Cells(MCONST_XGCFIELD_DESCRIPTION).Value = testLC.Description

            'Set the count
            intConflictCount += 1

            mgdrRowToLoad.EndEdit()
        Next

        'Check rows to see if we need to display a message
        If intConflictCount = 0 Then
            Me.xgcLinearities.HeaderRows.Add(MCONST_XGCROW_NOCONFLICTS)
        End If

    End Sub

    Private Sub xgcLinearities_SelectedRowsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles xgcLinearities.SelectedRowsChanged

        'Make sure the evaluate button is not checked
        If Me.tsbEvaluate.CheckState <> System.Windows.Forms.CheckState.Checked AndAlso Me.xgcLinearities.SelectedRows.Count > 0 Then
            Dim mtsdTestData As TestSummaryData = TryCast(Me.xgcLinearities.SelectedRows(0).Tag, TestSummaryData)
            Me.LinearityCheckDisplay.QATestSummaryData = mtsdTestData
            Me.tsbEvaluate.Enabled = (mtsdTestData IsNot Nothing)
        End If

    End Sub

    Private Sub tsbNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNext.Click

        'Get a pointer to the current summary data
        Dim mdgrRow As Xceed.Grid.DataRow = TryCast(Me.xgcLinearities.CurrentRow, Xceed.Grid.DataRow)
        'Check to be sure we have something to work with
        If mdgrRow IsNot Nothing Then

            'Make sure the user can validate the children the present display then commit any work before moving to the next test
            If Me.LinearityCheckDisplay.ValidateChildren() Then
                Me.LinearityCheckDisplay.ValidateCurrentCellEdit()

                Dim mintLinearityIndex As Integer = Me.xgcLinearities.DataRows.IndexOf(mdgrRow)
                ' On the last row, Next does nothing.
                If mintLinearityIndex < (Me.xgcLinearities.DataRows.Count - 1) Then
                    'Head to the next linearity
                    mdgrRow.IsSelected = False
                    mdgrRow = Me.xgcLinearities.DataRows.Item(mintLinearityIndex + 1)
                    If mdgrRow.CanBeSelected Then mdgrRow.IsSelected = True
                    If mdgrRow.CanBeCurrent Then Me.xgcLinearities.CurrentRow = mdgrRow
                    mdgrRow.BringIntoView()
                End If
            End If
        End If
    End Sub

    Private Sub tsbPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrevious.Click

        'Get a pointer to the current summary data
        Dim mdgrRow As Xceed.Grid.DataRow = TryCast(Me.xgcLinearities.CurrentRow, Xceed.Grid.DataRow)
        'Check to be sure we have something to work with
        If mdgrRow IsNot Nothing Then

            'Make sure the user can validate the children the present display then commit any work before moving to the previous test
            If Me.LinearityCheckDisplay.ValidateChildren Then
                Me.LinearityCheckDisplay.ValidateCurrentCellEdit()
                Dim mintCurrentIndex As Integer = Me.xgcLinearities.DataRows.IndexOf(mdgrRow)
                ' On the first row, Previous does nothing.
                If mintCurrentIndex > 0 Then
                    'Head to the previous linearity
                    mdgrRow.IsSelected = False
                    mdgrRow = Me.xgcLinearities.DataRows.Item(mintCurrentIndex - 1)
                    If mdgrRow.CanBeSelected Then mdgrRow.IsSelected = True
                    If mdgrRow.CanBeCurrent Then Me.xgcLinearities.CurrentRow = mdgrRow
                    mdgrRow.BringIntoView()
                End If
            End If
        End If

    End Sub

    Private Sub tsbEvaluate_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbEvaluate.CheckStateChanged

        'Change cursor to the wait pointer
        If Me.tsbEvaluate.CheckState = System.Windows.Forms.CheckState.Checked Then

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            'Deactivate navigation
            Me.tsbNext.Enabled = False
            Me.tsbPrevious.Enabled = False

            'Hide navigation
            Me.tsbNext.Visible = False
            Me.tsbPrevious.Visible = False
            Me.ToolStripSeparator3.Visible = False
            Me.ToolStripSeparator4.Visible = False
            Me.tsbReload.Visible = False
            Me.tsbSaveEdits.Visible = False

            'Change the label
            Me.tslLinearities.Text = "Evaluation"

            'Retrieve the test to be validated
            Me.mtsdTestToCheck = TryCast(Me.xgcLinearities.SelectedRows(0).Tag, TestSummaryData)

            'Change the grid layout
            Me.InitializeLinearityGrid(GridDisplay.LinearityConflict)

            'Setup the display to load up the hourly data if the check is setup properly
            If Me.mdpadRawData Is Nothing AndAlso Me.memmInputs IsNot Nothing Then

                'Deactivate the evaluation button
                Me.tsbEvaluate.Enabled = False

                'Deactivate the grid
                Me.xgcLinearities.Enabled = False

                'Set up the progress bar for use
                Me.tspbTestSummary.Value = 0
                Me.tspbTestSummary.Style = System.Windows.Forms.ProgressBarStyle.Blocks
                Me.tspbTestSummary.Visible = True
                Me.tsbSummaryCancel.Visible = True

                Dim bwLoadData As New System.ComponentModel.BackgroundWorker
                bwLoadData.WorkerReportsProgress = True
                bwLoadData.WorkerSupportsCancellation = True
                ' Tracked so Setup can detach the worker and the cancel button can reach it.
                Me.mBackGroundWorkers.Add(bwLoadData)
                AddHandler bwLoadData.DoWork, AddressOf BGW_LoadHourlyData
                AddHandler bwLoadData.RunWorkerCompleted, AddressOf BGW_HourlyDataLoaded
                AddHandler bwLoadData.ProgressChanged, AddressOf BGW_HourlyDataProgress
                AddHandler tsbSummaryCancel.Click, AddressOf BGW_HourlyDataCancel
                bwLoadData.RunWorkerAsync()

            Else

                'We already have raw data loaded, call the Conflict Load
                Me.LoadConflictGrid()
                Me.Cursor = System.Windows.Forms.Cursors.Default

            End If

        Else
            'Change cursor status
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            'Remove conflict grid
            Me.InitializeLinearityGrid(GridDisplay.LinearityTest)
            Me.xgcLinearities.DataRows.Clear()
            Me.LoadTestGrid()

            'Reselect row that was in conflict testing
            Dim mgdrRowToSelect As Xceed.Grid.Row = Nothing

            'Get rid of the previous selection
            While Me.xgcLinearities.SelectedRows.Count > 0
                Me.xgcLinearities.SelectedRows(0).IsSelected = False
            End While

            If Me.mtsdTestToCheck IsNot Nothing Then

                'Search the data rows to find out matching row
                Dim mblnRowFound As Boolean = False
                Dim mintRowindex As Integer = 0
                While Not mblnRowFound AndAlso mintRowindex < Me.xgcLinearities.DataRows.Count
                    mgdrRowToSelect = Me.xgcLinearities.DataRows(mintRowindex)
                    ' Matching is by object identity, not by test number. This works because
                    ' LoadTestGrid tags the rows with the same TestSummaryData objects that were
                    ' under evaluation.
                    If TryCast(xgcLinearities.DataRows(mintRowindex).Tag, TestSummaryData) Is Me.mtsdTestToCheck Then
                        'We found the correct row
                        mblnRowFound = True
                        If mgdrRowToSelect.CanBeSelected Then mgdrRowToSelect.IsSelected = True
                        If mgdrRowToSelect.CanBeCurrent Then Me.xgcLinearities.CurrentRow = mgdrRowToSelect
                        mgdrRowToSelect.BringIntoView()
                    Else
                        'Check the next row
                        mintRowindex += 1
                    End If
                End While
            End If

            'Enable the navigation
            Me.tsbNext.Enabled = True
            Me.tsbPrevious.Enabled = True

            'Show navigation
            Me.tsbNext.Visible = True
            Me.tsbPrevious.Visible = True
            Me.ToolStripSeparator3.Visible = True
            Me.ToolStripSeparator4.Visible = True
            Me.tsbSaveEdits.Visible = True
            Me.tsbReload.Visible = True

            'Change the label
            Me.tslLinearities.Text = "Linearities"

            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If

    End Sub

#End Region

#Region "Background Linearity Load"

    Private Sub tsbReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbReload.Click

        'Clear the display, deactivate navigation and start a background worker
        SyncLock Me
            Me.LinearityCheckDisplay.Enabled = False
            Me.tsbEvaluate.Enabled = False
            Me.tsbAddNode.Enabled = False
            Me.tsbDeleteNode.Enabled = False
            Me.tsbNext.Enabled = False
            Me.tsbPrevious.Enabled = False
            Me.xgcLinearities.Enabled = False
            Me.tsbReload.Enabled = False
        End SyncLock

        'Call the function to load up the DB Linearities
        Me.LoadDBLinearities()

    End Sub

    Private Sub LoadDBLinearities()

        'Change cursor status
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        'Setup the tool strip to load up
        Me.tspbLinearities.Visible = True
        Me.tspbLinearities.Style = System.Windows.Forms.ProgressBarStyle.Marquee

        'Clear the display
        Me.LinearityCheckDisplay.QATestSummaryData = Nothing

        'Clear the grid
        Me.xgcLinearities.HeaderRows.Clear()
        Me.xgcLinearities.DataRows.Clear()

        'Call the threaded function to load up the test grid
        Dim bwLoadData As New System.ComponentModel.BackgroundWorker
        Me.mBackGroundWorkers.Add(bwLoadData)
        AddHandler bwLoadData.DoWork, AddressOf BGW_LoadLinearities
        AddHandler bwLoadData.RunWorkerCompleted, AddressOf BGW_LineartiesLoaded
        ' The quarter date is copied into the arguments when the load starts, so a later change to
        ' mdtmRetrieveQTRDate does not affect this run.
        Dim mbgwArguments As New BGWLoadLinearityArguments(Me.mmpMonPlan, Me.mdiDIWrapper, Me.mdtmRetrieveQTRDate)
        bwLoadData.RunWorkerAsync(mbgwArguments)

    End Sub

    Private Sub BGW_LoadLinearities(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        'Get the LK Analyzer Information
        Dim mbgwLoadLinArguments As BGWLoadLinearityArguments = TryCast(e.Argument, BGWLoadLinearityArguments)
        ' Without arguments the result is Nothing, which the completion handler treats as an empty
        ' load.
        If mbgwLoadLinArguments IsNot Nothing Then
            Dim mbgwLoadLin As New BGWLoadLinearityResults()
            With mbgwLoadLinArguments
                mbgwLoadLin.Linearities = LinearityData.GetLinearitiesForQuarter(.MonitoringPlan, .CeDARDataInterface, .DateInRetrieveQuarter)
            End With
            e.Result = mbgwLoadLin
        Else
            e.Result = Nothing
        End If

    End Sub

    Private Sub BGW_LineartiesLoaded(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        'Clear the temporary test summary
        Dim mbgwLoadLinResult As BGWLoadLinearityResults = Nothing
        ' The retrieved list is replaced as a whole. A cancelled load or a missing result leaves
        ' it empty, while imported and created tests are kept.
        Me.mtsdRetrievedLinearities.Clear()

        'Check to see if the load was cancelled or errored
        If Not e.Cancelled AndAlso e.Error Is Nothing Then

            'Cast the results into the result set
            mbgwLoadLinResult = TryCast(e.Result, BGWLoadLinearityResults)

            'Check to make sure we got a result back
            If mbgwLoadLinResult IsNot Nothing Then
                'Retrieve the linearities found
                Me.mtsdRetrievedLinearities = mbgwLoadLinResult.Linearities
            End If

        End If


        'Remove the handlers from the worker
        Dim mbgwWorker As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)

        If mbgwWorker IsNot Nothing Then
            RemoveHandler mbgwWorker.DoWork, AddressOf BGW_LoadLinearities
            RemoveHandler mbgwWorker.RunWorkerCompleted, AddressOf BGW_LineartiesLoaded
            Me.mBackGroundWorkers.Remove(mbgwWorker)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0007", "Lost reference to background worker, this should not happen!")
        End If

        'Retrieve the linearities
        Me.LoadTestGrid()

        'Reactivate Display
        Me.tspbLinearities.Visible = False
        Me.tspbLinearities.Style = System.Windows.Forms.ProgressBarStyle.Blocks
        Me.LinearityCheckDisplay.Enabled = True
        Me.tsbNext.Enabled = True
        Me.tsbPrevious.Enabled = True
        Me.xgcLinearities.Enabled = True
        Me.tsbReload.Enabled = True

        'Set the cursor
        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub BGW_LoadHourlyData(ByVal sender As System.Object, _
                                   ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim bwBackgroundWorker As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)

        'Only load when we have inputs and a worker
        If Me.memmInputs IsNot Nothing AndAlso bwBackgroundWorker IsNot Nothing Then

            Dim mdcrData As New EmissionsMain.Main()
            mdcrData.InputOptions = Me.memmInputs

            Me.tspbTestSummary.ToolTipText = "Loading CeDAR Data Interface"
            Dim mblnDataOK As Boolean = mdcrData.Step01_LoadCedarDI()
            ' Progress climbs by about 100/7 per step and rounds: step 1 gives 14, step 2 gives 29
            ' (28.57), step 3 gives 43 (42.86), up to 100 after step 7.
            bwBackgroundWorker.ReportProgress(14)

            'Load the Monitoring Plan
            Me.tspbTestSummary.ToolTipText = "Loading Monitoring Plan"

            ' Cancellation is checked before each step but never inside one, so a step already
            ' running finishes before the cancel takes effect. Step 1 runs with no check at all.
            If Not bwBackgroundWorker.CancellationPending Then
                ' AndAlso skips this step and every later one once an earlier step has failed.
                ' Progress is still reported, so the bar reaches 100 even on a failed load.
                mblnDataOK = mblnDataOK AndAlso mdcrData.Step02_LoadMonPlan
                bwBackgroundWorker.ReportProgress(29)
            Else
                e.Cancel = True
                mblnDataOK = False
            End If

            'Verify the Breeze Input Optons
            Me.tspbTestSummary.ToolTipText = "Verifying Input Options"
            If Not bwBackgroundWorker.CancellationPending Then
                mblnDataOK = mblnDataOK AndAlso mdcrData.Step03_VerifyInputOptions
                bwBackgroundWorker.ReportProgress(43)
            Else
                e.Cancel = True
                mblnDataOK = False
            End If

            'Copy Breeze Input Optons
            Me.tspbTestSummary.ToolTipText = "Copying Input Options"
            If Not bwBackgroundWorker.CancellationPending Then
                mblnDataOK = mblnDataOK AndAlso mdcrData.Step04_CopyInputOptions
                bwBackgroundWorker.ReportProgress(57)
            Else
                e.Cancel = True
                mblnDataOK = False
            End If

            'Load Breeze hourly configuration
            Me.tspbTestSummary.ToolTipText = "Loading Breeze Hourly Configuration"
            If Not bwBackgroundWorker.CancellationPending Then
                mblnDataOK = mblnDataOK AndAlso mdcrData.Step05_LoadBreezeHourlyConfig
                bwBackgroundWorker.ReportProgress(71)
            Else
                e.Cancel = True
                mblnDataOK = False
            End If

            'Load Raw Hourly Data
            Me.tspbTestSummary.ToolTipText = "Importing Raw Hourly Data"
            If Not bwBackgroundWorker.CancellationPending Then
                mblnDataOK = mblnDataOK AndAlso mdcrData.Step06_ImportRawHourlyData
                bwBackgroundWorker.ReportProgress(85)
            Else
                e.Cancel = True
                mblnDataOK = False
            End If

            'Insert Like Kind Component IDs
            Me.tspbTestSummary.ToolTipText = "Inserting Like Kind Component IDs"
            If Not bwBackgroundWorker.CancellationPending Then
                mblnDataOK = mblnDataOK AndAlso mdcrData.Step07_InsertLKComponentIDsForHourlyData
                bwBackgroundWorker.ReportProgress(100)
            Else
                e.Cancel = True
                mblnDataOK = False
            End If
            Me.tspbTestSummary.ToolTipText = ""

            'Return the value if everythihng processed OK
            If mblnDataOK Then
                ' The caller receives the raw hourly data only when every step succeeded. A
                ' failure or cancel yields Nothing.
                e.Result = mdcrData.RawHourlyData
            Else
                e.Result = Nothing
            End If
        Else
            e.Result = Nothing
        End If

    End Sub

    Private Sub BGW_HourlyDataLoaded(ByVal sender As Object, _
                                     ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        'Check for cancellation of the worker
        If e.Cancelled OrElse e.Error IsNot Nothing OrElse Me.tsbEvaluate.CheckState <> System.Windows.Forms.CheckState.Checked Then
            Me.mdpadRawData = Nothing
        Else
            ' A failed load leaves Nothing here, so the conflict check runs without raw data.
            Me.mdpadRawData = TryCast(e.Result, Lantarel.Common.General.DPADictionary)
        End If

        'Remove the handlers from the worker
        Dim mbgwWorker As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)

        If mbgwWorker IsNot Nothing Then

            RemoveHandler mbgwWorker.DoWork, AddressOf BGW_LoadHourlyData
            RemoveHandler mbgwWorker.RunWorkerCompleted, AddressOf BGW_HourlyDataLoaded
            RemoveHandler mbgwWorker.ProgressChanged, AddressOf BGW_HourlyDataProgress
            RemoveHandler tsbSummaryCancel.Click, AddressOf BGW_HourlyDataCancel
            Me.mBackGroundWorkers.Remove(mbgwWorker)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0008", "Lost reference to background worker, this should not happen!")
        End If

        'Enable the form and call the load for the cylinder test
        If Me.tsbEvaluate.CheckState = System.Windows.Forms.CheckState.Checked Then

            'Reset the interface
            Me.LoadConflictGrid()
            Me.tsbEvaluate.Enabled = True
        Else
            Me.tsbEvaluate.Enabled = (Me.LinearityCheckDisplay.QATestSummaryData IsNot Nothing)
        End If
        Me.xgcLinearities.Enabled = True
        Me.tspbTestSummary.Visible = False
        Me.tsbSummaryCancel.Visible = False
        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub BGW_HourlyDataProgress(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)

        Me.tspbTestSummary.Value = e.ProgressPercentage

    End Sub

    Private Sub BGW_HourlyDataCancel(ByVal sender As Object, ByVal e As System.EventArgs)

        'Cancel the background worker
        Dim mbgwWorker As System.ComponentModel.BackgroundWorker = Nothing
        ' Calls CancelAsync on every tracked worker, not just the hourly-data loader.
        For Each mbgwWorker In Me.mBackGroundWorkers
            mbgwWorker.CancelAsync()
        Next mbgwWorker

    End Sub


#End Region

#Region "TestEditing"

    Private Sub tsbSaveEdits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSaveEdits.Click

        'Save any edits the user has made
        If Me.xgcLinearities.SelectedRows.Count <> 0 Then
            ' Saving also makes the selected test the one held in mtsdTestToCheck.
            Me.mtsdTestToCheck = TryCast(Me.xgcLinearities.SelectedRows(0).Tag, TestSummaryData)
            If Me.mtsdTestToCheck IsNot Nothing AndAlso Me.LinearityCheckDisplay.ValidateChildren() Then
                Me.tsbSaveEdits.Enabled = False
                ' The button stays disabled while bwSaveTest runs, since starting a busy
                ' BackgroundWorker throws. The completion handler re-enables it.
                Me.bwSaveTest.RunWorkerAsync(New SaveLinearityArguments(Me.mmpMonPlan, Me.mdiDIWrapper, Me.mtsdTestToCheck))
            End If
        End If

    End Sub

    Private Sub bwSaveTest_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwSaveTest.DoWork

        Dim mslArgs As SaveLinearityArguments = TryCast(e.Argument, SaveLinearityArguments)
        If mslArgs IsNot Nothing Then
            e.Result = LinearityData.SaveLinearityUpdates(mslArgs.MonitoringPlan, mslArgs.CeDARDataInterface, mslArgs.LinearityTest)
        End If

    End Sub

    Private Sub bwSaveTest_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwSaveTest.RunWorkerCompleted

        ' If DoWork never set a Result (no arguments), CBool(Nothing) is False and the failure
        ' message is shown.
        If e.Error IsNot Nothing OrElse Not CBool(e.Result) Then
            MsgBox("Unable to save Linearity test.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End If
        Me.tsbSaveEdits.Enabled = True

    End Sub

    Private Sub LinearityCheckDisplay_DataEdited(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinearityCheckDisplay.DataEdited

        ' Outside evaluation, the current row's cells are rewritten from its test object. During
        ' evaluation the conflict list is rebuilt against the edited test instead.
        If Me.tsbEvaluate.CheckState <> System.Windows.Forms.CheckState.Checked Then

            Dim mgdrRow As Xceed.Grid.DataRow = TryCast(Me.xgcLinearities.CurrentRow, Xceed.Grid.DataRow)
            If mgdrRow IsNot Nothing Then
                Dim mtsdTestData As TestSummaryData = TryCast(Me.xgcLinearities.CurrentRow.Tag, TestSummaryData)
                If mtsdTestData IsNot Nothing Then
                    mgdrRow.Cells(MCONST_XGCFIELD_TESTID).Value = mtsdTestData.TestNumber
                    mgdrRow.Cells(MCONST_XGCFIELD_CID).Value = mtsdTestData.ComponentID
                    'Add the test result if we have one
                    If mtsdTestData.TestResultCode <> TestSummaryTestResultCodeType.PASSED Then
                        mgdrRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(mtsdTestData.TestResultCode)
                    Else
                        mgdrRow.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                    End If
                End If
            End If
        Else
            If Me.mtsdTestToCheck IsNot Nothing Then
                ' Conflict rows are not updated in place, so they are cleared and the check runs
                ' again.
                Me.xgcLinearities.DataRows.Clear()
                Me.LoadConflictGrid()
            End If
        End If

    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property QATests() As List(Of Lantarel.Breeze.XmlQACert.TestSummaryData) Implements IQATestEditor.QATests
        Get
            ' A new list each call, but it holds the editor's own TestSummaryData objects, so
            ' changes to them show up in the editor.
            Dim mlTestSummary As New List(Of TestSummaryData)
            mlTestSummary.AddRange(Me.mtsdImportedLinearities)
            mlTestSummary.AddRange(Me.mtsdRetrievedLinearities)
            mlTestSummary.AddRange(Me.mtsdCreatedLinearities)
            Return mlTestSummary
        End Get
    End Property

#End Region

#Region "AddDeleteGridNodes"

    Private Sub LinearityCheckDisplay_LinearityElementNavigationChanged(ByVal sender As Object, ByVal e As QA.LinearityCheck.LinearityElementNavigationArgs) Handles LinearityCheckDisplay.LinearityElementNavigationChanged

        'Check the level of the navigation to see if we should be able to delete a node
        If e.NavigationLevel = LinearityCheck.LinearityNavigationLevelEnum.PGVPData Then
            Me.tssNode.Visible = True
            Me.tsbAddNode.Visible = True
            Me.tsbDeleteNode.Visible = True
            If e.TestSummaryData IsNot Nothing Then
                ' At most nine cylinders per test. Add is disabled once the count reaches 9.
                ' Delete needs at least one cylinder.
                Me.tsbAddNode.Enabled = (e.TestSummaryData.ProtocolGasData Is Nothing OrElse e.TestSummaryData.ProtocolGasData.Count < 9)
                Me.tsbDeleteNode.Enabled = (e.TestSummaryData.ProtocolGasData IsNot Nothing AndAlso e.TestSummaryData.ProtocolGasData.Count > 0)
            Else
                Me.tsbAddNode.Enabled = False
                Me.tsbDeleteNode.Enabled = False
            End If
        Else
            Me.tssNode.Visible = False
            Me.tsbAddNode.Visible = False
            Me.tsbDeleteNode.Visible = False
        End If

    End Sub

    Private Sub tsbAddNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbAddNode.Click

        'Determine the current test summary data
        Dim mtsdTestSummary As TestSummaryData = Nothing
        ' In evaluate mode the grid holds conflict rows with no Tag, so the test under evaluation
        ' comes from mtsdTestToCheck instead.
        If Me.tsbEvaluate.Checked Then
            mtsdTestSummary = Me.mtsdTestToCheck
        Else
            mtsdTestSummary = TryCast(Me.xgcLinearities.CurrentRow.Tag, TestSummaryData)
        End If

        'Add a gas level to the node based on current data
        If mtsdTestSummary IsNot Nothing Then
            Me.LinearityCheckDisplay.ValidateCurrentCellEdit()

            'Determine the gas type to use for the next DataNode
            'Get the best first guess for what the next gas might be
            Dim mstrGasType As String = String.Empty
            ' The gas level is left at the enum's default value and is never set from the test, so
            ' every new cylinder starts at that level.
            Dim myGasLevel As Breeze.XmlQACert.GasLevelCodeType = Nothing
            If mtsdTestSummary.ProtocolGasData Is Nothing Then
                mtsdTestSummary.ProtocolGasData = New List(Of ProtocolGasData)
            End If
            ' The first cylinder gets a gas type guessed from the component type, as enum names
            ' joined by a comma (for example SO2 and BALN for an SO2 component). Anything unmatched
            ' or not found is left empty.
            If mtsdTestSummary.ProtocolGasData.Count = 0 Then
                Dim muspUnitStack As XmlMonPlan.IUnitStackPipe = Me.mmpMonPlan.FindUnitStackPipe_(mtsdTestSummary.USPID)
                Dim mnodComponent As XmlMonPlan.ComponentData = Nothing
                If muspUnitStack IsNot Nothing Then
                    mnodComponent = muspUnitStack.FindComponent_(mtsdTestSummary.ComponentID)
                    If mnodComponent IsNot Nothing Then
                        Select Case mnodComponent.ComponentTypeCode
                            Case XmlMonPlan.ComponentTypeCodeType.O2
                                mstrGasType = GasTypeCodeUtilities.CylinderGasComponentsEnum.O2.ToString & "," &
                                        GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN.ToString
                            Case XmlMonPlan.ComponentTypeCodeType.HG
                                mstrGasType = "HG" & "," &
                                        GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN.ToString
                            Case XmlMonPlan.ComponentTypeCodeType.SO2
                                mstrGasType = GasTypeCodeUtilities.CylinderGasComponentsEnum.SO2.ToString & "," &
                                        GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN.ToString
                            Case XmlMonPlan.ComponentTypeCodeType.NOX
                                mstrGasType = GasTypeCodeUtilities.CylinderGasComponentsEnum.NO.ToString & "," &
                                        GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN.ToString
                            Case Else
                                mstrGasType = String.Empty
                        End Select
                    Else
                        mstrGasType = String.Empty
                    End If
                Else
                    mstrGasType = String.Empty
                End If
            Else
                ' With cylinders already present, the gas type copies from the first cylinder
                ' whose level equals the unset level in myGasLevel. If none matches, the loop ends
                ' on the last cylinder, so the new one takes the last cylinder's gas type.
                For Each mgdNode As ProtocolGasData In mtsdTestSummary.ProtocolGasData
                    mstrGasType = mgdNode.GasTypeCode
                    If mgdNode.GasLevelCode = myGasLevel Then
                        Exit For
                    End If
                Next
            End If

            'Add the DataNode with prefilled values
            Dim mpdPGVPNode As New ProtocolGasData
            mpdPGVPNode.GasLevelCode = myGasLevel
            mpdPGVPNode.GasTypeCode = mstrGasType
            mpdPGVPNode.ExpirationDate_ = Nothing
            mpdPGVPNode.VendorIdentifier = ""
            mpdPGVPNode.CylinderIdentifier = ""
            mtsdTestSummary.ProtocolGasData.Add(mpdPGVPNode)
            Me.tsbDeleteNode.Enabled = True
            ' Keeps the same nine-cylinder cap as the navigation handler.
            Me.tsbAddNode.Enabled = (mtsdTestSummary.ProtocolGasData.Count < 9)

            'Refresh and redraw the display in the proper order
            Me.LinearityCheckDisplay.RefreshDisplay()
            Me.LinearityCheckDisplay_DataEdited(Me, New System.EventArgs)
        End If

    End Sub

    Private Sub tsbDeleteNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDeleteNode.Click

        'Determine the current test summary data
        Dim mtsdTestSummary As TestSummaryData = Nothing
        ' In evaluate mode the grid rows are conflicts without a Tag, so mtsdTestToCheck supplies
        ' the test.
        If Me.tsbEvaluate.Checked Then
            mtsdTestSummary = Me.mtsdTestToCheck
        Else
            mtsdTestSummary = TryCast(Me.xgcLinearities.CurrentRow.Tag, TestSummaryData)
        End If

        'Delete the PGVP node close to the top node that was clicked
        Dim mpgdPGVPNode As ProtocolGasData = Me.LinearityCheckDisplay.SelectedProtocolGasDataElement
        If mtsdTestSummary IsNot Nothing AndAlso mtsdTestSummary.ProtocolGasData IsNot Nothing Then
            ' Only the element selected in the display is removed, and only if it belongs to this
            ' test. Otherwise nothing changes.
            If mtsdTestSummary.ProtocolGasData.Contains(mpgdPGVPNode) Then

                'Remove the PGVP data
                mtsdTestSummary.ProtocolGasData.Remove(mpgdPGVPNode)
                Me.tsbDeleteNode.Enabled = (mtsdTestSummary.ProtocolGasData.Count > 0)
                Me.tsbAddNode.Enabled = True

                'Refresh and redraw the display in the proper order
                Me.LinearityCheckDisplay.RefreshDisplay()
                Me.LinearityCheckDisplay_DataEdited(Me, New System.EventArgs)
            End If
        End If

    End Sub


#End Region

#Region "Classes"

    ''' <summary>
    ''' Carries the load inputs to the worker thread so DoWork gets them through e.Argument.
    ''' </summary>
    Friend Class BGWLoadLinearityArguments

        Friend MonitoringPlan As MonitoringPlan
        Friend CeDARDataInterface As DIWrapper
        Friend DateInRetrieveQuarter As DateTime

        Friend Sub New()

        End Sub

        Friend Sub New(ByVal mp As MonitoringPlan, ByVal di As DIWrapper, ByVal dtmDate As DateTime)
            Me.MonitoringPlan = mp
            Me.CeDARDataInterface = di
            Me.DateInRetrieveQuarter = dtmDate
        End Sub

    End Class

    ''' <summary>
    ''' Carries the loaded tests back to the completion handler through e.Result.
    ''' </summary>
    Friend Class BGWLoadLinearityResults

        Friend Linearities As List(Of TestSummaryData)

        Friend Sub New()

        End Sub

        Friend Sub New(ByVal tsd As List(Of TestSummaryData))
            Me.Linearities = tsd
        End Sub

    End Class

    Friend Class SaveLinearityArguments
        'Class to hold data between the background function and the run completed function

        'Class Variables
        Friend MonitoringPlan As MonitoringPlan
        Friend CeDARDataInterface As DIWrapper
        Friend LinearityTest As TestSummaryData

#Region " Public Methods "

        Friend Sub New()
        End Sub

        Friend Sub New(ByVal mp As MonitoringPlan, _
                       ByVal di As DIWrapper, _
                       ByVal test As TestSummaryData)
            Me.MonitoringPlan = mp
            Me.CeDARDataInterface = di
            Me.LinearityTest = test
        End Sub

#End Region

    End Class

#End Region

End Class
End Namespace
