' Hosts a Windows Forms editor for stack flow-to-load reference tests. A grid lists the
' references, a reference editor shows the selected one, and a read-only RATA editor can be
' swapped in to show the RATA each reference came from. Setup, or ChangeEmissionInputs after it,
' must supply the monitoring plan and input options before anything loads; both clear the three
' reference lists and refill the grid through LoadTestGrid. Creating a reference runs a
' BackgroundWorker that parses the official history folder unless one is cached, picks a RATA and
' turns each usable RATA summary level into a new reference test; the completion handler appends
' these and reloads the grid. The evaluate toggle rebuilds the same grid with one description
' column listing the conflicts found for the selected reference.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.EmissionsMain
Imports Xceed.Grid

Namespace Lantarel.Breeze.UI.Editors.QA

    ''' <summary>
    ''' Implements IQATestEditor; the host reads the edited tests back through QATests, which
    ''' collects them from the three reference lists below.
    ''' </summary>
    Public Class EditorSFTLReference
        Implements IQATestEditor

#Region "Module Varaibles"
        ''' <summary>
        ''' Field keys for the grid columns. Cells are looked up by these names, so the column set
        ''' built by InitializeFFTLRefGrid must contain a key before any row writes to it.
        ''' </summary>
        Private Const MCONST_XGCFIELD_TESTID As String = "TestID"
        Private Const MCONST_XGCFIELD_MID As String = "MID"
        Private Const MCONST_XGCFIELD_DESCRIPTION As String = "Description"

        ''' <summary>
        ''' Single TextRow instances reused as header messages. LoadTestGrid and LoadConflictGrid
        ''' clear HeaderRows before adding one of them, so the same row object is not added twice.
        ''' </summary>
        Private MCONST_XGCROW_NOREFS As New TextRow("No Flow References Found")
        Private MCONST_XGCROW_NOCONFLICTS As New TextRow("No Conflicts Found")

        ''' <summary>
        ''' Set only by Setup. ChangeEmissionInputs keeps it and refuses to load while it is still
        ''' Nothing.
        ''' </summary>
        Private mmpMonPlan As MonitoringPlan
        ''' <summary>
        ''' Last accepted input options. ChangeEmissionInputs compares their ORIS, unit, quarter and
        ''' database fields with new options to decide on a reload.
        ''' </summary>
        Private memmInputs As InputOptions
        ''' <summary>
        ''' Session RATA tests handed to the worker as candidates next to the RATAs found in the
        ''' history folder.
        ''' </summary>
        Private mtsdRatas As List(Of TestSummaryData)
        ''' <summary>
        ''' Parsed official history folder, cached after a successful create so later creates skip
        ''' parsing. Setup and ChangeEmissionInputs reset it to Nothing, so the next create parses
        ''' again.
        ''' </summary>
        Private mHistory As HistoryFolder

        ''' <summary>
        ''' Reference chosen when evaluation mode starts. It is used to re-run the conflict check
        ''' after edits and to reselect its row when evaluation ends.
        ''' </summary>
        Private mReferenceToCheck As QAUI_SFRef_RowTagData

        'List of refs from import = red
        Private msradImportedRefs As New List(Of QAUI_SFRef_RowTagData)

        'List of refs from report = black
        Private msradReportRefs As New List(Of QAUI_SFRef_RowTagData)

        'List of created refs = green
        Private msradCreatedRefs As New List(Of QAUI_SFRef_RowTagData)

        ''' <summary>
        ''' Workers whose completion still counts. Setup detaches and drops them, and
        ''' BGW_CreateSFTLRefComplete ignores any worker no longer in this list.
        ''' </summary>
        Private mBackGroundWorkers As New List(Of System.ComponentModel.BackgroundWorker)
        ' Each worker thread holds its own value, so concurrent loads do not share it.
        <ThreadStatic()> Private Shared mProgressPassing As ProgressReportingDelegate

        ''' <summary>
        ''' Same shape as BackgroundWorker.ReportProgress(Integer), so that method can be stored in
        ''' mProgressPassing.
        ''' </summary>
        Private Delegate Sub ProgressReportingDelegate(ByVal percent As Integer)

#End Region

#Region "Constuctors"

        ''' <summary>
        ''' Hides the cancel buttons and progress bars, prepares the RATA view and gives the grid
        ''' its reference layout before Setup supplies any data.
        ''' </summary>
        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            tsbRefCancel.Visible = False
            tspbReferences.Visible = False
            tsbSummaryCancel.Visible = False
            tspbTestSummary.Visible = False

            ' The RATA editor only displays the source RATA of a reference, so it is read-only and
            ' stays hidden until the RATA toggle is checked.
            Rata1.ReadOnly = True
            Rata1.Visible = False

            ' Both editors fill the same area; the visibility set in tsbRATA_CheckStateChanged
            ' decides which one shows.
            Rata1.Dock = DockStyle.Fill
            Me.xgcReferences.Dock = DockStyle.Fill

            InitializeFFTLRefGrid(GridDisplay.SFTLRef)
        End Sub

#End Region

#Region "SFTL View"

        ''' <summary>
        ''' Chooses which columns InitializeFFTLRefGrid builds: test and system IDs for the
        ''' reference list, or one wrapped description column for conflict results.
        ''' </summary>
        Private Enum GridDisplay
            SFTLRef
            STFLREFConflict
        End Enum

        ''' <summary>
        ''' Calls Clear on the grid and then re-adds a header row and the columns for the chosen
        ''' display. Every caller loads rows again afterwards, because none remain.
        ''' </summary>
        Private Sub InitializeFFTLRefGrid(ByVal displayType As GridDisplay)
            Me.xgcReferences.Clear()

            ' Cell navigation is off and only one row may be selected, because the first selected
            ' row is what drives the editors.
            Me.xgcReferences.AllowCellNavigation = False
            Me.xgcReferences.SelectionMode = SelectionMode.One

            Me.xgcReferences.Trimming = StringTrimming.EllipsisCharacter
            Me.xgcReferences.ScrollBars = Xceed.Grid.GridScrollBars.None
            'the columns and headers need to be set up so we can save them in the user config
            Select Case displayType
                Case GridDisplay.SFTLRef
                    'Sets up the "header" row as a column manager
                    Dim hrSftlHead As New ColumnManagerRow
                    hrSftlHead.AllowCellNavigation = True
                    hrSftlHead.VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
                    hrSftlHead.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

                    Me.xgcReferences.FixedHeaderRows.Add(hrSftlHead)

                    Dim xgcHeader As Xceed.Grid.Column

                    ' The columns are read-only; edits happen in SftlReference1, and
                    ' SftlReference1_DataEdited copies the test number and system ID back into the
                    ' row.
                    xgcHeader = New Xceed.Grid.Column(MCONST_XGCFIELD_TESTID)
                    xgcHeader.Title = "Test ID"
                    xgcHeader.ReadOnly = True
                    xgcHeader.Width = 120
                    Me.xgcReferences.Columns.Add(xgcHeader)

                    xgcHeader = New Xceed.Grid.Column(MCONST_XGCFIELD_MID)
                    xgcHeader.Title = "System ID"
                    xgcHeader.ReadOnly = True
                    xgcHeader.Width = 120
                    Me.xgcReferences.Columns.Add(xgcHeader)

                Case GridDisplay.STFLREFConflict
                    'Sets up the "header" row as a column manager
                    Dim hrSftlHead As New ColumnManagerRow
                    hrSftlHead.AllowCellNavigation = True
                    hrSftlHead.VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
                    hrSftlHead.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

                    Me.xgcReferences.FixedHeaderRows.Add(hrSftlHead)

                    Dim xgcHeader As Xceed.Grid.Column

                    ' Conflict descriptions can be long, so this column wraps by word instead of
                    ' trimming with the ellipsis used for the rest of the grid.
                    xgcHeader = New Xceed.Grid.Column(MCONST_XGCFIELD_DESCRIPTION)
                    xgcHeader.Title = MCONST_XGCFIELD_DESCRIPTION
                    xgcHeader.ReadOnly = True
                    xgcHeader.Width = 300
                    xgcHeader.Trimming = StringTrimming.Word
                    xgcHeader.ClipPartialLine = False
                    xgcHeader.WordWrap = True
                    Me.xgcReferences.Columns.Add(xgcHeader)

            End Select
        End Sub


#End Region

#Region "Set Up Routines"

        ''' <summary>
        ''' Resets the editor for a new plan and session. It drops pending workers, stores the plan
        ''' and inputs, checks both, then clears every reference and reloads an empty grid.
        ''' </summary>
        Public Sub Setup(ByVal mpMonPlan As MonitoringPlan, ByVal emmInputs As InputOptions, ByVal tsdRatas As List(Of TestSummaryData))
            ' Detaching the handlers means a worker still running finishes without touching this
            ' editor. The workers are not cancelled, only forgotten, and the toolbar state they
            ' disabled is restored here.
            If mBackGroundWorkers.Count > 0 Then
                While mBackGroundWorkers.Count > 0
                    With mBackGroundWorkers(0)
                        RemoveHandler .DoWork, AddressOf BGW_CreateSFTLRefMain
                        RemoveHandler .RunWorkerCompleted, AddressOf BGW_CreateSFTLRefComplete
                        RemoveHandler .ProgressChanged, AddressOf BGW_CreateSFTLRefProgress
                    End With
                    mBackGroundWorkers.Remove(mBackGroundWorkers(0))
                End While
                tspbReferences.Visible = False
                tsbDelete.Enabled = True
                tsbCreate.Enabled = True
                tsbRATA.Enabled = True
                tsbEvaluate.Enabled = True
                tsbNext.Enabled = True
                tsbPrevious.Enabled = True
                Me.Cursor = Cursors.Default
            End If

            mmpMonPlan = mpMonPlan
            memmInputs = emmInputs

            ' The RATA editor receives the new plan before any reference is shown, with no test
            ' yet.
            Me.Rata1.Setup(Nothing, mmpMonPlan)

            ' A cached history belongs to the earlier plan, so the next create has to parse the
            ' folder again.
            mHistory = Nothing

            mtsdRatas = tsdRatas

            ' Unchecking raises the toggles' CheckStateChanged handlers when the state changes,
            ' and these can rebuild the grid from the old lists; the rows are cleared again below
            ' before the final load.
            Me.tsbEvaluate.CheckState = CheckState.Unchecked
            Me.tsbRATA.CheckState = CheckState.Unchecked

            'check for emission inputs
            If memmInputs Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0139", "Cannot load SFTL Reference editor, emission input options not supplied.")
                Me.InitializeFFTLRefGrid(GridDisplay.SFTLRef)
                SftlReference1.QATestSummaryData = Nothing
                Me.Enabled = False
                Exit Sub
            End If

            'check for monitoring plan
            If mmpMonPlan Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0140", "Cannot load SFTL Reference editor, Monitoring Plan is not supplied.")
                Me.InitializeFFTLRefGrid(GridDisplay.SFTLRef)
                SftlReference1.QATestSummaryData = Nothing
                Me.Enabled = False
                Exit Sub
            End If
            Me.Enabled = True


            ' All three lists are emptied, so references from an earlier plan reach neither
            ' QATests nor the grid.
            msradImportedRefs.Clear()
            msradReportRefs.Clear()
            msradCreatedRefs.Clear()

            mReferenceToCheck = Nothing

            Me.SftlReference1.QATestSummaryData = Nothing

            'clear the grid out
            Me.xgcReferences.DataRows.Clear()

            ' With empty lists this shows the no-references header and disables delete, evaluate
            ' and RATA.
            LoadTestGrid()

        End Sub

        ''' <summary>
        ''' Applies new input options but keeps the plan. The lists and grid are rebuilt only when
        ''' ORIS, unit, first date in quarter or one of the three databases differs. For example,
        ''' the same values with a new first date in quarter set reLoadNeeded and clear every
        ''' reference, while identical values keep the references already created.
        ''' </summary>
        Public Sub ChangeEmissionInputs(ByVal emmInputs As InputOptions, ByVal tsdRatas As List(Of TestSummaryData))
            Dim reLoadNeeded As Boolean = False


            mHistory = Nothing

            Me.tsbEvaluate.CheckState = CheckState.Unchecked
            Me.tsbRATA.CheckState = CheckState.Unchecked

            'check for emission inputs
            If emmInputs Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0141", "Cannot load SFTL Reference editor, emission input options not supplied.")
                Me.InitializeFFTLRefGrid(GridDisplay.SFTLRef)
                SftlReference1.QATestSummaryData = Nothing
                Me.Enabled = False
            Else
                'if the emission inputs are different than last time
                'we need to do a reload
                If memmInputs Is Nothing OrElse
                    memmInputs.ORIS <> emmInputs.ORIS OrElse
                    memmInputs.UnitID <> emmInputs.UnitID OrElse
                    memmInputs.FirstDateInQuarter <> emmInputs.FirstDateInQuarter OrElse
                    memmInputs.CedarDataDB <> emmInputs.CedarDataDB OrElse
                    memmInputs.CedarConfigDB <> emmInputs.CedarConfigDB OrElse
                    memmInputs.CedarUserDB <> emmInputs.CedarUserDB Then
                    ' The first call that brings options, while memmInputs is still Nothing,
                    ' always counts as a change.
                    reLoadNeeded = True
                Else
                    reLoadNeeded = False
                End If
                memmInputs = emmInputs
            End If

            'check for monitoring plan
            If mmpMonPlan Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0142", "Cannot load SFTL Reference editor, Monitoring Plan is not supplied.")
                Me.InitializeFFTLRefGrid(GridDisplay.SFTLRef)
                SftlReference1.QATestSummaryData = Nothing
                Me.Enabled = False
                Exit Sub
            End If

            ' The RATA list is replaced even when no reload follows, so the next create uses the
            ' new session RATAs.
            mtsdRatas = tsdRatas

            If reLoadNeeded Then
                msradImportedRefs.Clear()
                msradReportRefs.Clear()
                msradCreatedRefs.Clear()

                mReferenceToCheck = Nothing

                Me.SftlReference1.QATestSummaryData = Nothing

                'clear the grid out
                Me.xgcReferences.DataRows.Clear()

                LoadTestGrid()
            End If

        End Sub

        ''' <summary>
        ''' Appends one row per reference that has a summary, in report, imported, created order,
        ''' and tags each row with its reference so selection and delete can find it. It does not
        ''' clear existing data rows, so callers clear them first. Afterwards it selects the last
        ''' row and passes that row's summary and RATA to the editor and toolbar.
        ''' </summary>
        Private Sub LoadTestGrid()
            Dim iSFTLRefs As Integer = 0
            Dim rowTagData As QAUI_SFRef_RowTagData

            ' Removes an earlier no-references or no-conflicts message. The column header row sits
            ' in FixedHeaderRows and is kept.
            Me.xgcReferences.HeaderRows.Clear()

            If msradReportRefs IsNot Nothing Then
                For Each rowTagData In msradReportRefs
                    ' References without a summary are skipped and not counted, so lists holding
                    ' only such entries still show the no-references message.
                    If rowTagData.ReferenceSummary IsNot Nothing Then
                        Dim aRow As Xceed.Grid.DataRow
                        aRow = Me.xgcReferences.DataRows.AddNew
                        aRow.Tag = rowTagData

                        aRow.Cells(MCONST_XGCFIELD_TESTID).Value = rowTagData.ReferenceSummary.TestNumber
                        aRow.Cells(MCONST_XGCFIELD_MID).Value = rowTagData.ReferenceSummary.MonitoringSystemID

                        aRow.IsSelected = False

                        iSFTLRefs += 1
                        aRow.EndEdit()
                    End If
                Next
            End If


            If msradImportedRefs IsNot Nothing Then
                For Each rowTagData In msradImportedRefs
                    If rowTagData.ReferenceSummary IsNot Nothing Then
                        Dim aRow As Xceed.Grid.DataRow
                        aRow = Me.xgcReferences.DataRows.AddNew
                        aRow.Tag = rowTagData

                        aRow.Cells(MCONST_XGCFIELD_TESTID).Value = rowTagData.ReferenceSummary.TestNumber
                        aRow.Cells(MCONST_XGCFIELD_MID).Value = rowTagData.ReferenceSummary.MonitoringSystemID

                        aRow.IsSelected = False

                        iSFTLRefs += 1
                        aRow.EndEdit()
                    End If
                Next
            End If

            If msradCreatedRefs IsNot Nothing Then
                For Each rowTagData In msradCreatedRefs
                    If rowTagData.ReferenceSummary IsNot Nothing Then
                        Dim aRow As Xceed.Grid.DataRow
                        aRow = Me.xgcReferences.DataRows.AddNew
                        aRow.Tag = rowTagData

                        aRow.Cells(MCONST_XGCFIELD_TESTID).Value = rowTagData.ReferenceSummary.TestNumber
                        aRow.Cells(MCONST_XGCFIELD_MID).Value = rowTagData.ReferenceSummary.MonitoringSystemID

                        aRow.IsSelected = False

                        iSFTLRefs += 1
                        aRow.EndEdit()
                    End If
                Next
            End If

            ' iSFTLRefs counts only the rows added here, so zero means the lists held nothing that
            ' can be displayed.
            If iSFTLRefs = 0 Then

                'nothing found - so put a message in the header part
                Me.xgcReferences.HeaderRows.Add(MCONST_XGCROW_NOREFS)

                'disable the use and delete buttons
                tsbDelete.Enabled = False
                Me.SftlReference1.QATestSummaryData = Nothing
                tsbEvaluate.Enabled = False
                tsbRATA.Enabled = False
            Else
                ' Clears the selection on every row except the last, which becomes both current
                ' and selected next.
                For i As Integer = 0 To Me.xgcReferences.DataRows.Count - 2
                    Me.xgcReferences.DataRows(i).IsSelected = False
                Next

                'set the data row edit area to the last row
                Me.xgcReferences.CurrentRow = Me.xgcReferences.DataRows(Me.xgcReferences.DataRows.Count - 1)
                'give the row added last the focus
                If Me.xgcReferences.CurrentRow.CanBeSelected Then
                    Me.xgcReferences.CurrentRow.IsSelected = True
                End If

                ' Evaluate needs a summary and the RATA view needs a source RATA; a reference made
                ' by the worker always carries both.
                Dim currRowData As QAUI_SFRef_RowTagData
                currRowData = TryCast(Me.xgcReferences.CurrentRow.Tag, QAUI_SFRef_RowTagData)

                If currRowData IsNot Nothing Then
                    Me.SftlReference1.QATestSummaryData = currRowData.ReferenceSummary
                    tsbEvaluate.Enabled = Me.SftlReference1.QATestSummaryData IsNot Nothing
                    tsbRATA.Enabled = currRowData.RATA IsNot Nothing
                Else
                    Me.SftlReference1.QATestSummaryData = Nothing
                    tsbEvaluate.Enabled = False
                    tsbRATA.Enabled = False
                End If

                'enable the delete button
                tsbDelete.Enabled = True
            End If
        End Sub

        ''' <summary>
        ''' Runs the SFTL conflict check for mReferenceToCheck alone, passing one-element reference
        ''' and RATA lists, and appends a row for each conflict description. The grid must already
        ''' have the description column. With no reference chosen the list stays empty and the
        ''' no-conflicts header is shown.
        ''' </summary>
        Private Sub LoadConflictGrid()
            Dim sftlConflicts As New List(Of DataCheck_SFTL.SFTLConflicts)

            If mReferenceToCheck IsNot Nothing Then
                Dim sftl As New List(Of TestSummaryData)
                sftl.Add(mReferenceToCheck.ReferenceSummary)

                Dim ratas As New List(Of TestSummaryData)
                ratas.Add(mReferenceToCheck.RATA)

                ' The results are read from sftlConflicts after this call, which receives it as
                ' the last argument.
                Lantarel.Breeze.QACertMain.DataCheck_SFTL.CheckSFTLReferences(mmpMonPlan, sftl, ratas, sftlConflicts)
            End If

            Dim irowCount As Integer = 0

            Me.xgcReferences.HeaderRows.Clear()

            ' Conflict rows carry no tag, which is why the selection handler ignores the grid
            ' while evaluation is checked.
            For Each sftlconflict As DataCheck_SFTL.SFTLConflicts In sftlConflicts
                Dim aRow As Xceed.Grid.DataRow
                aRow = Me.xgcReferences.DataRows.AddNew
                aRow.Cells(MCONST_XGCFIELD_DESCRIPTION).Value = sftlconflict.Description

                irowCount += 1
                aRow.EndEdit()
            Next

            If irowCount = 0 Then
                Me.xgcReferences.HeaderRows.Add(MCONST_XGCROW_NOCONFLICTS)
            End If
        End Sub

        ''' <summary>
        ''' Returns a new list of every reference summary in imported, report, created order, which
        ''' differs from the grid's report, imported, created order. Summaries that are Nothing are
        ''' left out. The list is rebuilt on each read, but the summaries in it are the same objects
        ''' the editor holds and edits.
        ''' </summary>
        Public ReadOnly Property QATests() As List(Of TestSummaryData) Implements IQATestEditor.QATests
            Get
                Dim tsdList As New List(Of TestSummaryData)

                Dim rowTagData As QAUI_SFRef_RowTagData
                For Each rowTagData In msradImportedRefs
                    If rowTagData.ReferenceSummary IsNot Nothing Then
                        tsdList.Add(rowTagData.ReferenceSummary)
                    End If
                Next

                For Each rowTagData In msradReportRefs
                    If rowTagData.ReferenceSummary IsNot Nothing Then
                        tsdList.Add(rowTagData.ReferenceSummary)
                    End If
                Next

                For Each rowTagData In msradCreatedRefs
                    If rowTagData.ReferenceSummary IsNot Nothing Then
                        tsdList.Add(rowTagData.ReferenceSummary)
                    End If
                Next

                Return tsdList
            End Get
        End Property


#End Region

#Region "Create Test"

        ''' <summary>
        ''' Asks for a flow system as of the quarter's last date time and starts creation for it. A
        ''' Nothing selection starts nothing.
        ''' </summary>
        Private Sub tsbCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCreate.Click
            Dim dtLastDateTimeInQuarter As Date?

            dtLastDateTimeInQuarter = Nothing

            If memmInputs IsNot Nothing Then
                ' Without options the cutoff stays Nothing and is passed on as Nothing.
                dtLastDateTimeInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(memmInputs.FirstDateInQuarter)
            End If

            Dim monsys As QAUIUtilities.MonSysUSP_Selection = QAUIUtilities.SelectFlowSystem(mmpMonPlan, dtLastDateTimeInQuarter, True)
            If monsys IsNot Nothing Then
                CreateSFTLReference(monsys)
            End If

        End Sub

        ''' <summary>
        ''' Disables navigation and editing buttons, blanks both editors and shows the progress bar.
        ''' It then starts a worker with a snapshot of the plan, unit, system ID, options, session
        ''' RATAs and cached history. BGW_CreateSFTLRefComplete restores this UI state.
        ''' </summary>
        Private Sub CreateSFTLReference(ByVal monsys As QAUIUtilities.MonSysUSP_Selection)

            Me.Cursor = Cursors.WaitCursor

            tsbNext.Enabled = False
            tsbPrevious.Enabled = False

            tsbEvaluate.Enabled = False

            ' Unchecking the RATA toggle brings back the reference editor through
            ' tsbRATA_CheckStateChanged before both editors are blanked.
            tsbRATA.Checked = False
            tsbRATA.Enabled = False

            tsbCreate.Enabled = False
            tsbDelete.Enabled = False

            Me.tspbReferences.Visible = True

            Me.SftlReference1.QATestSummaryData = Nothing
            Me.Rata1.QATestSummaryData = Nothing

            If monsys IsNot Nothing Then

                Dim bgwSFTLReference As New System.ComponentModel.BackgroundWorker
                bgwSFTLReference.WorkerReportsProgress = True
                ' Added before the worker starts, so that the completion handler recognises it as
                ' current.
                mBackGroundWorkers.Add(bgwSFTLReference)

                AddHandler bgwSFTLReference.DoWork, AddressOf BGW_CreateSFTLRefMain
                AddHandler bgwSFTLReference.RunWorkerCompleted, AddressOf BGW_CreateSFTLRefComplete
                AddHandler bgwSFTLReference.ProgressChanged, AddressOf BGW_CreateSFTLRefProgress


                ' The worker takes its plan, unit, system, options, RATAs and any cached history
                ' from this object rather than from the editor's fields.
                Dim sftlRefArgs As New BGW_CreateSFTLRefArgs(mmpMonPlan, monsys.UnitStackPipe, monsys.MonitorSystem.MID_, memmInputs, mtsdRatas, mHistory)

                bgwSFTLReference.RunWorkerAsync(sftlRefArgs)
            End If
        End Sub

        ''' <summary>
        ''' Forwards parse percentages to the stored ReportProgress. Because the field is
        ''' thread-static, the delegate is found only when the folder raises this event on the
        ''' worker thread that stored it; otherwise the call is skipped.
        ''' </summary>
        Private Sub HistoryFolderParseProgress(ByVal sender As Object, ByVal e As Lantarel.Breeze.OfficialData.HistoryFileParsedEvent)
            If mProgressPassing IsNot Nothing Then
                mProgressPassing(e.PercentDone)
            End If
        End Sub

        ''' <summary>
        ''' Runs on the worker thread. It obtains a parsed history, cached or new, picks the RATA
        ''' through FindRATAToUse, and builds one flow-to-load reference for each usable RATA
        ''' summary level, returned in e.Result. It touches no controls: progress goes through
        ''' ReportProgress and messages through MessageRaising.
        ''' </summary>
        Private Sub BGW_CreateSFTLRefMain(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            Dim bgwWorker As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
            Dim creatingSFTLArgs As BGW_CreateSFTLRefArgs = TryCast(e.Argument, BGW_CreateSFTLRefArgs)
            Dim sftlRefCreate As New BGW_CreateSFTLRefResults

            ' Starts as Failed, so the missing-argument path reports a failure; the success path
            ' overwrites it.
            sftlRefCreate.ErrorType = BGW_CreateSFTLRefResults.SFTLRefCreateErrorType.Failed

            If bgwWorker IsNot Nothing AndAlso creatingSFTLArgs IsNot Nothing Then
                'OK, do we parse a history folder on?

                If creatingSFTLArgs.History Is Nothing Then
                    Try
                        ' A new folder is parsed only when no parsed folder was passed in.
                        sftlRefCreate.History = New HistoryFolder(creatingSFTLArgs.EmissionMainOptions.BreezeOfficialDataFolder)
                        ' Stored before the handler is attached, so the first progress event can
                        ' already reach ReportProgress.
                        mProgressPassing = AddressOf bgwWorker.ReportProgress
                        AddHandler sftlRefCreate.History.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress
                        ' A False result discards the folder and records a parse error. The run
                        ' still goes on with only the session RATAs, and if one of them is used
                        ' the error is later replaced by None.
                        If Not sftlRefCreate.History.ParseFiles Then
                            sftlRefCreate.History = Nothing
                            sftlRefCreate.ErrorType = BGW_CreateSFTLRefResults.SFTLRefCreateErrorType.HistoryParseError
                        End If
                    Catch ex As Exception
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0143", String.Format("Error in parsing history folder: " & ex.Message))
                        sftlRefCreate.ErrorType = BGW_CreateSFTLRefResults.SFTLRefCreateErrorType.HistoryParseError
                        If sftlRefCreate.History IsNot Nothing Then
                            RemoveHandler sftlRefCreate.History.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress
                        End If
                        sftlRefCreate.History = Nothing
                    Finally
                        ' Cleared on every path, so this thread keeps no ReportProgress after
                        ' parsing. Removing the handler means the cached folder no longer calls
                        ' into this editor.
                        mProgressPassing = Nothing
                        If sftlRefCreate.History IsNot Nothing Then
                            RemoveHandler sftlRefCreate.History.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress
                        End If
                    End Try
                Else
                    sftlRefCreate.History = creatingSFTLArgs.History
                End If


                'then we look for a normal load rata (or a alt value rata)
                Dim sysData As MonitoringSystemData
                ' The system is looked up on the chosen unit. An unknown ID ends with e.Result
                ' Nothing, which the completion handler reports as a general failure.
                sysData = creatingSFTLArgs.UnitStack.FindMonSystem_(creatingSFTLArgs.MonitorID)
                If sysData IsNot Nothing Then
                    Dim ratasFound As New List(Of QAUI_SFRef_RowTagData)

                    'preferance for the latest rata in official data
                    'then a normal load on in the MP
                    Dim monloadData As MonitoringLoadData
                    Dim tsRataToUse As TestSummaryData

                    tsRataToUse = FindRATAToUse(creatingSFTLArgs.MonitoringPlan,
                                                creatingSFTLArgs.UnitStack,
                                                creatingSFTLArgs.MonitorID,
                                                creatingSFTLArgs.EmissionMainOptions,
                                                sftlRefCreate.History,
                                                creatingSFTLArgs.RATAs)

                    ' No RATA, or a RATA with no items, ends the run here with
                    ' RATADeterminationError.
                    If tsRataToUse Is Nothing OrElse tsRataToUse.Items.Count = 0 Then
                        'no rata data!
                        MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Simple, "BUIQA-0144", String.Format("Unable to find any RATA data for system '{0}'.", creatingSFTLArgs.MonitorID))
                        sftlRefCreate.ErrorType = BGW_CreateSFTLRefResults.SFTLRefCreateErrorType.RATADeterminationError
                        e.Result = sftlRefCreate
                        Exit Sub
                    End If

                    ' Only the first item is read, and it must be a RATAData with at least one
                    ' summary.
                    Dim rataData As RATAData = TryCast(tsRataToUse.Items(0), RATAData)

                    If rataData Is Nothing OrElse rataData.RATASummaryData.Count = 0 Then
                        'no rata summary data
                        MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Simple, "BUIQA-0145", String.Format("Unable to find any RATA summary data for system '{0}'.", creatingSFTLArgs.MonitorID))
                        sftlRefCreate.ErrorType = BGW_CreateSFTLRefResults.SFTLRefCreateErrorType.RATADeterminationError
                    Else
                        ' Monitor load data is looked up at the RATA end date; a RATA with no end
                        ' date uses Date's default value instead.
                        monloadData = creatingSFTLArgs.UnitStack.FindMonitorLoad_(tsRataToUse.EndDateTime_.GetValueOrDefault)
                        If monloadData Is Nothing Then
                            'no monitory load data! - can we use a high, low or full arbirtay?
                            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Simple, "BUIQA-0146", String.Format("Unable to monitor load data for system '{0}', only RATA summary data designated at '{1}' will be used for references.", creatingSFTLArgs.MonitorID, FirstEnumName(XmlQACert.OperatingLevelCodeType.N)))
                        End If

                        Dim canUse As Boolean

                        'look for a normal load rata
                        'else use a alt range arbitrary rata

                        For Each rataSum As RATASummaryData In rataData.RATASummaryData
                            ' A summary at level N is always used. Any other level is used only
                            ' when load data exists and its normal or second level code matches.
                            ' For a HighRange summary with NormalLevelCode HighLevel, canUse is
                            ' True; without load data, only N summaries produce references.
                            canUse = rataSum.OperatingLevelCode = XmlQACert.OperatingLevelCodeType.N
                            If Not canUse AndAlso monloadData IsNot Nothing Then
                                'there is a monitor load data
                                'so we need to look at it
                                Select Case rataSum.OperatingLevelCode
                                    Case XmlQACert.OperatingLevelCodeType.NormalLoad
                                        canUse = (monloadData.NormalLevelCode = LevelCodeType.NormalLoad OrElse monloadData.SecondLevelCode = LevelCodeType.NormalLoad)

                                    Case XmlQACert.OperatingLevelCodeType.HighRange
                                        canUse = (monloadData.NormalLevelCode = LevelCodeType.HighLevel OrElse monloadData.SecondLevelCode = LevelCodeType.HighLevel)

                                    Case XmlQACert.OperatingLevelCodeType.LowRange
                                        canUse = (monloadData.NormalLevelCode = LevelCodeType.LowLevel OrElse monloadData.SecondLevelCode = LevelCodeType.LowLevel)

                                    Case XmlQACert.OperatingLevelCodeType.N
                                        'we do nothing, as this could already be true
                                End Select
                            End If
                            If canUse Then
                                Dim newSFTLReference As New TestSummaryData
                                newSFTLReference.USPID = tsRataToUse.USPID
                                newSFTLReference.TestTypeCode = XmlQACert.TestTypeCodeType.FlowToLoadReference
                                newSFTLReference.MonitoringSystemID = tsRataToUse.MonitoringSystemID
                                newSFTLReference.ComponentID = ""
                                newSFTLReference.SpanScaleCode = XmlQACert.SpanScaleCodeType.HighSpan

                                ' The test number is the system ID, then SFREF, the level name
                                ' from FirstEnumName, the year of the RATA end, Q and the quarter
                                ' number of that end.
                                newSFTLReference.TestNumber = String.Format("{0}-SFREF{1}{2}Q{3}", tsRataToUse.MonitoringSystemID, FirstEnumName(rataSum.OperatingLevelCode), tsRataToUse.EndDateTime_.GetValueOrDefault.Year, CalendarRoutines.GetQuarterNumber(tsRataToUse.EndDateTime_.GetValueOrDefault))
                                newSFTLReference.TestReasonCode = XmlQACert.TestReasonCodeType.Blank
                                newSFTLReference.TestDescription = ""
                                newSFTLReference.TestResultCode = XmlQACert.TestSummaryTestResultCodeType.Blank
                                newSFTLReference.BeginDateTime_ = Nothing

                                'set the stack flow to load test date to match the ratarun data
                                'i.e. set to the last run date
                                Dim tsLastRunDateTime As Date?
                                ' Keeps the latest run end. The first run seeds the value even
                                ' when its end is Nothing, and later runs replace it only when
                                ' they end later. For runs ending at hour 10, none and hour 12 the
                                ' result is hour 12; with no runs EndDateTime_ stays Nothing.
                                tsLastRunDateTime = Nothing
                                If rataSum.RATARunData IsNot Nothing Then
                                    For Each rataRun As RATARunData In rataSum.RATARunData
                                        If tsLastRunDateTime.HasValue Then
                                            If rataRun.EndDateTime_ IsNot Nothing AndAlso rataRun.EndDateTime_ > tsLastRunDateTime Then
                                                tsLastRunDateTime = rataRun.EndDateTime_
                                            End If
                                        Else
                                            tsLastRunDateTime = rataRun.EndDateTime_
                                        End If
                                    Next
                                End If

                                newSFTLReference.EndDateTime_ = tsLastRunDateTime
                                newSFTLReference.GracePeriodIndicator = XmlQACert.IndicatorType.Blank
                                newSFTLReference.Year = ""
                                newSFTLReference.Quarter = ""
                                newSFTLReference.TestComment = ""

                                'extension data
                                Dim sftlExtensionData As New FlowToLoadReferenceData

                                ' The extension copies the RATA test number, operating level,
                                ' average gross load and mean reference value from this summary.
                                sftlExtensionData.RATATestNumber = tsRataToUse.TestNumber
                                sftlExtensionData.OperatingLevelCode = rataSum.OperatingLevelCode
                                sftlExtensionData.AverageGrossUnitLoad_ = rataSum.AverageGrossUnitLoad_
                                sftlExtensionData.AverageReferenceMethodFlow_ = rataSum.MeanRATAReferenceValue_

                                ' The ratio is flow / load × 0.00001, rounded to two places. A
                                ' mean flow of 5,000,000 and a load of 250 give 20,000 × 0.00001 =
                                ' 0.2, stored as 0.20. A missing value or zero load leaves the
                                ' ratio Nothing, which also avoids dividing by zero.
                                If sftlExtensionData.AverageGrossUnitLoad_ IsNot Nothing AndAlso sftlExtensionData.AverageReferenceMethodFlow_ IsNot Nothing AndAlso sftlExtensionData.AverageGrossUnitLoad_ <> 0 Then
                                    sftlExtensionData.ReferenceFlowLoadRatio_ = Math.Round(sftlExtensionData.AverageReferenceMethodFlow_.Value / sftlExtensionData.AverageGrossUnitLoad_.Value * 0.00001D, 2)
                                Else
                                    sftlExtensionData.ReferenceFlowLoadRatio_ = Nothing
                                End If

                                ' Heat input rate and gross heat rate are left empty for the user
                                ' to fill in.
                                sftlExtensionData.AverageHourlyHeatInputRate_ = Nothing
                                sftlExtensionData.ReferenceGrossHeatRate_ = Nothing

                                ' A unit-stack-pipe ID that IsMultipleStackID accepts sets the
                                ' separate reference indicator to TRUE; any other ID sets it to
                                ' FALSE.
                                If UnitStackPipeIDFunctions.IsMultipleStackID(newSFTLReference.USPID) Then
                                    sftlExtensionData.CalcSeparateReferenceIndicator = XmlQACert.IndicatorType.TRUE
                                Else
                                    sftlExtensionData.CalcSeparateReferenceIndicator = XmlQACert.IndicatorType.FALSE
                                End If
                                newSFTLReference.Items.Add(sftlExtensionData)

                                ' The tag bundles the new summary with its source RATA, flow
                                ' system and unit, so the grid, RATA view and conflict check can
                                ' all reach them.
                                Dim tagData As New QAUI_SFRef_RowTagData
                                tagData.FlowSystem = sysData
                                tagData.RATA = tsRataToUse
                                tagData.ReferenceSummary = newSFTLReference
                                tagData.UnitStack = creatingSFTLArgs.UnitStack
                                ratasFound.Add(tagData)
                            End If
                        Next

                        ' An empty ratasFound still counts as success; the completion handler then
                        ' tells the user that no usable RATA was found.
                        sftlRefCreate.ReferenceData = ratasFound
                        sftlRefCreate.ErrorType = BGW_CreateSFTLRefResults.SFTLRefCreateErrorType.None
                        e.Result = sftlRefCreate
                    End If

                    ' Also reached after the missing-summary error above, so that error is handed
                    ' to the completion handler too.
                    e.Result = sftlRefCreate
                Else
                    e.Result = Nothing
                End If
            Else
                e.Result = sftlRefCreate
            End If
        End Sub


        ''' <summary>
        ''' Runs on the UI thread as each worker finishes, and ignores workers no longer tracked. It
        ''' reports errors in a message box, appends the created references to msradReportRefs and
        ''' caches the history on success. It then detaches the worker, restores the toolbar, and
        ''' clears and reloads the grid so the new rows show, with the last one selected.
        ''' </summary>
        Private Sub BGW_CreateSFTLRefComplete(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            ' An exception in DoWork appears as e.Error; the result is then treated as missing and
            ' the general failure message is shown.
            Dim createRefResults As BGW_CreateSFTLRefResults = If(e.Error Is Nothing, TryCast(e.Result, BGW_CreateSFTLRefResults), Nothing)
            Dim bgwWorker As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)

            If mBackGroundWorkers.Contains(bgwWorker) Then
                If createRefResults Is Nothing Then
                    MsgBox("Unable to create Stack Flow-to-Load reference.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                Else
                    If createRefResults.ErrorType <> BGW_CreateSFTLRefResults.SFTLRefCreateErrorType.None Then
                        Select Case createRefResults.ErrorType
                            Case BGW_CreateSFTLRefResults.SFTLRefCreateErrorType.HistoryParseError
                                MsgBox("Unable to create Stack Flow-to-Load reference, error in parsing official data folder.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                            Case BGW_CreateSFTLRefResults.SFTLRefCreateErrorType.RATADeterminationError
                                MsgBox("No RATA data found in offical data folder.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                        End Select
                    Else
                        If createRefResults.ReferenceData Is Nothing OrElse createRefResults.ReferenceData.Count = 0 Then
                            MsgBox("No normal load RATA data found for reference data.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                        Else
                            'add the rata data to the list of new ones
                            For Each tagData As QAUI_SFRef_RowTagData In createRefResults.ReferenceData
                                msradReportRefs.Add(tagData)
                            Next
                        End If
                        ' Cached only when ErrorType is None, including an empty result, so the
                        ' next create reuses the parsed folder.
                        mHistory = createRefResults.History
                    End If
                End If

                ' The worker is detached and removed from the tracked list, so it cannot raise
                ' into this editor again.
                If bgwWorker IsNot Nothing Then
                    RemoveHandler bgwWorker.DoWork, AddressOf BGW_CreateSFTLRefMain
                    RemoveHandler bgwWorker.RunWorkerCompleted, AddressOf BGW_CreateSFTLRefComplete
                    RemoveHandler bgwWorker.ProgressChanged, AddressOf BGW_CreateSFTLRefProgress
                    mBackGroundWorkers.Remove(bgwWorker)
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0147", "Lost reference to background worker, this should not happen!")
                End If

                Me.tspbReferences.Visible = False
                tsbDelete.Enabled = True
                tsbCreate.Enabled = True
                tsbRATA.Enabled = True
                tsbEvaluate.Enabled = True
                tsbPrevious.Enabled = True
                tsbNext.Enabled = True

                'we reload the data
                Me.xgcReferences.DataRows.Clear()
                ' LoadTestGrid only appends rows, so the grid is cleared just before it.
                LoadTestGrid()

                Me.Cursor = Cursors.Default
            End If
        End Sub

        ''' <summary>
        ''' Runs on the UI thread; the only progress reported comes from parsing the history folder.
        ''' </summary>
        Private Sub BGW_CreateSFTLRefProgress(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
            Me.tspbReferences.Value = e.ProgressPercentage
        End Sub

        ''' <summary>
        ''' Picks between the first RATA that the history folder returns for this ORIS, unit and
        ''' system up to the quarter's last date time, and the last matching RATA in the session
        ''' list. The session RATA wins only if it has an end date and there is no history RATA, or
        ''' the history RATA's end date is set and not later. A history RATA without an end date is
        ''' kept over any session RATA.
        ''' </summary>
        Private Function FindRATAToUse(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal MID As String, ByVal inputs As EmissionsMain.InputOptions, ByVal hf As OfficialData.HistoryFolder, ByVal ratas As List(Of TestSummaryData)) As TestSummaryData
            Dim tsToUse As TestSummaryData = Nothing
            Dim tsHistoryData As TestSummaryData = Nothing
            Dim tsCurrentData As TestSummaryData = Nothing
            Dim tsInSession As IList(Of TestSummaryData) = Nothing

            'get RATA tests from the History 
            If hf IsNot Nothing Then
                ' All versions are requested, and the first value of the sorted list becomes the
                ' history candidate.
                tsInSession = hf.QACertFiles.GetTestSummarySortedList(mp.ORISCode_, usp.ID_, MID, "", XmlQACert.TestTypeCodeType.RATA, inputs.LastDateTimeInQuarter, OfficialData.HistoryQACertFileCollection.QATestReturnOptions.AllVersions).Values
            End If

            If ratas IsNot Nothing Then
                ' The loop keeps overwriting, so with several matches the last one in the list is
                ' the candidate.
                For Each ts As TestSummaryData In ratas
                    If ts.TestTypeCode = XmlQACert.TestTypeCodeType.RATA AndAlso ts.MonitoringSystemID = MID AndAlso ts.USPID = usp.ID_ Then
                        tsCurrentData = ts
                    End If
                Next
            End If

            If tsInSession IsNot Nothing AndAlso tsInSession.Count > 0 Then
                tsHistoryData = tsInSession(0)
            End If

            tsToUse = tsHistoryData
            If tsCurrentData IsNot Nothing Then
                If tsCurrentData.EndDateTime_.HasValue Then
                    ' Example: a history RATA ending in quarter 2 and a session RATA ending in
                    ' quarter 3 give the session RATA; equal end dates also give the session RATA.
                    If tsHistoryData Is Nothing OrElse (tsHistoryData.EndDateTime_.HasValue AndAlso tsCurrentData.EndDateTime_.Value >= tsHistoryData.EndDateTime_.Value) Then
                        tsToUse = tsCurrentData
                    End If
                End If
            End If

            Return tsToUse
        End Function

#End Region

        ''' <summary>
        ''' Checking switches the grid to conflict mode for the selected reference once the
        ''' reference editor validates. Unchecking restores the reference list, reselects the
        ''' evaluated reference and brings back navigation, create and delete.
        ''' </summary>
        Private Sub tsbEvaluate_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbEvaluate.CheckStateChanged
            If tsbEvaluate.CheckState = CheckState.Checked Then
                mReferenceToCheck = Nothing
                ' When validation fails, unchecking here raises this handler again, which runs the
                ' unchecked branch and rebuilds the reference list.
                If Not Me.SftlReference1.ValidateChildren Then
                    tsbEvaluate.Checked = False
                    Exit Sub
                Else
                    tsbNext.Enabled = False
                    tsbPrevious.Enabled = False
                    tsbRATA.CheckState = CheckState.Unchecked
                    tsbRATA.Enabled = False

                    ToolStripSeparator2.Visible = False
                    ToolStripSeparator3.Visible = False
                    tsbNext.Visible = False
                    tsbPrevious.Visible = False
                    tsbCreate.Visible = False
                    tsbDelete.Visible = False

                    Me.tslReferences.Text = "Evaluation"

                    ' Captured before the grid is rebuilt, since rebuilding removes every row
                    ' together with its tag.
                    mReferenceToCheck = TryCast(Me.xgcReferences.SelectedRows(0).Tag, QAUI_SFRef_RowTagData)

                    InitializeFFTLRefGrid(GridDisplay.STFLREFConflict)

                    LoadConflictGrid()

                End If
            Else
                ' Rebuilding columns and rows loses the old selection, so the loop below looks for
                ' the evaluated reference by object identity and makes its row selected and
                ' current.
                InitializeFFTLRefGrid(GridDisplay.SFTLRef)
                LoadTestGrid()
                'make sure no rows are selected
                While Me.xgcReferences.SelectedRows.Count > 0
                    Me.xgcReferences.SelectedRows(0).IsSelected = False
                End While
                If mReferenceToCheck IsNot Nothing Then
                    Dim datrow As Xceed.Grid.Row
                    Dim ifound As Boolean
                    Dim i As Integer
                    ifound = False
                    i = 0
                    While Not ifound OrElse i >= Me.xgcReferences.DataRows.Count
                        datrow = Me.xgcReferences.DataRows(i)
                        If TryCast(Me.xgcReferences.DataRows(i).Tag, QAUI_SFRef_RowTagData) Is mReferenceToCheck Then
                            ifound = True

                            If datrow.CanBeSelected Then
                                datrow.IsSelected = True
                            End If

                            If datrow.CanBeCurrent Then
                                Me.xgcReferences.CurrentRow = datrow
                            End If
                            datrow.BringIntoView()
                        Else
                            i += 1
                        End If
                    End While
                End If
                tsbNext.Enabled = True
                tsbPrevious.Enabled = True
                tsbRATA.Enabled = True

                ToolStripSeparator2.Visible = True
                ToolStripSeparator3.Visible = True
                tsbNext.Visible = True
                tsbPrevious.Visible = True
                tsbCreate.Visible = True
                tsbDelete.Visible = True

                Me.tslReferences.Text = "Flow References"
            End If


        End Sub

        ''' <summary>
        ''' Swaps the reference editor for the read-only RATA editor and disables the other actions
        ''' while it shows; the chosen row's RATA was already loaded into Rata1 by the selection
        ''' handler.
        ''' </summary>
        Private Sub tsbRATA_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbRATA.CheckStateChanged
            If tsbRATA.CheckState = CheckState.Checked Then
                tsbNext.Enabled = False
                tsbPrevious.Enabled = False
                tsbCreate.Enabled = False
                tsbDelete.Enabled = False
                tsbEvaluate.CheckState = CheckState.Unchecked
                tsbEvaluate.Enabled = False
                SftlReference1.Visible = False
                Rata1.Visible = True
            Else
                tsbNext.Enabled = True
                tsbPrevious.Enabled = True
                tsbCreate.Enabled = True
                tsbDelete.Enabled = True
                tsbEvaluate.Enabled = True
                SftlReference1.Visible = True
                Rata1.Visible = False
            End If

        End Sub

        ''' <summary>
        ''' In list mode, copies the edited test number and system ID back into the current row,
        ''' since the grid cells only hold copies. In evaluation mode, re-runs the conflict check so
        ''' the list follows each edit.
        ''' </summary>
        Private Sub SftlReference1_DataEdited(ByVal sender As Object, ByVal e As System.EventArgs) Handles SftlReference1.DataEdited
            If tsbEvaluate.CheckState <> CheckState.Checked Then
                Dim currdatrow As Xceed.Grid.DataRow = TryCast(Me.xgcReferences.CurrentRow, Xceed.Grid.DataRow)
                Dim currTestData As QAUI_SFRef_RowTagData = TryCast(currdatrow.Tag, QAUI_SFRef_RowTagData)
                If currTestData IsNot Nothing Then
                    Dim refSummary As TestSummaryData = currTestData.ReferenceSummary
                    If refSummary IsNot Nothing Then
                        currdatrow.Cells(MCONST_XGCFIELD_TESTID).Value = refSummary.TestNumber
                        currdatrow.Cells(MCONST_XGCFIELD_MID).Value = refSummary.MonitoringSystemID
                    End If
                End If
            Else
                If mReferenceToCheck IsNot Nothing Then
                    ' LoadConflictGrid only appends, so the old conflict rows are removed first.
                    Me.xgcReferences.DataRows.Clear()
                    LoadConflictGrid()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Puts the first selected row's reference and RATA into both editors. It does nothing in
        ''' evaluation mode, where rows show conflict text, and a selection cleared to zero rows
        ''' leaves the editors unchanged.
        ''' </summary>
        Private Sub xgcReferences_SelectedRowsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles xgcReferences.SelectedRowsChanged
            If tsbEvaluate.CheckState <> CheckState.Checked Then
                If Me.xgcReferences.SelectedRows.Count > 0 Then
                    Dim tagData As QAUI_SFRef_RowTagData
                    tagData = TryCast(Me.xgcReferences.SelectedRows(0).Tag, QAUI_SFRef_RowTagData)
                    If tagData IsNot Nothing Then
                        SftlReference1.QATestSummaryData = tagData.ReferenceSummary
                        Rata1.QATestSummaryData = tagData.RATA
                        tsbRATA.Enabled = tagData.RATA IsNot Nothing
                    Else
                        SftlReference1.QATestSummaryData = Nothing
                        Rata1.QATestSummaryData = Nothing
                        tsbEvaluate.Enabled = False
                        tsbRATA.Enabled = False
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Moves the selection and the current row down by one, but only after the reference editor
        ''' validates, so invalid edits keep the user on the row; on the last row it does nothing.
        ''' </summary>
        Private Sub tsbNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbNext.Click
            Dim currdatrow As Xceed.Grid.DataRow
            currdatrow = TryCast(Me.xgcReferences.CurrentRow, Xceed.Grid.DataRow)
            If currdatrow IsNot Nothing Then
                'check for validity of data
                If Me.SftlReference1.ValidateChildren Then
                    Dim idatrow As Integer
                    idatrow = Me.xgcReferences.DataRows.IndexOf(currdatrow)
                    If idatrow < Me.xgcReferences.DataRows.Count - 1 Then
                        'make the current row not selected because the selected row
                        'actually gets data while the current just tracks it.
                        currdatrow.IsSelected = False
                        currdatrow = Me.xgcReferences.DataRows(idatrow + 1)
                        If currdatrow.CanBeSelected Then
                            currdatrow.IsSelected = True
                        End If
                        If currdatrow.CanBeCurrent Then
                            Me.xgcReferences.CurrentRow = currdatrow
                        End If
                        currdatrow.BringIntoView()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Moves the selection and the current row up by one after validation; on the first row it
        ''' does nothing.
        ''' </summary>
        Private Sub tsbPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbPrevious.Click
            Dim currdatrow As Xceed.Grid.DataRow
            currdatrow = TryCast(Me.xgcReferences.CurrentRow, Xceed.Grid.DataRow)
            If currdatrow IsNot Nothing Then
                'check for validity of data
                If Me.SftlReference1.ValidateChildren Then
                    Dim idatrow As Integer
                    idatrow = Me.xgcReferences.DataRows.IndexOf(currdatrow)
                    'do we need to go backward ?
                    If idatrow > 0 Then
                        'make the current row not selected because the selected row
                        'actually gets data while the current just tracks it.
                        currdatrow.IsSelected = False
                        currdatrow = Me.xgcReferences.DataRows(idatrow - 1)
                        If currdatrow.CanBeSelected Then
                            currdatrow.IsSelected = True
                        End If
                        If currdatrow.CanBeCurrent Then
                            Me.xgcReferences.CurrentRow = currdatrow
                        End If
                        currdatrow.BringIntoView()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Removes the current row's reference from the list that holds it and deletes the row,
        ''' then selects the row that moved into the deleted index, or the last row. Example:
        ''' deleting index 1 of 4 leaves 3 rows and selects index 1, which was index 2; deleting
        ''' index 2 or 3 of 4 selects index 2, the last row.
        ''' </summary>
        Private Sub tsbDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDelete.Click
            Dim currdatrow As Xceed.Grid.DataRow = TryCast(Me.xgcReferences.CurrentRow, Xceed.Grid.DataRow)
            If currdatrow IsNot Nothing Then
                Dim idatrow As Integer = Me.xgcReferences.DataRows.IndexOf(currdatrow)
                Dim theRef As QAUI_SFRef_RowTagData = TryCast(currdatrow.Tag, QAUI_SFRef_RowTagData)
                ' Every list is checked, so the reference is removed wherever it sits.
                If Me.msradImportedRefs.Contains(theRef) Then
                    Me.msradImportedRefs.Remove(theRef)
                End If

                If Me.msradCreatedRefs.Contains(theRef) Then
                    Me.msradCreatedRefs.Remove(theRef)
                End If

                If Me.msradReportRefs.Contains(theRef) Then
                    Me.msradReportRefs.Remove(theRef)
                End If

                'delete the row
                Me.xgcReferences.DataRows.Remove(currdatrow)

                ' An empty grid goes back through LoadTestGrid, which shows the no-references
                ' header and disables delete, evaluate and RATA.
                If Me.xgcReferences.DataRows.Count = 0 Then
                    Me.LoadTestGrid()
                    'we exit the sub
                    Exit Sub
                End If

                'now move to a new row
                'if there is a row that has an index higher than the deleted one
                'select it
                If idatrow < Me.xgcReferences.DataRows.Count - 1 Then
                    currdatrow = Me.xgcReferences.DataRows(idatrow)
                    If currdatrow.CanBeSelected Then
                        currdatrow.IsSelected = True
                    End If
                    If currdatrow.CanBeCurrent Then
                        Me.xgcReferences.CurrentRow = currdatrow
                    End If
                    currdatrow.BringIntoView()
                Else
                    'we can still be lower, but cannot be higher
                    'make the bottom most one selected
                    currdatrow = Me.xgcReferences.DataRows(Me.xgcReferences.DataRows.Count - 1)
                    If currdatrow.CanBeSelected Then
                        currdatrow.IsSelected = True
                    End If
                    If currdatrow.CanBeCurrent Then
                        Me.xgcReferences.CurrentRow = currdatrow
                    End If
                    currdatrow.BringIntoView()
                End If
            End If
        End Sub

#Region "Local Classes"

        ''' <summary>
        ''' Row tag that ties one reference test to its source RATA, flow system and unit. Grid
        ''' rows, the three lists and QATests share the same instances, which is why Contains and Is
        ''' comparisons find them.
        ''' </summary>
        Friend Class QAUI_SFRef_RowTagData
            Friend UnitStack As IUnitStackPipe
            Friend FlowSystem As MonitoringSystemData
            Friend ReferenceSummary As TestSummaryData
            Friend RATA As TestSummaryData

            Public Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' Argument snapshot passed to RunWorkerAsync, so the worker reads its inputs from here
        ''' rather than from the editor's fields.
        ''' </summary>
        Friend Class BGW_CreateSFTLRefArgs
            Friend MonitoringPlan As MonitoringPlan
            Friend UnitStack As IUnitStackPipe
            Friend MonitorID As String
            Friend EmissionMainOptions As InputOptions
            Friend RATAs As List(Of TestSummaryData)
            Friend History As HistoryFolder

            Friend Sub New()
            End Sub
            Friend Sub New(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, _
                           ByVal us As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe, _
                           ByVal MID As String,
                           ByVal inputs As EmissionsMain.InputOptions, _
                           ByVal ratalist As List(Of TestSummaryData), _
                           ByVal hf As OfficialData.HistoryFolder)
                MonitoringPlan = mp
                UnitStack = us
                MonitorID = MID
                EmissionMainOptions = inputs
                RATAs = ratalist
                History = hf
            End Sub
        End Class

        ''' <summary>
        ''' Worker output read by BGW_CreateSFTLRefComplete: the kind of error, the created
        ''' references and the history folder used, which is cached on success.
        ''' </summary>
        Friend Class BGW_CreateSFTLRefResults
            Friend ErrorType As SFTLRefCreateErrorType = SFTLRefCreateErrorType.None
            Friend ReferenceData As List(Of QAUI_SFRef_RowTagData)
            Friend History As HistoryFolder

            ''' <summary>
            ''' Failed marks missing worker arguments; HistoryParseError and RATADeterminationError
            ''' each have their own message box.
            ''' </summary>
            Friend Enum SFTLRefCreateErrorType
                None
                HistoryParseError
                RATADeterminationError
                Failed
            End Enum
        End Class
#End Region

    End Class

End Namespace
