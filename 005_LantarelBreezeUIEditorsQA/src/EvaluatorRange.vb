' Windows Forms control that measures how hourly values from a history folder fall across the
' instrument range of each monitoring span in a monitoring plan. It lists one row per evaluation
' in an Xceed grid and exports the selected row as text or PDF. Setup stores the plan, quarter and
' folder and resets state; clicking Load starts a BackgroundWorker whose DoWork parses the history
' folder, picks the spans in effect at the end of the quarter and asks MonitoringPlanEvaluations
' for range counts. The completion handler copies valid results into mevaldRanges, and
' LoadEvaluationGrid rebuilds the rows from that list, selecting the last row so RangeEvaluation1
' shows its display data. Save runs a second worker that writes the selected row's tag through
' WriteEvaluation or GetPDFDocument. Running workers are tracked in mBackGroundWorkers, and
' completion handlers act on results only while their worker is still listed, so a later Setup
' discards earlier work.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class EvaluatorRange

    ''' <summary>
    ''' Column keys: the same strings name the grid columns in InitializeEvaluationGrid and address
    ''' each row's cells in LoadEvaluationGrid, so changing a value changes both places at once. The
    ''' Component key is also used as that column's title.
    ''' </summary>
    Private Const MCONST_XCGFIELD_USPID As String = "USPID"
    Private Const MCONST_XCGFIELD_COMPONENT As String = "Component"
    Private Const MCONST_XCGFIELD_START As String = "StartDate"
    Private Const MCONST_XCGFIELD_END As String = "EndDate"
    ''' <summary>
    ''' One placeholder row instance, shared by every reload. LoadEvaluationGrid adds it to the
    ''' header rows when no evaluation row was produced, and the HeaderRows.Clear at the start of
    ''' the next reload removes it again, so it is never shown twice.
    ''' </summary>
    Private MCONST_XCGROW_NOEVALUATIONS As New Xceed.Grid.TextRow("No Range Evaluations")

    ''' <summary>
    ''' Setup captures these inputs, and each load worker receives them through
    ''' BGW_CreateRangeEvaluationsArgs. The save dialog also starts in the parent folder of
    ''' mHistoryFolder.
    ''' </summary>
    Private mmpMonPlan As MonitoringPlan
    Private mSelectedQuarterStart As DateTime
    Private mHistoryFolder As String
    ''' <summary>
    ''' The evaluations behind the grid rows, touched only on the UI thread.
    ''' BGW_CreateRangeEvaluationComplete fills it, and Setup and tsbLoad_Click clear it before each
    ''' reload. An entry without span or count data is never added here.
    ''' </summary>
    Private mevaldRanges As New System.Collections.Generic.List(Of Range_Eval_RowTagData)
    ''' <summary>
    ''' Workers whose results are still wanted. Load and save workers are added when they start and
    ''' removed by their own completion handler or by Setup. A completion handler that no longer
    ''' finds its worker here skips all result handling.
    ''' </summary>
    Private mBackGroundWorkers As New System.Collections.Generic.List(Of System.ComponentModel.BackgroundWorker)
    ' Each worker thread holds its own value, so concurrent loads do not share it.
    <ThreadStatic()> Private Shared mProgressPassing As ProgressReportingDelegate

    ''' <summary>
    ''' Docking and toolbar setup run after InitializeComponent because they change controls it
    ''' creates. The progress bar starts hidden and is shown only while a load worker runs.
    ''' </summary>
    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.xcgRangeEvaluations.Dock = DockStyle.Fill
        Me.fraRangeEvaluationDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        InitializeToolStripItems()
        InitializeEvaluationGrid()
    End Sub

    Private Sub InitializeToolStripItems()
        Me.tspbProgress.Visible = False
    End Sub

    ''' <summary>
    ''' Builds the column layout once. Clear drops any existing columns and rows, then four
    ''' read-only columns are added under a fixed column manager header. Selection is limited to one
    ''' row, so SelectedRows().Item(0) in the selection and save handlers is the single chosen row
    ''' whenever any row is selected.
    ''' </summary>
    Private Sub InitializeEvaluationGrid()
        Dim xcgcolevaldata As Xceed.Grid.Column
        Dim xcgrowMain As Xceed.Grid.ColumnManagerRow

        'set up main evaluation grid
        Me.xcgRangeEvaluations.Clear()
        Me.xcgRangeEvaluations.AllowCellNavigation = False
        Me.xcgRangeEvaluations.SelectionMode = SelectionMode.One
        Me.xcgRangeEvaluations.Trimming = StringTrimming.EllipsisCharacter
        Me.xcgRangeEvaluations.ScrollBars = Xceed.Grid.GridScrollBars.None


        'set up the column manager row
        xcgrowMain = New Xceed.Grid.ColumnManagerRow
        xcgrowMain.AllowCellNavigation = True
        xcgrowMain.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
        xcgrowMain.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

        ' Add columns to the grid.
        Me.xcgRangeEvaluations.FixedHeaderRows.Add(xcgrowMain)

        'USPID
        xcgcolevaldata = New Xceed.Grid.Column(MCONST_XCGFIELD_USPID)
        xcgcolevaldata.Title = "Location ID"
        xcgcolevaldata.ReadOnly = True
        xcgcolevaldata.Width = 90
        Me.xcgRangeEvaluations.Columns.Add(xcgcolevaldata)

        'Component
        xcgcolevaldata = New Xceed.Grid.Column(MCONST_XCGFIELD_COMPONENT)
        xcgcolevaldata.Title = MCONST_XCGFIELD_COMPONENT
        xcgcolevaldata.ReadOnly = True
        xcgcolevaldata.Width = 90
        Me.xcgRangeEvaluations.Columns.Add(xcgcolevaldata)

        'evaluation history start
        xcgcolevaldata = New Xceed.Grid.Column(MCONST_XCGFIELD_START, GetType(System.DateTime))
        ' The format prints the hour followed by a literal ":00", so history times show only to
        ' the hour. The PDF title uses the same pattern.
        xcgcolevaldata.FormatSpecifier = "yyyy/MM/dd HH:00"
        xcgcolevaldata.Title = "History Data Start"
        xcgcolevaldata.ReadOnly = True
        xcgcolevaldata.Width = 120
        Me.xcgRangeEvaluations.Columns.Add(xcgcolevaldata)

        'evaluation history end
        xcgcolevaldata = New Xceed.Grid.Column(MCONST_XCGFIELD_END, GetType(System.DateTime))
        xcgcolevaldata.FormatSpecifier = "yyyy/MM/dd HH:00"
        xcgcolevaldata.Title = "History Data End"
        xcgcolevaldata.ReadOnly = True
        xcgcolevaldata.Width = 120
        Me.xcgRangeEvaluations.Columns.Add(xcgcolevaldata)


    End Sub

    ''' <summary>
    ''' Called by the host to point the control at a monitoring plan, the first date of a quarter
    ''' and a history folder. It does not start a load: it discards any running work, stores the
    ''' inputs and empties the grid, so the user has to press Load to get results for the new
    ''' inputs.
    ''' </summary>
    Public Sub Setup(mpMonPlan As MonitoringPlan, firstDateInQuarter As DateTime, historyFolder As String)
        Dim bgw As System.ComponentModel.BackgroundWorker

        ' Removing the handlers detaches the control from workers that already started, so their
        ' progress and completion events no longer reach the grid. A DoWork call that is already
        ' running is not interrupted by this; it finishes and its result goes unused. Dropping the
        ' worker from the list also makes any later Contains test fail.
        If mBackGroundWorkers.Count > 0 Then
            'someone else has already requested a load, terminate all background workers

            While (mBackGroundWorkers.Count > 0)
                bgw = mBackGroundWorkers.Item(0)
                'stop the appropriate method
                RemoveHandler bgw.RunWorkerCompleted, AddressOf BGW_CreateRangeEvaluationComplete
                RemoveHandler bgw.ProgressChanged, AddressOf BGW_CreateRangeEvaluationProgress
                RemoveHandler bgw.DoWork, AddressOf BGW_CreateRangeEvaluationMain
                RemoveHandler bgw.RunWorkerCompleted, AddressOf BGW_WriteEvaluationComplete
                RemoveHandler bgw.DoWork, AddressOf BGW_WriteEvaluationMain

                mBackGroundWorkers.Remove(bgw)
                bgw.Dispose()
                bgw = Nothing
            End While

            ' This repeats the cleanup done at the end of BGW_CreateRangeEvaluationComplete, which
            ' no longer runs for a discarded worker. Without it, the toolbar and cursor would stay
            ' in the busy state that tsbLoad_Click set.
            Me.tsbLoad.Enabled = True
            Me.tsbNext.Enabled = True
            Me.tsbPrevious.Enabled = True
            Me.tspbProgress.Visible = False

            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If

        Me.mmpMonPlan = mpMonPlan
        Me.mSelectedQuarterStart = firstDateInQuarter
        Me.mHistoryFolder = historyFolder
        ' With no plan, the control is disabled and the evaluation display is cleared, so Load
        ' cannot be pressed with a null plan. The early exit leaves mevaldRanges and the grid rows
        ' as they were.
        If Me.mmpMonPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0062", "Cannot load range evaluator, Monitoring Plan is not supplied.")
            Me.RangeEvaluation1.RangeEvaluationData = Nothing
            Me.Enabled = False
            Exit Sub
        End If
        Me.Enabled = True

        ' Clearing the list before LoadEvaluationGrid leaves only the placeholder row in the grid.
        ' Save stays disabled until SelectedRowsChanged finds a selected row that carries a tag.
        Me.mevaldRanges.Clear()
        Me.RangeEvaluation1.RangeEvaluationData = Nothing

        Me.xcgRangeEvaluations.DataRows.Clear()
        LoadEvaluationGrid()
        tsbSave.Enabled = False
    End Sub

    ''' <summary>
    ''' Rebuilds every grid row from mevaldRanges, in list order. Each row is tagged with its
    ''' Range_Eval_RowTagData so that selection, navigation and save can recover the evaluation. The
    ''' last row becomes current and selected, and RangeEvaluation1 is set from its display data;
    ''' with no rows, the placeholder is shown and the display is cleared.
    ''' </summary>
    Private Sub LoadEvaluationGrid()
        Dim xrwrowMain As Xceed.Grid.DataRow
        Dim counter As Integer = 0
        Dim oVEtagData_FromSelection As Range_Eval_RowTagData
        Dim span_string As String

        'remove existing rows
        Me.xcgRangeEvaluations.HeaderRows.Clear()
        Me.xcgRangeEvaluations.DataRows.Clear()

        If Not Me.mevaldRanges Is Nothing Then
            For Each evaldtagData As Range_Eval_RowTagData In Me.mevaldRanges

                ' A row needs the location, the span and the range counts. An entry missing any of
                ' them is skipped and not counted in counter, so a list made only of such entries
                ' still shows the placeholder row.
                If Not (evaldtagData.USP Is Nothing _
                        OrElse evaldtagData.ExistingMonitorSpanData Is Nothing _
                        OrElse evaldtagData.RangeLevelCountData Is Nothing) Then

                    xrwrowMain = Me.xcgRangeEvaluations.DataRows.AddNew
                    xrwrowMain.Tag = evaldtagData

                    xrwrowMain.Cells(MCONST_XCGFIELD_USPID).Value = evaldtagData.USP.ID_()
                    ' The component text starts with the component type code. When the span has a
                    ' scale, "/" and the scale name from FirstEnumName follow. " Wet" or " Dry" is
                    ' added only for the O2 rows that BGW_CreateRangeEvaluationMain split by
                    ' moisture basis. For example, an O2 span without a scale whose basis is BOTH
                    ' yields two rows, "O2 Wet" followed by "O2 Dry".
                    span_string = evaldtagData.ExistingMonitorSpanData.ComponentTypeCode.ToString()
                    If Not evaldtagData.ExistingMonitorSpanData.SpanScaleCode = Lantarel.Breeze.XmlQACert.SpanScaleCodeType._NONE Then
                        span_string &= "/" & FirstEnumName(evaldtagData.ExistingMonitorSpanData.SpanScaleCode)
                    End If
                    If evaldtagData.MoistureBasisIsWet.HasValue Then
                        If evaldtagData.MoistureBasisIsWet.Value Then
                            span_string &= " Wet"
                        Else
                            span_string &= " Dry"
                        End If
                    End If
                    xrwrowMain.Cells(MCONST_XCGFIELD_COMPONENT).Value = span_string
                    xrwrowMain.Cells(MCONST_XCGFIELD_START).Value = _
                        evaldtagData.RangeLevelCountData.HistoryStartTime
                    xrwrowMain.Cells(MCONST_XCGFIELD_END).Value = _
                        evaldtagData.RangeLevelCountData.HistoryEndTime

                    ' Deselect each of the rows.
                    xrwrowMain.IsSelected = False

                    counter += 1
                    ' AddNew leaves the new row in edit mode; EndEdit commits it to the grid once
                    ' its tag and cells are set.
                    xrwrowMain.EndEdit()
                End If

            Next

        End If

        ' counter holds only the rows actually added, so the placeholder row and the selection
        ' logic below depend on rows shown, not on the length of mevaldRanges.
        If counter = 0 Then
            'no records
            Me.xcgRangeEvaluations.HeaderRows.Add(MCONST_XCGROW_NOEVALUATIONS)
            Me.RangeEvaluation1.RangeEvaluationData = Nothing
        Else
            ' Deselects every row except the last. With three rows the loop visits indexes 0 and
            ' 1; with one row the range 0 To -1 is empty and nothing runs.
            For index As Integer = 0 To Me.xcgRangeEvaluations.DataRows().Count - 2
                Me.xcgRangeEvaluations.DataRows().Item(index).IsSelected = False
            Next

            ' Make the last row current and selected.
            Me.xcgRangeEvaluations.CurrentRow = Me.xcgRangeEvaluations.DataRows().Item( _
                Me.xcgRangeEvaluations.DataRows().Count - 1)

            ' RangeEvaluation1 is set directly from the current row's tag below, so it shows the
            ' last evaluation whether or not that row could be selected.
            If Me.xcgRangeEvaluations.CurrentRow.CanBeSelected Then
                Me.xcgRangeEvaluations.CurrentRow.IsSelected = True
            End If

            oVEtagData_FromSelection = TryCast(Me.xcgRangeEvaluations.CurrentRow.Tag, Range_Eval_RowTagData)
            If Not oVEtagData_FromSelection Is Nothing Then
                Me.RangeEvaluation1.RangeEvaluationData = oVEtagData_FromSelection.RangeDisplayData
            Else
                Me.RangeEvaluation1.RangeEvaluationData = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts a fresh evaluation. The toolbar buttons stay disabled until
    ''' BGW_CreateRangeEvaluationComplete re-enables them, and the old results are cleared and the
    ''' grid reset to the placeholder before the worker starts. The worker joins mBackGroundWorkers
    ''' before it runs, so its completion is accepted. Cancellation is off, so only Setup can orphan
    ''' it.
    ''' </summary>
    Private Sub tsbLoad_Click(sender As Object, e As System.EventArgs) Handles tsbLoad.Click
        'load range evaluations

        Dim bgw As System.ComponentModel.BackgroundWorker
        Dim arg As BGW_CreateRangeEvaluationsArgs

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.tsbNext.Enabled = False
        Me.tsbPrevious.Enabled = False
        Me.tsbLoad.Enabled = False
        Me.tsbSave.Enabled = False

        Me.RangeEvaluation1.RangeEvaluationData = Nothing
        Me.mevaldRanges.Clear()
        LoadEvaluationGrid()

        bgw = New System.ComponentModel.BackgroundWorker()
        bgw.WorkerReportsProgress = True
        bgw.WorkerSupportsCancellation = False
        mBackGroundWorkers.Add(bgw)
        AddHandler bgw.DoWork, AddressOf BGW_CreateRangeEvaluationMain
        AddHandler bgw.RunWorkerCompleted, AddressOf BGW_CreateRangeEvaluationComplete
        AddHandler bgw.ProgressChanged, AddressOf BGW_CreateRangeEvaluationProgress

        ' The arguments are copied from the fields now, so the worker thread does not read the
        ' form's fields. A Setup call during the run changes the fields but not the inputs of this
        ' worker.
        arg = New BGW_CreateRangeEvaluationsArgs(mmpMonPlan, mHistoryFolder, mSelectedQuarterStart)

        Me.tspbProgress.Value = 0
        Me.tspbProgress.Visible = True

        bgw.RunWorkerAsync(arg)
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and does the whole evaluation: it parses the history files,
    ''' collects the spans in effect at the end of the quarter, then computes range counts for each
    ''' span. It touches no controls; progress goes out through ReportProgress and results through
    ''' e.Result. The result is Nothing on bad arguments or failed parsing, and otherwise a
    ''' BGW_CreateRangeEvaluationResults whose list may be empty.
    ''' </summary>
    Private Sub BGW_CreateRangeEvaluationMain(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        'Background thread for creating range evaluations grid
        Dim bgw As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
        Dim args As BGW_CreateRangeEvaluationsArgs = TryCast(e.Argument, BGW_CreateRangeEvaluationsArgs)
        Dim results As New BGW_CreateRangeEvaluationResults
        Dim dataloader As HistoryDataLoader = Nothing
        Dim loaded_history As Boolean = False
        Dim calcDate As DateTime
        Dim dtend As DateTime

        Dim actualmonspandata As IList(Of MonitoringSpanData)
        Dim mapspan2usp As Dictionary(Of MonitoringSpanData, IUnitStackPipe)
        Dim mapspan2usebasis As Dictionary(Of MonitoringSpanData, XmlMonPlan.BasisCodeType)
        Dim evaldData As Range_Eval_RowTagData

        Dim evaldRanges As List(Of Range_Eval_RowTagData)

        If bgw Is Nothing OrElse args Is Nothing OrElse args.MonitoringPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0063", "Invalid arguments used for create range evaluations.")
            e.Result = Nothing
            Exit Sub
        End If

        bgw.ReportProgress(0)

        dataloader = New HistoryDataLoader(args.HistoryFolderPath)
        Try
            ' The thread-static delegate lets HistoryFolderParseProgress, which receives only the
            ' folder event, forward progress to this worker. This works only because ParseFiles
            ' raises its progress events on this same thread. The Finally clears the delegate so
            ' the thread keeps no stale reference.
            mProgressPassing = AddressOf bgw.ReportProgress
            AddHandler dataloader.Folder.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress
            loaded_history = dataloader.Folder.ParseFiles
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0064", String.Format("Error in parsing history folder: {0}.", ex.Message))
            dataloader = Nothing
        Finally
            mProgressPassing = Nothing
            If Not dataloader Is Nothing Then
                RemoveHandler dataloader.Folder.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress
            End If
        End Try

        ' Both a False from ParseFiles and an exception end the run with a Nothing result, which
        ' the completion handler reports as "Unable to evaluate ranges."
        If loaded_history = False OrElse dataloader Is Nothing Then
            e.Result = Nothing
            Exit Sub
        End If

        ' calcDate is the reference time used to choose spans. It is obtained from the last
        ' date-time of the selected quarter through CalendarRoutines, and it also appears in the
        ' message raised when no span is found.
        calcDate = CalendarRoutines.CurrentIntegralTime(CalendarRoutines.GetLastDateTimeInQuarter(args.SelectedQuarterStart), 3600, False)
        ' dtend is one hour before the selected quarter starts, so the history window always ends
        ' at the last hour of the previous quarter and runs back to the start of continuous
        ' operation found below. Spans are picked by calcDate instead, which comes from the last
        ' date-time of the selected quarter. A span that begins inside the selected quarter is
        ' therefore picked, but it has no history before dtend.
        dtend = args.SelectedQuarterStart.AddHours(-1)
        ' The loop below fills these three collections together: each span added to
        ' actualmonspandata gets one entry in each dictionary, and the evaluation loop reads them
        ' back with Item on that basis. Dictionary.Add throws if the same span object is met
        ' twice.
        actualmonspandata = New List(Of MonitoringSpanData)
        mapspan2usp = New Dictionary(Of MonitoringSpanData, IUnitStackPipe)
        'The usebasis could be NONE, DRY, WET or BOTH
        'for nox and diluent usage could be (D or B for nox and (W or B for O2)) or (W or B for nox and (D or B for O2)) or (D or B for nox and D or B for O2)
        'for methane usage, it is assumed that only dry moisture is reported and allowed
        'For O2, usage could be (W and D), W only , D only or NONE
        mapspan2usebasis = New Dictionary(Of MonitoringSpanData, BasisCodeType)

        ' A span is chosen when its begin and end hours enclose calcDate and it has no
        ' DefaultHighRange value. Spans that carry a default high range are never evaluated.
        For Each usp As IUnitStackPipe In args.MonitoringPlan.UnitsStacksPipes_()
            For Each csp As MonitoringSpanData In usp.MonitoringSpanData()
                'check date
                If csp.BeginDateHour_() <= calcDate AndAlso csp.EndDateHour_() >= calcDate Then
                    'this span is effective at that date
                    'check to see if it has no override value
                    If Not csp.DefaultHighRange_().HasValue Then
                        actualmonspandata.Add(csp)
                        mapspan2usp.Add(csp, usp)
                        Select Case csp.ComponentTypeCode
                            Case Lantarel.Breeze.XmlMonPlan.SpanComponentTypeCodeType.O2
                                ' O2 basis. Without a usage record, the span is treated as dry
                                ' only. Otherwise the wet flag is set by moisture use or by any
                                ' wet heat input, NOx rate or CO2 use, and the dry flag likewise
                                ' by moisture use or the dry flags. For example, IsUsedForMoisture
                                ' True gives BOTH, only IsO2WetUsedForNOxRate True gives WET, and
                                ' no flags at all gives DRY through the final Else.
                                Dim o2usage As O2ConcUsage = usp.GetO2Usage_(calcDate)
                                Dim use_dry_basis As Boolean = True
                                Dim use_wet_basis As Boolean = False
                                If Not o2usage Is Nothing Then
                                    use_wet_basis = o2usage.IsUsedForMoisture OrElse o2usage.IsO2WetUsedForHeatInput OrElse o2usage.IsO2WetUsedForNOxRate OrElse o2usage.IsO2WetUsedForCO2Conc
                                    'assuming it is not possible for an O2 device not to be used for moisture determination
                                    use_dry_basis = o2usage.IsUsedForMoisture OrElse o2usage.IsO2DryUsedForHeatInput OrElse o2usage.IsO2DryUsedForNOxRate OrElse o2usage.IsO2DryUsedForCO2Conc
                                End If
                                If use_dry_basis AndAlso use_wet_basis Then
                                    mapspan2usebasis.Add(csp, XmlMonPlan.BasisCodeType.BOTH)
                                ElseIf use_wet_basis Then
                                    mapspan2usebasis.Add(csp, XmlMonPlan.BasisCodeType.WET)
                                Else
                                    mapspan2usebasis.Add(csp, XmlMonPlan.BasisCodeType.DRY)
                                End If
                            Case Else
                                ' Every non-O2 span is recorded as _NONE. This leaves
                                ' MoistureBasisIsWet as Nothing and adds no Wet/Dry suffix in the
                                ' grid or the reports.
                                mapspan2usebasis.Add(csp, Lantarel.Breeze.XmlMonPlan.BasisCodeType._NONE)
                        End Select
                    End If

                End If
            Next
        Next

        evaldRanges = New List(Of Range_Eval_RowTagData)
        evaldData = Nothing

        ' Create evaluations and add to grid
        If actualmonspandata.Count = 0 Then
            'no monitoring plan data for the selected quarter
            MessageRaising.RaiseMessage(SeverityLevel.Information, "BUIQA-0065", String.Format("Unable to find Monitoring Span Data for {0:yyyy-MM-dd HH:00}.", calcDate))
            ' An empty list that is not Nothing is returned here. The completion handler still
            ' treats it as a failure because its Count is 0.
            results.Evaluations = evaldRanges
            e.Result = results
            bgw.ReportProgress(100)
            Exit Sub
        Else
            'loop through all active monitoring spans
            For Each monspandata As MonitoringSpanData In actualmonspandata

                ' One entry is made per active span, and a BOTH-basis O2 span gets a second, wet
                ' entry below. MoistureBasisIsWet starts as Nothing; only the BOTH case sets it.
                evaldData = New Range_Eval_RowTagData
                evaldData.USP = mapspan2usp.Item(monspandata)
                evaldData.ExistingMonitorSpanData = monspandata
                evaldData.MoistureBasisIsWet = Nothing

                ' Get evaluation summary
                ' Find the start of continuous operation by walking back through preceding spans

                Dim earlierbegindate As DateTime = monspandata.BeginDateHour_()
                ' Walk back to find continuous operation. Look for a span of the same component
                ' type at this location that covers the hour just before earlierbegindate, move
                ' earlierbegindate to that span's begin, and repeat until no span covers the prior
                ' hour. Each step moves the date back at least one hour, so the walk ends. For
                ' example, if the current span begins at hour H and another span covering H-1
                ' began at B, the history window starts at B. Scale and default high range are not
                ' compared.
                Dim earlierSpan As Lantarel.Breeze.XmlMonPlan.MonitoringSpanData = Nothing

                For Each csp As Lantarel.Breeze.XmlMonPlan.MonitoringSpanData In evaldData.USP.MonitoringSpanData()
                    If csp.ComponentTypeCode = monspandata.ComponentTypeCode AndAlso csp.BeginDateHour_() <= earlierbegindate.AddHours(-1) _
                            AndAlso csp.EndDateHour_() >= earlierbegindate.AddHours(-1) Then
                        earlierSpan = csp
                        Exit For
                    End If
                Next

                Do While Not earlierSpan Is Nothing
                    ' Earlier span found
                    earlierbegindate = earlierSpan.BeginDateHour_()
                    earlierSpan = Nothing

                    ' This is the same test as the first search, now applied to the moved
                    ' earlierbegindate.
                    For Each csp As Lantarel.Breeze.XmlMonPlan.MonitoringSpanData In evaldData.USP.MonitoringSpanData()
                        If csp.ComponentTypeCode = monspandata.ComponentTypeCode AndAlso csp.BeginDateHour_() <= earlierbegindate.AddHours(-1) _
                                AndAlso csp.EndDateHour_() >= earlierbegindate.AddHours(-1) Then
                            earlierSpan = csp
                            Exit For
                        End If
                    Next
                Loop

                ' Counts are computed only when the continuous-operation start falls before dtend.
                ' Otherwise the entry keeps null counts, so LoadEvaluationGrid skips it and the
                ' completion handler reports an error.
                If earlierbegindate < dtend Then
                    Dim histParam As HistoryLoadableHourlyParameter
                    Dim mpcval As System.Nullable(Of Decimal) = monspandata.MPCValue_()
                    Dim mecval As System.Nullable(Of Decimal) = monspandata.MECValue_()
                    Dim transval As System.Nullable(Of Decimal) = monspandata.ScaleTransitionPoint_()
                    ' A missing full-scale range becomes 0 here. The flow case replaces it with
                    ' the flow full-scale range and puts the MPF value in mpcval, so
                    ' GetRangeIntervalCounts receives MPF in its MPC slot. The reports therefore
                    ' label OverMPCCount as "MPF" for flow spans.
                    Dim fsrnge As Decimal = monspandata.FullScaleRange_().GetValueOrDefault()
                    Dim uom As String = Nothing
                    ' The component type picks which hourly history parameter is counted and the
                    ' unit label. DILUENT and CO2 both read CO2_ValueWithMC. O2 reads the dry
                    ' parameter for DRY or BOTH and the wet parameter otherwise.
                    Select Case monspandata.ComponentTypeCode
                        Case XmlMonPlan.SpanComponentTypeCodeType.DILUENT
                            histParam = HistoryLoadableHourlyParameter.CO2_ValueWithMC
                            uom = "%"
                        Case XmlMonPlan.SpanComponentTypeCodeType.FLOW
                            histParam = HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC
                            fsrnge = monspandata.FlowFullScaleRange_().GetValueOrDefault()
                            uom = "scf/hr"
                            mpcval = monspandata.MPFValue_()
                        Case XmlMonPlan.SpanComponentTypeCodeType.SO2
                            histParam = HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC
                            uom = "ppm"
                        Case XmlMonPlan.SpanComponentTypeCodeType.CO2
                            histParam = HistoryLoadableHourlyParameter.CO2_ValueWithMC
                            uom = "ppm"
                        Case XmlMonPlan.SpanComponentTypeCodeType.O2
                            Select Case mapspan2usebasis.Item(monspandata)
                                Case XmlMonPlan.BasisCodeType.BOTH, XmlMonPlan.BasisCodeType.DRY
                                    histParam = HistoryLoadableHourlyParameter.O2Dry_ValueWithMC 'default of DRY
                                Case Else 'probably will be WET, but could be NONE if monitoring plan data is marked as nonsense
                                    histParam = HistoryLoadableHourlyParameter.O2Wet_ValueWithMC
                            End Select
                            uom = "%"
                    End Select
                    ' The counting window is bounded by dtend and earlierbegindate. Both are
                    ' passed to GetRangeIntervalCounts together with the span's MEC, MPC (or MPF),
                    ' scale transition and full-scale range.
                    evaldData.RangeLevelCountData = MonitoringPlanEvaluations.GetRangeIntervalCounts(args.MonitoringPlan.ORISCode_(), evaldData.USP.ID_, _
                        histParam, dataloader, _
                        mecval, mpcval, _
                        transval, fsrnge, _
                        dtend, earlierbegindate)
                    evaldData.RangeDisplayData = New RangeEvaluation.RangeEvaluationDisplayData(evaldData.RangeLevelCountData, uom, False)
                    ' For BOTH basis, the primary entry becomes the dry evaluation. A second
                    ' entry, with the same location, span and limits but counted from
                    ' O2Wet_ValueWithMC, is added to the list first. The list therefore holds the
                    ' wet entry before the dry one, and the grid shows them in that order.
                    If mapspan2usebasis.Item(monspandata) = XmlMonPlan.BasisCodeType.BOTH Then
                        evaldData.MoistureBasisIsWet = False
                        Dim evaldData2 As New Range_Eval_RowTagData
                        evaldData2.USP = evaldData.USP
                        evaldData2.ExistingMonitorSpanData = evaldData.ExistingMonitorSpanData
                        evaldData2.MoistureBasisIsWet = True
                        evaldData2.RangeLevelCountData = MonitoringPlanEvaluations.GetRangeIntervalCounts(args.MonitoringPlan.ORISCode_(), evaldData2.USP.ID_, _
                            HistoryLoadableHourlyParameter.O2Wet_ValueWithMC, dataloader, _
                             mecval, mpcval, _
                            transval, fsrnge, _
                            dtend, earlierbegindate)
                        evaldData2.RangeDisplayData = New RangeEvaluation.RangeEvaluationDisplayData(evaldData2.RangeLevelCountData, uom, False)
                        evaldRanges.Add(evaldData2)
                    End If

                Else
                    ' The entry is still added to the list with these null fields.
                    ' BGW_CreateRangeEvaluationComplete then drops it and shows its error box.
                    evaldData.RangeLevelCountData = Nothing
                    evaldData.RangeDisplayData = Nothing
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0066", String.Format("The historical retrieval end date {0:yyyy-MM-dd HH:00} for analyzer data is prior to the effective start of {1:yyyy-MM-dd HH:00} of the monitoring span data for '{2}'.", dtend, earlierbegindate, evaldData.ExistingMonitorSpanData.ComponentTypeCode.ToString))
                End If

                evaldRanges.Add(evaldData)

            Next

        End If

        ' This final report covers the span evaluation stage, which reports no finer progress
        ' after parsing stops at 80.
        bgw.ReportProgress(100)
        results.Evaluations = evaldRanges
        e.Result = results
    End Sub

    ''' <summary>
    ''' BackgroundWorker raises ProgressChanged on the thread that started the worker, here the UI
    ''' thread, so the progress bar can be set directly.
    ''' </summary>
    Private Sub BGW_CreateRangeEvaluationProgress(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        Me.tspbProgress.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Raised while the history folder is parsed. It maps the parse percentage into the first 80
    ''' percent of the bar: PercentDone 50 becomes CInt(40.0) = 40, and 100 becomes 80. On a thread
    ''' where mProgressPassing was never set, the event is ignored.
    ''' </summary>
    Private Sub HistoryFolderParseProgress(sender As Object, e As Lantarel.Breeze.OfficialData.HistoryFileParsedEvent)
        'Set progress update settings for loading the history files
        If mProgressPassing IsNot Nothing Then
            mProgressPassing.Invoke(CInt(e.PercentDone * 0.8))
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after a load worker ends. An exception thrown in DoWork arrives in
    ''' e.Error, and results is then taken as Nothing. Results are merged only if the worker is
    ''' still listed, and only entries with both span and count data are kept. One bad entry does
    ''' not block the good ones but shows an error box once. The grid is rebuilt and the toolbar
    ''' re-enabled in every case.
    ''' </summary>
    Private Sub BGW_CreateRangeEvaluationComplete(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim results As BGW_CreateRangeEvaluationResults = If(e.Error Is Nothing, TryCast(e.Result, BGW_CreateRangeEvaluationResults), Nothing)
        Dim bgw As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
        Dim successful As Boolean

        If mBackGroundWorkers.Contains(bgw) Then
            'this is still active, otherwise ignore since our baby has been terminated (we launched another instance of this background worker)

            If results Is Nothing OrElse results.Evaluations Is Nothing OrElse results.Evaluations.Count = 0 Then
                MsgBox("Unable to evaluate ranges.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Else
                'add new data to mevaldRanges
                successful = True
                For Each oEtagData As Range_Eval_RowTagData In results.Evaluations
                    If oEtagData.ExistingMonitorSpanData Is Nothing OrElse oEtagData.RangeLevelCountData Is Nothing Then
                        successful = False
                    Else
                        mevaldRanges.Add(oEtagData)
                    End If
                Next
                If successful = False Then
                    MsgBox("Error in evaluating range data.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                End If
            End If

        End If

        ' The worker is detached and unlisted here, so mBackGroundWorkers holds no finished load
        ' workers.
        If Not bgw Is Nothing Then
            RemoveHandler bgw.DoWork, AddressOf BGW_CreateRangeEvaluationMain
            RemoveHandler bgw.RunWorkerCompleted, AddressOf BGW_CreateRangeEvaluationComplete
            RemoveHandler bgw.ProgressChanged, AddressOf BGW_CreateRangeEvaluationProgress
            mBackGroundWorkers.Remove(bgw)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0067", "Lost reference to background worker, this should not happen!")
        End If

        ' The grid is rebuilt even after a failure, replacing the emptied state set when the load
        ' started. Save stays disabled until a row selection enables it.
        Me.xcgRangeEvaluations.DataRows.Clear()
        LoadEvaluationGrid()

        Me.xcgRangeEvaluations.Focus()

        Me.tspbProgress.Visible = False
        Me.tsbLoad.Enabled = True
        Me.tsbNext.Enabled = True
        Me.tsbPrevious.Enabled = True
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Worker body for saving one evaluation as text or PDF, chosen by FileFormat. Successful
    ''' starts False and becomes True only when the chosen writer succeeds. SaveFilePath is set on
    ''' the text path even when WriteEvaluation returns False, and it stays unset when no PDF
    ''' document is produced.
    ''' </summary>
    Private Sub BGW_WriteEvaluationMain(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim bgw As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
        Dim args As BGW_SaveEvaluationArgs = TryCast(e.Argument, BGW_SaveEvaluationArgs)
        Dim results As New BGW_SaveEvaluationResults


        Dim pdfdoc As Common.PDFEngine.CPDocument

        results.Successful = False

        If bgw Is Nothing OrElse args Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0071", "Invalid arguments used to save range evaluation.")
            e.Result = results
            Exit Sub
        End If

        Select Case args.FileFormat
            Case BGW_SaveEvaluationArgs.ExportType.Text
                Dim txtstream As System.IO.StreamWriter = Nothing
                Try
                    ' Opening with append False replaces any existing file. The Finally closes the
                    ' stream whether or not writing threw.
                    txtstream = New IO.StreamWriter(args.FileName, False)
                    results.Successful = WriteEvaluation(txtstream, args.MonitoringPlan, args.EvaluationTag)
                    results.SaveFilePath = args.FileName
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0127", "Unable to save load evaluation file. " & ex.Message)
                    results.Successful = False
                    results.SaveFilePath = ""
                Finally
                    If Not txtstream Is Nothing Then txtstream.Close()
                    txtstream = Nothing
                End Try
            Case BGW_SaveEvaluationArgs.ExportType.PDF
                pdfdoc = Nothing
                ' GetPDFDocument returns Nothing when the plan or any part of the tag is missing.
                ' In that case nothing is written and Successful stays False.
                If Not args.EvaluationTag Is Nothing Then
                    pdfdoc = GetPDFDocument(args.MonitoringPlan, args.EvaluationTag)
                End If
                If Not pdfdoc Is Nothing Then
                    Try
                        pdfdoc.SaveToFile(args.FileName)
                        results.Successful = True
                        results.SaveFilePath = args.FileName
                    Catch ex As Exception
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0128", "Unable to save load evaluation file. " & ex.Message)
                        results.Successful = False
                        results.SaveFilePath = ""
                    End Try
                End If
        End Select
       
        e.Result = results
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. It reports a failed save only while the worker is still listed, then
    ''' detaches the worker. If the target file exists afterwards, the user is offered to open it,
    ''' with the control's window handle passed to OpenFileWithApp.
    ''' </summary>
    Private Sub BGW_WriteEvaluationComplete(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim results As BGW_SaveEvaluationResults = If(e.Error Is Nothing, TryCast(e.Result, BGW_SaveEvaluationResults), Nothing)
        Dim bgw As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)

        If mBackGroundWorkers.Contains(bgw) Then
            'this is still active, otherwise ignore since our baby has been terminated (we launched another instance of this background worker)

            If results Is Nothing OrElse results.Successful = False Then
                MsgBox("Error in saving evaluation to file.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, My.Application.Info.ProductName)
            End If

        End If

        If Not bgw Is Nothing Then
            RemoveHandler bgw.DoWork, AddressOf BGW_WriteEvaluationMain
            RemoveHandler bgw.RunWorkerCompleted, AddressOf BGW_WriteEvaluationComplete
            mBackGroundWorkers.Remove(bgw)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0072", "Lost reference to background worker, this should not happen!")
        End If

        If IO.File.Exists(results.SaveFilePath) Then
            If MsgBox("View range evaluation file?", MsgBoxStyle.YesNo, My.Application.Info.ProductName) = vbYes Then
                UtilityMethods.OpenFileWithApp(results.SaveFilePath, Me.Handle.ToInt32)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a fixed-width text report: a 60-character boxed header, then count lines with labels
    ''' padded to 39 columns, counts to 5 and percentages to 6. It returns False without writing
    ''' when any input is missing. It returns True when the report is written or there is no
    ''' operating data, and False if anything throws partway, which can leave a partial file behind.
    ''' </summary>
    Private Function WriteEvaluation(txtStream As IO.StreamWriter, mp As XmlMonPlan.MonitoringPlan, rowTag As Range_Eval_RowTagData) As Boolean
        Dim success As Boolean = True
        success = (Not txtStream Is Nothing) AndAlso (Not mp Is Nothing) AndAlso (Not rowTag Is Nothing) AndAlso (Not rowTag.RangeLevelCountData Is Nothing) AndAlso (Not rowTag.ExistingMonitorSpanData Is Nothing)
        If Not success Then Return success

        Dim outstring As String = ""

        Try
            Dim IsHighScaleNullable As Boolean? = Nothing

            outstring = "".PadRight(60, "*")
            txtStream.WriteLine(outstring)

            ' Each header line is "**" plus text, padded with spaces to 58 characters and then
            ' with "*" to 60, so it ends in "**". A line already longer than 58 characters gets
            ' fewer closing stars or none.
            outstring = "".PadLeft(2, "*") & " breez75x - Range Evaluation"
            outstring = outstring.PadRight(58).PadRight(60, "*")
            txtStream.WriteLine(outstring)

            outstring = "".PadLeft(2, "*") & String.Format(" ORIS:  {0}", mp.ORISCode_())
            outstring = outstring.PadRight(58).PadRight(60, "*")
            txtStream.WriteLine(outstring)

            outstring = "".PadLeft(2, "*") & String.Format(" Location ID:  {0}", rowTag.USP.ID_)
            outstring = outstring.PadRight(58).PadRight(60, "*")
            txtStream.WriteLine(outstring)

            outstring = "".PadLeft(2, "*").PadRight(58)
            outstring = outstring.PadRight(58).PadRight(60, "*")
            txtStream.WriteLine(outstring)

            outstring = "".PadLeft(2, "*") & String.Format(" Span code:  {0}", rowTag.ExistingMonitorSpanData.ComponentTypeCode.ToString)
            If rowTag.MoistureBasisIsWet.HasValue Then
                If Not rowTag.MoistureBasisIsWet.Value Then
                    outstring &= " Dry"
                Else
                    outstring &= " Wet"
                End If
            End If
            ' When any unit code is set, flow spans print SCFH and other spans print FirstEnumName
            ' of their unit code. With no unit code, nothing is added.
            If Not rowTag.ExistingMonitorSpanData.SpanUnitsOfMeasureCode = Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType._NONE Then
                If rowTag.ExistingMonitorSpanData.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.SpanComponentTypeCodeType.FLOW Then
                    outstring &= " " & Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.SCFH.ToString
                Else
                    outstring &= " " & FirstEnumName(rowTag.ExistingMonitorSpanData.SpanUnitsOfMeasureCode)
                End If
            End If
            outstring = outstring.PadRight(58).PadRight(60, "*")
            txtStream.WriteLine(outstring)

            outstring = "".PadLeft(2, "*") & String.Format(" Range:  {0}", rowTag.RangeLevelCountData.UpperBound)
            outstring = outstring.PadRight(58).PadRight(60, "*")
            txtStream.WriteLine(outstring)

            If rowTag.ExistingMonitorSpanData.SpanScaleCode <> XmlQACert.SpanScaleCodeType._NONE Then
                outstring = "".PadLeft(2, "*") & String.Format(" Scale:  {0}", FirstEnumName(rowTag.ExistingMonitorSpanData.SpanScaleCode))
                outstring = outstring.PadRight(58).PadRight(60, "*")
                txtStream.WriteLine(outstring)
            End If
            
            If rowTag.RangeLevelCountData.ScaleTransition.HasValue Then
                outstring = "".PadLeft(2, "*") & String.Format(" Scale transition:  {0}", rowTag.RangeLevelCountData.ScaleTransition.GetValueOrDefault())
                outstring = outstring.PadRight(58).PadRight(60, "*")
                txtStream.WriteLine(outstring)
                ' IsHighScaleNullable is True exactly when the span's scale code is LOW. It stays
                ' Nothing when the summary has no scale transition, and the counts section below
                ' branches on it.
                IsHighScaleNullable = rowTag.ExistingMonitorSpanData.SpanScaleCode = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.LOW
            End If

            outstring = "".PadLeft(2, "*").PadRight(58)
            outstring = outstring.PadRight(58).PadRight(60, "*")
            If rowTag.ExistingMonitorSpanData.MPCValue_().HasValue Then
                outstring = "".PadLeft(2, "*") & String.Format(" MPC:  {0}", rowTag.ExistingMonitorSpanData.MPCValue)
                outstring = outstring.PadRight(58).PadRight(60, "*")
                txtStream.WriteLine(outstring)
            End If
            If rowTag.ExistingMonitorSpanData.MPFValue_().HasValue Then
                outstring = "".PadLeft(2, "*") & String.Format(" MPF:  {0}", rowTag.ExistingMonitorSpanData.MPFValue)
                outstring = outstring.PadRight(58).PadRight(60, "*")
                txtStream.WriteLine(outstring)
            End If
            If rowTag.ExistingMonitorSpanData.MECValue_().HasValue Then
                outstring = "".PadLeft(2, "*") & String.Format(" MEC:  {0}", rowTag.ExistingMonitorSpanData.MECValue)
                outstring = outstring.PadRight(58).PadRight(60, "*")
                txtStream.WriteLine(outstring)
            End If

            outstring = "".PadLeft(2, "*").PadRight(58)
            outstring = outstring.PadRight(58).PadRight(60, "*")
            txtStream.WriteLine(outstring)

            outstring = "".PadLeft(2, "*") & String.Format(" Evaluation period:  {0:MM/dd/yyyy} - {1:MM/dd/yyyy}", rowTag.RangeLevelCountData.HistoryStartTime, rowTag.RangeLevelCountData.HistoryEndTime)
            outstring = outstring.PadRight(58).PadRight(60, "*")
            txtStream.WriteLine(outstring)

            outstring = "".PadLeft(2, "*") & String.Format(" Generated {0:M/d/yyyy h:mm:ss tt}", Date.Now)
            outstring = outstring.PadRight(58).PadRight(60, "*")
            txtStream.WriteLine(outstring)

            outstring = "".PadRight(60, "*")
            txtStream.WriteLine(outstring)
            txtStream.WriteLine()

            ' count_inrange counts hours in the low, mid and high bands. countOverRangeData adds
            ' the hours above and below the bounds, giving every valid hour. counterror then adds
            ' the invalid hours, giving every operating hour. With 10 low, 70 mid, 5 high, 3
            ' above, 2 below and 10 invalid, the three values are 85, 90 and 100.
            Dim count_inrange As Integer = rowTag.RangeLevelCountData.RangeCount(MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Low) + _
                            rowTag.RangeLevelCountData.RangeCount(MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Mid) + _
                            rowTag.RangeLevelCountData.RangeCount(MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.High)
            Dim countOverRangeData As Integer = count_inrange + rowTag.RangeLevelCountData.AboveUpperBoundaryCount + _
                        rowTag.RangeLevelCountData.BelowLowerBoundaryCount
            Dim counterror As Integer = countOverRangeData + rowTag.RangeLevelCountData.InvalidDataCount

            Dim countunderscaletransition As Integer = rowTag.RangeLevelCountData.UnderTransitionCount

            ' This early return also keeps the percentages below from dividing by zero, since
            ' their denominators are counterror or countOverRangeData. The method still reports
            ' success here.
            If counterror = 0 OrElse countOverRangeData = 0 Then
                outstring = "No QA operating data found"
                txtStream.WriteLine(outstring)
                Return success
            End If


            ' The operating hour count is counterror, the total of in-range, out-of-bounds and
            ' invalid hours.
            outstring = "Operating hour(s):".PadRight(39)
            outstring &= counterror.ToString().PadLeft(5)
            txtStream.WriteLine(outstring)

            If rowTag.RangeLevelCountData.ScaleTransition.HasValue Then

                ' Inside this block IsHighScaleNullable has a value, because it was assigned under
                ' the same ScaleTransition test. A LOW-scale span reports hours under the
                ' transition; any other span reports the rest of the valid hours as above it. For
                ' example, 90 valid hours with 30 under gives 60 above, printed as 66.7%. VB's /
                ' on integers yields a Double, so the percentages are not truncated.
                If IsHighScaleNullable.Value Then
                    outstring = "Hour(s) below scale transition:".PadRight(39)
                    outstring &= countunderscaletransition.ToString().PadLeft(5) & " - " & String.Format("{0:0.0}%", 100 * countunderscaletransition / countOverRangeData).PadLeft(6)
                    txtStream.WriteLine(outstring)
                Else
                    outstring = "Hour(s) above scale transition:".PadRight(39)
                    outstring &= (countOverRangeData - countunderscaletransition).ToString().PadLeft(5) & " - " & String.Format("{0:0.0}%", 100 * (countOverRangeData - countunderscaletransition) / countOverRangeData).PadLeft(6)
                    txtStream.WriteLine(outstring)
                End If

                outstring = "Hour(s) in range:".PadRight(39)
                outstring &= count_inrange.ToString().PadLeft(5) & " - " & String.Format("{0:0.0}%", 100 * count_inrange / countOverRangeData).PadLeft(6)
                txtStream.WriteLine(outstring)

            End If

            ' The 20-80% line is written when there is no scale transition or when the span is LOW
            ' scale. Its percentage is a share of in-range hours, not of valid hours: 70 mid hours
            ' out of 85 in range prints 82.4%.
            If (Not rowTag.RangeLevelCountData.ScaleTransition.HasValue OrElse IsHighScaleNullable.HasValue AndAlso IsHighScaleNullable.Value) Then
                'write out the low mid high hours here
                outstring = "Hour(s) in 20-80% of range:".PadRight(39)
                outstring &= rowTag.RangeLevelCountData.RangeCount(MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Mid).ToString().PadLeft(5) & " - "
                ' A non-zero mid count implies a non-zero count_inrange, so this percentage is
                ' only computed when its denominator is non-zero.
                If Not rowTag.RangeLevelCountData.RangeCount(MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Mid) = 0 Then
                    outstring &= String.Format("{0:0.0}%", 100 * rowTag.RangeLevelCountData.RangeCount(MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Mid) / count_inrange).PadLeft(6)
                End If
                txtStream.WriteLine(outstring)
            End If

            txtStream.WriteLine()

            outstring = "Invalid hour(s):".PadRight(39)
            ' Invalid hours are a share of all operating hours (counterror), while the 200%
            ' replacement, over-range, MPC/MPF and MEC lines are shares of valid hours. With 10
            ' invalid hours out of 100, this line shows 10.0%.
            outstring &= rowTag.RangeLevelCountData.InvalidDataCount.ToString().PadLeft(5) & " - " & String.Format("{0:0.0}%", 100 * rowTag.RangeLevelCountData.InvalidDataCount / counterror).PadLeft(6)
            txtStream.WriteLine(outstring)

            outstring = "Hour(s) marked with 200% replacement:".PadRight(39)
            outstring &= rowTag.RangeLevelCountData.Substituted2XCount.ToString().PadLeft(5) & " - " & String.Format("{0:0.0}%", 100 * rowTag.RangeLevelCountData.Substituted2XCount / countOverRangeData).PadLeft(6)
            txtStream.WriteLine(outstring)


            txtStream.WriteLine()

            outstring = "Hour(s) over instrument range:".PadRight(39)
            outstring &= rowTag.RangeLevelCountData.AboveUpperBoundaryCount.ToString().PadLeft(5) & " - " & String.Format("{0:0.0}%", 100 * rowTag.RangeLevelCountData.AboveUpperBoundaryCount / countOverRangeData).PadLeft(6)
            txtStream.WriteLine(outstring)
            ' The maximum reported value is printed only when at least one hour exceeded the upper
            ' bound.
            If rowTag.RangeLevelCountData.AboveUpperBoundaryCount > 0 Then
                outstring = "  Maximimum value - " & rowTag.RangeLevelCountData.MaximumReportedValue.ToString
                txtStream.WriteLine(outstring)
            End If

            ' The MPC and MEC lines appear only when the count summary holds that limit. For flow,
            ' the MPC slot carries the MPF that was passed in during evaluation, hence the "MPF"
            ' label.
            If rowTag.RangeLevelCountData.MPC.HasValue Then
                If rowTag.ExistingMonitorSpanData.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.SpanComponentTypeCodeType.FLOW Then
                    outstring = "Hour(s) over MPF:".PadRight(39)
                Else
                    outstring = "Hour(s) over MPC:".PadRight(39)
                End If
                outstring &= rowTag.RangeLevelCountData.OverMPCCount.ToString().PadLeft(5) & " - " & String.Format("{0:0.0}%", 100 * rowTag.RangeLevelCountData.OverMPCCount / countOverRangeData).PadLeft(6)
                txtStream.WriteLine(outstring)
            End If
            If rowTag.RangeLevelCountData.MEC.HasValue Then
                outstring = "Hour(s) over MEC:".PadRight(39)
                outstring &= rowTag.RangeLevelCountData.OverMECCount.ToString().PadLeft(5) & " - " & String.Format("{0:0.0}%", 100 * rowTag.RangeLevelCountData.OverMECCount / countOverRangeData).PadLeft(6)
                txtStream.WriteLine(outstring)
            End If
        Catch ex As Exception
            success = False
        End Try
     
        Return success
    End Function

    ''' <summary>
    ''' Builds a one-page Letter portrait PDF in memory for one evaluation. It holds a centered
    ''' title, a ruled box of span details, a histogram of hourly values across the instrument range
    ''' with 20% and 80% guide lines, and count lines above a footer rule. Coordinates grow upward
    ''' from the page bottom, so the header is placed by subtracting from the page height and the
    ''' lower sections by adding to 72. It returns Nothing when the plan or any part of the tag is
    ''' missing.
    ''' </summary>
    Private Function GetPDFDocument(mp As XmlMonPlan.MonitoringPlan, rowTag As Range_Eval_RowTagData) As Common.PDFEngine.CPDocument
        Dim pdfdoc As Common.PDFEngine.CPDocument = Nothing

        If mp Is Nothing OrElse rowTag Is Nothing OrElse rowTag.ExistingMonitorSpanData Is Nothing OrElse _
                rowTag.RangeDisplayData Is Nothing OrElse rowTag.RangeLevelCountData Is Nothing OrElse rowTag.USP Is Nothing Then
            Return Nothing
        Else
            'get document template to write up to
            pdfdoc = New Common.PDFEngine.CPDocument(My.Application.Info.ProductName, My.Application.Info.AssemblyName, _
                String.Format("{0} {1} Range Evaluation", rowTag.USP.ID_, rowTag.ExistingMonitorSpanData.ComponentTypeCode.ToString), _
                "", "")

            Dim pdfpage As Common.PDFEngine.CPDocumentPage = pdfdoc.Pages.AddNew(Common.PDFEngine.PDFCommon.PDFRectangleF.Letter_Portrait)

            ' The margins sit 54 units in from each side, and the band boundaries lie at 20 and 80
            ' percent of the width between the margins. On a page 612 units wide, right_margin is
            ' 558, low_mid_boundary is 54 + 0.2 × 504 = 154.8 and mid_high_boundary is 54 + 0.8 ×
            ' 504 = 457.2.
            Dim middle As Single = CSng(Math.Round(pdfpage.MediaBox.Width / 2, 3))
            Dim left_margin As Single = CSng(Math.Round(54.0, 3))
            Dim right_margin As Single = pdfpage.MediaBox.Width - CSng(Math.Round(54.0, 3))
            Dim low_mid_boundary As Single = CSng(Math.Round(left_margin + 0.2 * (right_margin - left_margin), 3))
            Dim mid_high_boundary As Single = CSng(Math.Round(left_margin + 0.8 * (right_margin - left_margin), 3))
            ' int_interval_count is the number of histogram bins and max_count_in_intervals the
            ' largest bin count, which scales the bar heights. It stays 0 when every bin is empty.
            Dim int_interval_count As Integer = rowTag.RangeDisplayData.IntervalCounts.GetLength(0)
            Dim max_count_in_intervals As Integer = 0
            For Each interval As Integer In rowTag.RangeDisplayData.IntervalCounts
                If interval > max_count_in_intervals Then
                    max_count_in_intervals = interval
                End If
            Next


            'Draw the title, and top information
            Dim cptextTitle As Common.PDFEngine.CPMarkingObjects.CPText
            Dim cpshapeTitleDetails As Common.PDFEngine.CPMarkingObjects.CPScratchPad
            Dim left_coor As Single = 0.0
            Dim y_coor As Single = 0.0
            Dim y_headersubstring As Single = 0.0
            Dim y_textgred As Single = 0.0
            Dim strSubLine As String = ""
            Dim pdfsize As Common.PDFEngine.PDFCommon.PDFRectangleF

            cptextTitle = Nothing
            cpshapeTitleDetails = New Common.PDFEngine.CPMarkingObjects.CPScratchPad

            cptextTitle = pdfpage.Texts.AddNew("Range Evaluation", Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica_Bold, 14)
            'center text here
            left_coor = CSng(Math.Round(middle - cptextTitle.TextSize.Width / 2, 3))
            ' The title's baseline sits 72 units below the top edge, minus its line height. Each
            ' following title line steps down by its own line height.
            y_coor = pdfpage.MediaBox.Height - 72 - cptextTitle.LineHeight
            cptextTitle.Location = New PointF(left_coor, y_coor)

            cptextTitle = pdfpage.Texts.AddNew(String.Format("ORIS: {0} - Location ID: {1}", mp.ORISCode, rowTag.USP.ID_), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 12)
            left_coor = CSng(Math.Round(middle - (cptextTitle.TextSize.Width / 2), 3))
            y_coor -= cptextTitle.LineHeight
            cptextTitle.Location = New PointF(left_coor, y_coor)
            cptextTitle = pdfpage.Texts.AddNew(String.Format("{0:yyyy/MM/dd HH:00} - {1:yyyy/MM/dd HH:00}", rowTag.RangeLevelCountData.HistoryStartTime, rowTag.RangeLevelCountData.HistoryEndTime), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 12)
            left_coor = CSng(Math.Round(middle - (cptextTitle.TextSize.Width / 2), 3))
            y_coor -= cptextTitle.LineHeight
            cptextTitle.Location = New PointF(left_coor, y_coor)

            ' y_headersubstring marks where the detail box begins, one line below the date line.
            ' The detail lines are first built on a scratch pad at its own origin and moved into
            ' place afterwards.
            y_headersubstring = y_coor - cptextTitle.LineHeight
            strSubLine = "Component: "
            strSubLine &= rowTag.ExistingMonitorSpanData.ComponentTypeCode.ToString
            If rowTag.MoistureBasisIsWet.HasValue Then
                If Not rowTag.MoistureBasisIsWet.Value Then
                    strSubLine &= " Dry"
                Else
                    strSubLine &= " Wet"
                End If
            End If
            If Not rowTag.ExistingMonitorSpanData.SpanUnitsOfMeasureCode = Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType._NONE Then
                If rowTag.ExistingMonitorSpanData.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.SpanComponentTypeCodeType.FLOW Then
                    strSubLine &= " " & Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.SCFH.ToString
                Else
                    strSubLine &= " " & FirstEnumName(rowTag.ExistingMonitorSpanData.SpanUnitsOfMeasureCode)
                End If
            End If
            cptextTitle = New Common.PDFEngine.CPMarkingObjects.CPText(strSubLine, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            cpshapeTitleDetails.Texts.Add(cptextTitle)
            strSubLine = String.Format("Instrument Range: {0}", rowTag.RangeLevelCountData.UpperBound)
            cptextTitle = New Common.PDFEngine.CPMarkingObjects.CPText(strSubLine, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            ' Before each further line is added, TranslatePad offsets the lines already on the pad
            ' by one line height, which stacks the details in the order they are added.
            cpshapeTitleDetails.TranslatePad(New SizeF(0, cptextTitle.LineHeight))
            cpshapeTitleDetails.Texts.Add(cptextTitle)

            If Not rowTag.ExistingMonitorSpanData.SpanScaleCode = XmlQACert.SpanScaleCodeType._NONE Then
                Select Case rowTag.ExistingMonitorSpanData.SpanScaleCode
                    Case Lantarel.Breeze.XmlQACert.SpanScaleCodeType.HIGH
                        strSubLine = "Instrument Scale: High"
                    Case Lantarel.Breeze.XmlQACert.SpanScaleCodeType.LOW
                        strSubLine = "Instrument Scale: Low"
                End Select

                cptextTitle = New Common.PDFEngine.CPMarkingObjects.CPText(strSubLine, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                cpshapeTitleDetails.TranslatePad(New SizeF(0, cptextTitle.LineHeight))
                cpshapeTitleDetails.Texts.Add(cptextTitle)
            End If

            If rowTag.ExistingMonitorSpanData.ScaleTransitionPoint_().HasValue Then
                strSubLine = String.Format("Scale Transition: {0}", rowTag.ExistingMonitorSpanData.ScaleTransitionPoint)
                cptextTitle = New Common.PDFEngine.CPMarkingObjects.CPText(strSubLine, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                cpshapeTitleDetails.TranslatePad(New SizeF(0, cptextTitle.LineHeight))
                cpshapeTitleDetails.Texts.Add(cptextTitle)
            End If

            If rowTag.ExistingMonitorSpanData.MPCValue_().HasValue Then
                strSubLine = String.Format("Maximum Potential Concentration: {0}", rowTag.ExistingMonitorSpanData.MPCValue)
                cptextTitle = New Common.PDFEngine.CPMarkingObjects.CPText(strSubLine, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                cpshapeTitleDetails.TranslatePad(New SizeF(0, cptextTitle.LineHeight))
                cpshapeTitleDetails.Texts.Add(cptextTitle)
            End If
            If rowTag.ExistingMonitorSpanData.MPFValue_().HasValue Then
                strSubLine = String.Format("Maximum Potential Flow: {0}", rowTag.ExistingMonitorSpanData.MPFValue)
                cptextTitle = New Common.PDFEngine.CPMarkingObjects.CPText(strSubLine, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                cpshapeTitleDetails.TranslatePad(New SizeF(0, cptextTitle.LineHeight))
                cpshapeTitleDetails.Texts.Add(cptextTitle)
            End If
            If rowTag.ExistingMonitorSpanData.MECValue_().HasValue Then
                strSubLine = String.Format("Maximum Expected Concentration: {0}", rowTag.ExistingMonitorSpanData.MECValue)
                cptextTitle = New Common.PDFEngine.CPMarkingObjects.CPText(strSubLine, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                cpshapeTitleDetails.TranslatePad(New SizeF(0, cptextTitle.LineHeight))
                cpshapeTitleDetails.Texts.Add(cptextTitle)
            End If

            ' The pad's measured extent gets a rule 2 units above its top and another along its
            ' bottom, both extended 6 units past each side.
            pdfsize = cpshapeTitleDetails.GetDimensions(True)
            cpshapeTitleDetails.Lines.AddNew(pdfsize.Left - 6, pdfsize.Top + 2, pdfsize.Right + 6, pdfsize.Top + 2)
            cpshapeTitleDetails.Lines.AddNew(pdfsize.Left - 6, pdfsize.Bottom, pdfsize.Right + 6, pdfsize.Bottom)

            ' Centers the ruled box on the page and places its top 12 units below
            ' y_headersubstring. The ruled box starts at Left-6 and is Width+12 wide, so its
            ' midpoint is Left-6+(Width+12)/2. For example, Left 0 and Width 200 give a midpoint
            ' of 100, so the pad moves right by middle-100.
            left_coor = middle - CSng(Math.Round(pdfsize.Left - 6 + ((pdfsize.Width + 12) / 2), 3))
            y_coor = CSng(Math.Round(y_headersubstring - 12 - pdfsize.Top, 3))
            cpshapeTitleDetails.TranslatePad(New SizeF(left_coor, y_coor))
            pdfpage.CopyFromScratchPad(cpshapeTitleDetails)
            cpshapeTitleDetails.Clear()

            ' From here on, y_headersubstring is the top of the space below the box, 20 units
            ' under its bottom; the band percentages hang from it.
            y_headersubstring -= (pdfsize.Height + 20)

            Dim cptextFooter As Common.PDFEngine.CPMarkingObjects.CPText
            Dim cplineFooter As Common.PDFEngine.CPMarkingObjects.CPLine
            ' The footer rule lies 72 units above the page bottom, and the footer text sits one
            ' line below it.
            cplineFooter = pdfpage.Lines.AddNew
            cplineFooter.StartPosition = New PointF(left_margin, 72)
            cplineFooter.EndPosition = New PointF(right_margin, 72)
            y_textgred = 72

            'draw footer text
            cptextFooter = pdfpage.Texts.AddNew(String.Format("Breeze {0} Range Evalutaion {1}", rowTag.USP.ID_, Date.Now), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 8)
            y_coor = 72 - cptextFooter.LineHeight
            cptextFooter.Location = New PointF(left_margin, y_coor)


            ' The count lines stack upward from 20 units above the footer rule, each one line
            ' height above the previous. Those present therefore appear bottom to top in this
            ' order: MEC, MPC or MPF, 200% replacement, invalid, and, with a scale transition,
            ' over range, in range and below transition.
            y_textgred += 20
            y_coor = y_textgred
            Dim cptextEmissionsData As Common.PDFEngine.CPMarkingObjects.CPText
            If rowTag.RangeLevelCountData.MEC.HasValue Then
                cptextEmissionsData = pdfpage.Texts.AddNew(String.Format("Hours over MEC: {0}", rowTag.RangeLevelCountData.OverMECCount), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                cptextEmissionsData.Location = New PointF(left_margin, y_coor)
                y_coor += cptextEmissionsData.LineHeight
            End If

            If rowTag.RangeLevelCountData.MPC.HasValue Then
                If rowTag.ExistingMonitorSpanData.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.SpanComponentTypeCodeType.FLOW Then
                    cptextEmissionsData = pdfpage.Texts.AddNew(String.Format("Hour(s) over MPF: {0}", rowTag.RangeLevelCountData.OverMPCCount), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                Else
                    cptextEmissionsData = pdfpage.Texts.AddNew(String.Format("Hour(s) over MPC: {0}", rowTag.RangeLevelCountData.OverMPCCount), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                End If
                cptextEmissionsData.Location = New PointF(left_margin, y_coor)
                y_coor += cptextEmissionsData.LineHeight
            End If

            cptextEmissionsData = pdfpage.Texts.AddNew(String.Format("Hour(s) using 200% replacement: {0}", rowTag.RangeLevelCountData.Substituted2XCount), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            cptextEmissionsData.Location = New PointF(left_margin, y_coor)
            y_coor += cptextEmissionsData.LineHeight


            cptextEmissionsData = pdfpage.Texts.AddNew(String.Format("Invalid hour(s): {0}", rowTag.RangeLevelCountData.InvalidDataCount), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            cptextEmissionsData.Location = New PointF(left_margin, y_coor)
            y_coor += cptextEmissionsData.LineHeight

            If rowTag.RangeLevelCountData.ScaleTransition.HasValue Then
                cptextEmissionsData = pdfpage.Texts.AddNew(String.Format("Hour(s) over instrument range: {0}", rowTag.RangeLevelCountData.AboveUpperBoundaryCount), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                cptextEmissionsData.Location = New PointF(left_margin, y_coor)
                y_coor += cptextEmissionsData.LineHeight

                cptextEmissionsData = pdfpage.Texts.AddNew(String.Format("Hour(s) in range: {0}", _
                    rowTag.RangeLevelCountData.RangeCount(MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Low) + _
                    rowTag.RangeLevelCountData.RangeCount(MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Mid) + _
                    rowTag.RangeLevelCountData.RangeCount(MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.High)), _
                    Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                cptextEmissionsData.Location = New PointF(left_margin, y_coor)
                y_coor += cptextEmissionsData.LineHeight

                cptextEmissionsData = pdfpage.Texts.AddNew(String.Format("Hour(s) below scale transition: {0}", rowTag.RangeLevelCountData.UnderTransitionCount), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
                cptextEmissionsData.Location = New PointF(left_margin, y_coor)
                y_coor += cptextEmissionsData.LineHeight
            End If


            ' Chart region. The band percentages and then their tooltips are centered in the low,
            ' mid and high bands, working downward from the detail box. The axis labels 0%, 20%,
            ' 80% and 100% start 10 units above the last count line, with the bound values one
            ' line above them. The histogram fills the space between the bound values and the
            ' tooltips.
            y_textgred = y_coor + 10
            Dim cptextPercentage As Common.PDFEngine.CPMarkingObjects.CPText
            cptextPercentage = pdfpage.Texts.AddNew(rowTag.RangeDisplayData.LowRangePercentage, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            ' A label is centered in a band as (band start + band end − text width) / 2. With the
            ' band from 54 to 154.8 and a label 30 units wide, the text starts at 89.4.
            left_coor = CSng(Math.Round(((low_mid_boundary + left_margin - cptextPercentage.TextSize.Width) / 2), 3))
            y_coor = y_headersubstring - cptextPercentage.LineHeight
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew(rowTag.RangeDisplayData.MidRangePercentage, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = CSng(Math.Round((mid_high_boundary + low_mid_boundary - cptextPercentage.TextSize.Width) / 2, 3))
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew(rowTag.RangeDisplayData.HighRangePercentage, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = CSng(Math.Round((right_margin + mid_high_boundary - cptextPercentage.TextSize.Width) / 2, 3))
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            'Draw the tool tip for the range here
            cptextPercentage = pdfpage.Texts.AddNew(rowTag.RangeDisplayData.LowRangeToolTip, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = CSng(Math.Round((low_mid_boundary + left_margin - cptextPercentage.TextSize.Width) / 2, 3))
            y_coor -= cptextPercentage.LineHeight
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew(rowTag.RangeDisplayData.MidRangeToolTip, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = CSng(Math.Round((mid_high_boundary + low_mid_boundary - cptextPercentage.TextSize.Width) / 2, 3))
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew(rowTag.RangeDisplayData.HighRangeToolTip, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = CSng(Math.Round((right_margin + mid_high_boundary - cptextPercentage.TextSize.Width) / 2, 3))
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            ' y_headersubstring now becomes the top of the chart, one line below the tooltips, and
            ' bars are scaled to reach it at most.
            y_headersubstring = y_coor - cptextPercentage.LineHeight

            cptextPercentage = pdfpage.Texts.AddNew("0%", Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            y_coor = y_textgred
            cptextPercentage.Location = New PointF(left_margin, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew("20%", Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = CSng(Math.Round(low_mid_boundary - cptextPercentage.TextSize.Width / 2, 3))
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew("80%", Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = CSng(Math.Round(mid_high_boundary - cptextPercentage.TextSize.Width / 2, 3))
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew("100%", Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = right_margin - cptextPercentage.TextSize.Width
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew(rowTag.RangeDisplayData.LowerBoundValue, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            y_coor += cptextPercentage.LineHeight
            cptextPercentage.Location = New PointF(left_margin, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew(rowTag.RangeDisplayData.TwentyPercentValue, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = CSng(Math.Round(low_mid_boundary - cptextPercentage.TextSize.Width / 2, 3))
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew(rowTag.RangeDisplayData.EightyPercentValue, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = CSng(Math.Round(mid_high_boundary - cptextPercentage.TextSize.Width / 2, 3))
            cptextPercentage.Location = New PointF(left_coor, y_coor)

            cptextPercentage = pdfpage.Texts.AddNew(rowTag.RangeDisplayData.UpperBoundValue, Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 10)
            left_coor = right_margin - cptextPercentage.TextSize.Width
            cptextPercentage.Location = New PointF(left_coor, y_coor)


            'draw dotted border for grid here
            y_textgred = y_coor + cptextPercentage.LineHeight
            ' The chart frame is a solid baseline at y_textgred across the margins, plus dotted
            ' verticals at both margins and both band boundaries running up to y_headersubstring.
            Dim creal_x_ratio As Double = 0.0
            Dim cplineLeftBorder As Common.PDFEngine.CPMarkingObjects.CPLine
            Dim cplineRightBorder As Common.PDFEngine.CPMarkingObjects.CPLine
            Dim cplineAbove As Common.PDFEngine.CPMarkingObjects.CPLine

            Dim cplineAboveLowMidBorder As Common.PDFEngine.CPMarkingObjects.CPLine
            Dim cplineAboveMidHighBorder As Common.PDFEngine.CPMarkingObjects.CPLine

            cplineAbove = pdfpage.Lines.AddNew
            cplineAbove.StartPosition = New PointF(left_margin, y_textgred)
            cplineAbove.EndPosition = New PointF(right_margin, y_textgred)

            cplineLeftBorder = pdfpage.Lines.AddNew
            cplineLeftBorder.StartPosition = New PointF(left_margin, y_headersubstring)
            cplineLeftBorder.EndPosition = New PointF(left_margin, y_textgred)
            cplineLeftBorder.DashStyle = Common.PDFEngine.PDFCommon.CPLineDashStyle.Fine_Dots

            cplineAboveLowMidBorder = pdfpage.Lines.AddNew
            cplineAboveLowMidBorder.StartPosition = New PointF(low_mid_boundary, y_headersubstring)
            cplineAboveLowMidBorder.EndPosition = New PointF(low_mid_boundary, y_textgred)
            cplineAboveLowMidBorder.DashStyle = Common.PDFEngine.PDFCommon.CPLineDashStyle.Fine_Dots

            cplineAboveMidHighBorder = pdfpage.Lines.AddNew
            cplineAboveMidHighBorder.StartPosition = New PointF(mid_high_boundary, y_headersubstring)
            cplineAboveMidHighBorder.EndPosition = New PointF(mid_high_boundary, y_textgred)
            cplineAboveMidHighBorder.DashStyle = Common.PDFEngine.PDFCommon.CPLineDashStyle.Fine_Dots

            cplineRightBorder = pdfpage.Lines.AddNew
            cplineRightBorder.StartPosition = New PointF(right_margin, y_headersubstring)
            cplineRightBorder.EndPosition = New PointF(right_margin, y_textgred)
            cplineRightBorder.DashStyle = Common.PDFEngine.PDFCommon.CPLineDashStyle.Fine_Dots

            Dim r_rectLastBar As Common.PDFEngine.PDFCommon.PDFRectangleF = Common.PDFEngine.PDFCommon.PDFRectangleF.Empty

            ' Each non-empty bin i of n runs from left + i/n × width to left + (i+1)/n × width and
            ' stands on the baseline. Its height is its count divided by the largest count, times
            ' the chart height, but never less than 4 units, so small counts stay visible. With n
            ' = 50 and a width of 504, bin 10 spans 154.8 to 164.88. Empty bins draw nothing.
            For counter As Integer = rowTag.RangeDisplayData.IntervalCounts.GetLowerBound(0) To rowTag.RangeDisplayData.IntervalCounts.GetUpperBound(0)
                If Not rowTag.RangeDisplayData.IntervalCounts(counter) = 0 Then
                    creal_x_ratio = CType(counter, Double) / int_interval_count
                    r_rectLastBar.X = CSng(Math.Round(creal_x_ratio * (right_margin - left_margin) + left_margin, 3))
                    r_rectLastBar.Y = y_textgred
                    r_rectLastBar.Width = CSng(Math.Round(CType(counter + 1, Double) / int_interval_count * (right_margin - left_margin) + left_margin, 3)) - r_rectLastBar.X
                    ' The integer condition is True for any non-zero largest count; the Else
                    ' branch gives a zero height, which the 4-unit floor then raises.
                    If max_count_in_intervals Then
                        r_rectLastBar.Height = CSng(Math.Round(CType(rowTag.RangeDisplayData.IntervalCounts(counter), Double) / max_count_in_intervals * (y_headersubstring - y_textgred), 3))
                    Else
                        r_rectLastBar.Height = 0
                    End If
                    If r_rectLastBar.Height < 4 Then r_rectLastBar.Height = 4
                    pdfpage.Rectangles.AddNew(r_rectLastBar)

                    'draw the number of elements above the number of rows
                    Dim cptextBarCount As Common.PDFEngine.CPMarkingObjects.CPText
                    cptextBarCount = New Common.PDFEngine.CPMarkingObjects.CPText(String.Format("{0}", rowTag.RangeDisplayData.IntervalCounts(counter)), Common.PDFEngine.PDFCommon.PDFType1Fonts.Helvetica, 9)
                    ' The count label is rotated 90 degrees, so its text width becomes its
                    ' vertical extent. It goes inside the bar, under the bar's Top, when it fits
                    ' with 3 units to spare, and otherwise starts 3 units beyond Top. Horizontally
                    ' it is offset from the bar's x by the font descent plus half of the bar width
                    ' less the internal leading.
                    cptextBarCount.Orientation = Common.PDFEngine.PDFCommon.CPTextOrientation.Rotate_90
                    If cptextBarCount.TextSize.Width + 3 < r_rectLastBar.Height Then
                        y_coor = r_rectLastBar.Top - cptextBarCount.TextSize.Width - 2
                    Else
                        y_coor = r_rectLastBar.Top + 3
                    End If

                    left_coor = CSng(Math.Round(r_rectLastBar.X + cptextBarCount.Descent + (r_rectLastBar.Width - cptextBarCount.InternalLeading) / 2, 3))
                    cptextBarCount.Location = New PointF(left_coor, y_coor)
                    pdfpage.Texts.Add(cptextBarCount)
                End If
            Next
        End If

        Return pdfdoc
    End Function

    ''' <summary>
    ''' Acts only when a row is selected, so a change that leaves no selection keeps the current
    ''' display and Save state. Save is enabled only for a row whose tag is an evaluation, which
    ''' excludes the placeholder row.
    ''' </summary>
    Private Sub xcgRangeEvaluations_SelectedRowsChanged(sender As Object, e As System.EventArgs) Handles xcgRangeEvaluations.SelectedRowsChanged
        Dim oVEtagData As Range_Eval_RowTagData

        If Me.xcgRangeEvaluations.SelectedRows().Count > 0 Then
            oVEtagData = TryCast(Me.xcgRangeEvaluations.SelectedRows().Item(0).Tag, Range_Eval_RowTagData)
            If Not oVEtagData Is Nothing Then
                Me.RangeEvaluation1.RangeEvaluationData = oVEtagData.RangeDisplayData
                Me.tsbSave.Enabled = True
            Else
                Me.RangeEvaluation1.RangeEvaluationData = Nothing
                Me.tsbSave.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves selection and current row one data row down. Nothing happens on the last row, or when
    ''' the current row is not a data row.
    ''' </summary>
    Private Sub tsbNext_Click(sender As Object, e As System.EventArgs) Handles tsbNext.Click
        Dim xrowdataSelected As Xceed.Grid.DataRow
        Dim intSequence As Integer
        xrowdataSelected = TryCast(Me.xcgRangeEvaluations.CurrentRow, Xceed.Grid.DataRow)
        If (Not xrowdataSelected Is Nothing) Then
            intSequence = Me.xcgRangeEvaluations.DataRows.IndexOf(xrowdataSelected)
            If intSequence < Me.xcgRangeEvaluations.DataRows().Count - 1 Then

                xrowdataSelected.IsSelected = False
                xrowdataSelected = Me.xcgRangeEvaluations.DataRows().Item(intSequence + 1)

                If xrowdataSelected.CanBeSelected Then
                    xrowdataSelected.IsSelected = True
                End If
                If xrowdataSelected.CanBeCurrent Then
                    Me.xcgRangeEvaluations.CurrentRow = xrowdataSelected
                End If
                xrowdataSelected.BringIntoView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the mirror of tsbNext_Click: it moves one data row up and does nothing at index 0.
    ''' </summary>
    Private Sub tsbPrevious_Click(sender As Object, e As System.EventArgs) Handles tsbPrevious.Click
        Dim xrowdataSelected As Xceed.Grid.DataRow
        Dim intSequence As Integer
        xrowdataSelected = TryCast(Me.xcgRangeEvaluations.CurrentRow, Xceed.Grid.DataRow)
        If (Not xrowdataSelected Is Nothing) Then
            intSequence = Me.xcgRangeEvaluations.DataRows.IndexOf(xrowdataSelected)
            If intSequence > 0 Then

                xrowdataSelected.IsSelected = False
                xrowdataSelected = Me.xcgRangeEvaluations.DataRows().Item(intSequence - 1)

                If xrowdataSelected.CanBeSelected Then
                    xrowdataSelected.IsSelected = True
                End If
                If xrowdataSelected.CanBeCurrent Then
                    Me.xcgRangeEvaluations.CurrentRow = xrowdataSelected
                End If
                xrowdataSelected.BringIntoView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exports the selected evaluation on a background worker. The worker is listed in
    ''' mBackGroundWorkers so that its completion handler accepts the result, and a Setup call in
    ''' between detaches it.
    ''' </summary>
    Private Sub tsbSave_Click(sender As Object, e As System.EventArgs) Handles tsbSave.Click
        'export evaluation to text file or PDF

        Dim rtdataToExport As Range_Eval_RowTagData = Nothing

        If Me.xcgRangeEvaluations.SelectedRows().Count > 0 Then
            rtdataToExport = TryCast(Me.xcgRangeEvaluations.SelectedRows().Item(0).Tag, Range_Eval_RowTagData)
        End If

        If Not rtdataToExport Is Nothing Then
            Dim dirhistory As New System.IO.DirectoryInfo(mHistoryFolder)

            Me.dialSave.DefaultExt = "pdf"
            Me.dialSave.Filter = "PDF File (*.pdf)|*.pdf|Text File (*.txt)|*.txt"

            If Not String.IsNullOrEmpty(dirhistory.Parent.FullName) Then
                Me.dialSave.InitialDirectory = dirhistory.Parent.FullName
            End If

            If Me.dialSave.ShowDialog <> System.Windows.Forms.DialogResult.Cancel Then
                'export file
                Dim sFilename As String = Me.dialSave.FileName
                Dim savestyle As BGW_SaveEvaluationArgs.ExportType = BGW_SaveEvaluationArgs.ExportType.PDF
                ' FilterIndex is 1-based, so 2 is the text filter; any other choice saves as PDF.
                If Me.dialSave.FilterIndex = 2 Then
                    savestyle = BGW_SaveEvaluationArgs.ExportType.Text
                End If

                If Not String.IsNullOrEmpty(sFilename) Then
                    Dim bgw As System.ComponentModel.BackgroundWorker
                    Dim arg As BGW_SaveEvaluationArgs

                    bgw = New System.ComponentModel.BackgroundWorker()
                    bgw.WorkerReportsProgress = False
                    bgw.WorkerSupportsCancellation = False
                    AddHandler bgw.DoWork, AddressOf BGW_WriteEvaluationMain
                    AddHandler bgw.RunWorkerCompleted, AddressOf BGW_WriteEvaluationComplete
                    mBackGroundWorkers.Add(bgw)

                    ' The tag is read again from the current selection. The worker receives that
                    ' same object, so it reads the evaluation the grid holds rather than a copy
                    ' made here.
                    arg = New BGW_SaveEvaluationArgs(mmpMonPlan, TryCast(Me.xcgRangeEvaluations.SelectedRows().Item(0).Tag, Range_Eval_RowTagData), sFilename, savestyle)

                    bgw.RunWorkerAsync(arg)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Per-row evaluation record, shared by the grid tag, the display control and both exporters.
    ''' MoistureBasisIsWet is Nothing except for the dry/wet pair made from a BOTH-basis O2 span.
    ''' RangeLevelCountData and RangeDisplayData are either both set or both Nothing when produced
    ''' by BGW_CreateRangeEvaluationMain.
    ''' </summary>
    Friend Class Range_Eval_RowTagData
        Friend USP As IUnitStackPipe
        Friend ExistingMonitorSpanData As MonitoringSpanData
        Friend MoistureBasisIsWet As System.Nullable(Of Boolean)
        Friend RangeLevelCountData As MonitoringPlanEvaluations.RangeLevelCountSummary
        Friend RangeDisplayData As RangeEvaluation.RangeEvaluationDisplayData
    End Class

    #Region "Background Worker To Create Range Data Summary"
    ''' <summary>
    ''' Inputs handed to the load worker as e.Argument. They are copied from the form's fields when
    ''' Load is clicked.
    ''' </summary>
    Friend Class BGW_CreateRangeEvaluationsArgs
        Friend MonitoringPlan As MonitoringPlan
        Friend HistoryFolderPath As String
        Friend SelectedQuarterStart As DateTime

        Friend Sub New()
        End Sub

        Friend Sub New(mp As MonitoringPlan, historypath As String, quarterstart As DateTime)
            Me.MonitoringPlan = mp
            Me.HistoryFolderPath = historypath
            Me.SelectedQuarterStart = quarterstart
        End Sub
    End Class

    ''' <summary>
    ''' Load worker output. Evaluations is the list built on the worker thread, and the completion
    ''' handler filters it into mevaldRanges.
    ''' </summary>
    Friend Class BGW_CreateRangeEvaluationResults
        Friend Evaluations As List(Of Range_Eval_RowTagData)

        Public Sub New()
        End Sub
    End Class
    #End Region

    #Region "Background Worker To Save Load Range Evaluation"
    ''' <summary>
    ''' Inputs handed to the save worker. The constructor defaults FileFormat to Text, while
    ''' tsbSave_Click always passes the format chosen in the dialog.
    ''' </summary>
    Friend Class BGW_SaveEvaluationArgs
        Public Enum ExportType
            Text = 0
            PDF = 1
        End Enum

        Friend MonitoringPlan As MonitoringPlan
        Friend EvaluationTag As Range_Eval_RowTagData
        Friend FileName As String
        Friend FileFormat As ExportType

        Friend Sub New(mp As MonitoringPlan, data As Range_Eval_RowTagData, path As String, Optional ext As ExportType = ExportType.Text)
            Me.MonitoringPlan = mp
            Me.EvaluationTag = data
            Me.FileName = path
            Me.FileFormat = ext
        End Sub
    End Class

    ''' <summary>
    ''' Save worker output. BGW_WriteEvaluationComplete checks Successful for the error box and
    ''' SaveFilePath for the offer to open the file.
    ''' </summary>
    Friend Class BGW_SaveEvaluationResults
        Friend SaveFilePath As String
        Friend Successful As Boolean

        Public Sub New()
        End Sub
    End Class
    #End Region


    ''' <summary>
    ''' Its signature matches BackgroundWorker.ReportProgress(Integer), so AddressOf
    ''' bgw.ReportProgress binds to that overload when stored in the thread-static mProgressPassing.
    ''' </summary>
    Private Delegate Sub ProgressReportingDelegate(percent As Integer)

End Class
End Namespace
