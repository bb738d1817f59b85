' Builds load evaluations for each monitoring location in a monitoring plan and shows them in a
' grid with a detail display. It can also write level changes to a candidate plan file, or write
' one evaluation to a PDF. Setup stores the plan, quarter and folders and clears any earlier
' state. The Load button starts a background worker that parses the history folder and counts
' hours per load level. Its completion handler fills mevaldLoads, derives new normal and second
' level codes, and builds mMonitorLoadExport when a code changes. The save and PDF buttons each
' run their own worker, every worker is tracked in mBackGroundWorkers, and most toolbar buttons
' stay disabled until the matching completion handler runs.
Imports System.ComponentModel
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Common.General
Imports Lantarel.Breeze.QACertMain.MonitoringPlanEvaluations

Namespace Lantarel.Breeze.UI.Editors.QA
Public Class EvaluatorLoad

    'identifies which fields are shown in the grid
    Private Const MCONST_XCGFIELD_USPID As String = "USPID"
    ''' <summary>
    ''' Column keys double as cell keys when LoadEvaluationGrid fills rows, so renaming one changes
    ''' both the column and every cell lookup that uses it.
    ''' </summary>
    Private Const MCONST_XCGFIELD_UOM As String = "UOM"
    Private Const MCONST_XCGFIELD_START As String = "StartDate"
    Private Const MCONST_XCGFIELD_END As String = "EndDate"

    'identifies text rows entered into the grid by this control
    Private MCONST_XCGROW_NOEVALUATIONS As New Xceed.Grid.TextRow("No Load Evaluations")

    'the monitoring plan used to pull in data to evaluate
    Private mmpMonPlan As XmlMonPlan.MonitoringPlan

    'current selections for pulling up data to be evaluated
    Private mUnitID As String
    ''' <summary>
    ''' First date of the chosen quarter. The history window ends one hour before it, and unit-stack
    ''' configurations active on it are copied into the export plan.
    ''' </summary>
    Private mSelectedQuarterStart As Date
    ''' <summary>
    ''' Folder handed to the history loader on the load worker.
    ''' </summary>
    Private mHistoryFolder As String
    ''' <summary>
    ''' Target folder for the exported plan file; its parent is also the starting folder of the PDF
    ''' save dialog.
    ''' </summary>
    Private mCandidateFolder As String

    'contains all current evaluations based on active monitor loads
    Private mevaldLoads As New List(Of Load_Eval_RowTagData)

    'monitor load that is to be used to temporarily save work in the monitoring plan
    Private mMonitorLoadExport As XmlMonPlan.MonitoringPlan

    ' a list of background workers used to process the history data 
    Private mBackGroundWorkers As New List(Of BackgroundWorker)

    'a transit way to pass progress from the history parsing to the background workers
    ' Each worker thread holds its own value, so concurrent loads do not share it.
    <ThreadStatic()> Private Shared mProgressPassing As ProgressReportingDelegate

    'inner class used to hold load levels, and related current monitoring load evaluation data
    Friend Class Load_Eval_RowTagData
        ''' <summary>
        ''' Location whose monitoring load record was evaluated.
        ''' </summary>
        Friend USP As XmlMonPlan.IUnitStackPipe
        ''' <summary>
        ''' Monitoring load record in effect at the quarter's last hour; its boundaries, units and
        ''' level codes drive both the counts and the exported records.
        ''' </summary>
        Friend ExistingMonitorLoadData As XmlMonPlan.MonitoringLoadData
        ''' <summary>
        ''' Hourly counts per load level over the history window. It is Nothing when the record
        ''' began inside the quarter, and such entries are dropped by the completion handler.
        ''' </summary>
        Friend LoadLevelCountData As LoadLevelCountSummary

        ''' <summary>
        ''' Chart data built from the counts and a units label; shown by the detail display and
        ''' drawn into the PDF.
        ''' </summary>
        Friend LoadDisplayData As LoadEvaluation.LoadEvaluationDisplayData

    End Class

    ''' <summary>
    ''' Captured on the UI thread at click time; the load worker reads only these values, never the
    ''' control's fields.
    ''' </summary>
    Friend Class BGW_CreateLoadEvaluationArgs
        'inputs into the create plan background worker
        Friend MonitoringPlan As XmlMonPlan.MonitoringPlan
        Friend HistoryFolderPath As String
        Friend SelectedQuarterStart As Date

        Friend Sub New()
        End Sub
        Friend Sub New(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal historypath As String, ByVal quarterstart As Date)
            MonitoringPlan = mp
            HistoryFolderPath = historypath
            SelectedQuarterStart = quarterstart
        End Sub
    End Class

    ''' <summary>
    ''' Output of the load worker. Evaluations holds one entry per location whose load record was
    ''' found, including entries that got no counts.
    ''' </summary>
    Friend Class BGW_CreateLoadEvaluationResults
        'outputs from the create plan background worker
        Friend Evaluations As List(Of Load_Eval_RowTagData)

    End Class

    Friend Class BGW_SaveMPLoadEvaluationArgs

        'inputs into the save load evaluations to monitoring plan
        Friend ExportMonitoringPlan As XmlMonPlan.MonitoringPlan
        ''' <summary>
        ''' Location ID from Setup; it is used only to build the saved file name.
        ''' </summary>
        Friend USPID As String
        Friend CandidatesFolder As String
        ''' <summary>
        ''' Quarter whose year and quarter number begin the saved file name.
        ''' </summary>
        Friend SelectedQuarter As Date

        Friend Sub New()
        End Sub
        Friend Sub New(ByVal export As XmlMonPlan.MonitoringPlan, ByVal ID As String, ByVal candidatepath As String, ByVal quarter As Date)
            ExportMonitoringPlan = export
            USPID = ID
            CandidatesFolder = candidatepath
            SelectedQuarter = quarter
        End Sub

    End Class

    ''' <summary>
    ''' Output of the save worker. SaveFilePath is filled before the write is attempted, so
    ''' Successful, not the path, tells whether a file was written.
    ''' </summary>
    Friend Class BGW_SaveMPLoadEvaluationResults
        'outputs from the save load evaluations to monitoring plan
        Friend SaveFilePath As String
        Friend Successful As Boolean

    End Class

    ''' <summary>
    ''' Input for the PDF worker: the selected row's evaluation and the file chosen in the save
    ''' dialog.
    ''' </summary>
    Friend Class BGW_ExportEvalArgs
        Friend MonitoringPlan As XmlMonPlan.MonitoringPlan
        Friend EvaluationTag As Load_Eval_RowTagData
        Friend FileName As String

        Friend Sub New(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal data As Load_Eval_RowTagData, ByVal path As String)
            MonitoringPlan = mp
            EvaluationTag = data
            FileName = path

        End Sub

    End Class

    ''' <summary>
    ''' Output of the PDF worker. SaveFilePath is set only after SaveToFile returns without an
    ''' exception.
    ''' </summary>
    Friend Class BGW_ExportEvalResults

        Friend SaveFilePath As String
        Friend Successful As Boolean
    End Class

    'used by the background thread to update the progress bar of the control
    Private Delegate Sub ProgressReportingDelegate(ByVal percent As Integer)

    ''' <summary>
    ''' Designer setup runs first, then the grid and detail display fill their areas and the grid
    ''' columns are built once; later loads only clear rows.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        xcgLoadEvaluations.Dock = DockStyle.Fill
        fraLoadEvaluationDisplay.Dock = DockStyle.Fill
        ' Save MP starts hidden and appears only when a load produces level changes.
        InitializeToolStripItems()
        InitializeEvaluationGrid()

    End Sub

    Private Sub InitializeToolStripItems()
        tsbSaveMP.Visible = False
        tspbEvaluationProgress.Visible = False
    End Sub

    Private Sub InitializeEvaluationGrid()

        ' Clear wipes all columns and rows, so the four columns added below are the only ones.
        xcgLoadEvaluations.Clear()
        xcgLoadEvaluations.AllowCellNavigation = False
        xcgLoadEvaluations.SelectionMode = SelectionMode.One
        xcgLoadEvaluations.Trimming = StringTrimming.EllipsisCharacter
        xcgLoadEvaluations.ScrollBars = Xceed.Grid.GridScrollBars.None


        'setup the Column header row
        Dim headerrow As New Xceed.Grid.ColumnManagerRow
        ' The column header row is kept in FixedHeaderRows, which LoadEvaluationGrid never clears,
        ' unlike HeaderRows used for the empty-state text.
        headerrow.AllowCellNavigation = True
        headerrow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
        headerrow.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        xcgLoadEvaluations.FixedHeaderRows.Add(headerrow)

        'create all of the columns
        Dim xcoll As Xceed.Grid.Column

        xcoll = New Xceed.Grid.Column(MCONST_XCGFIELD_USPID)
        xcoll.Title = "Location ID"
        xcoll.ReadOnly = True
        xcoll.Width = 90
        xcgLoadEvaluations.Columns.Add(xcoll)

        xcoll = New Xceed.Grid.Column(MCONST_XCGFIELD_UOM)
        xcoll.Title = "Measurement"
        xcoll.ReadOnly = True
        xcoll.Width = 90
        xcgLoadEvaluations.Columns.Add(xcoll)

        ' Date-typed column so the format specifier applies; the minutes print as a literal 00, so
        ' only the hour is shown.
        xcoll = New Xceed.Grid.Column(MCONST_XCGFIELD_START, GetType(Date))
        xcoll.FormatSpecifier = "yyyy/MM/dd HH:00"
        xcoll.Title = "History Data Start"
        xcoll.ReadOnly = True
        xcoll.Width = 120
        xcgLoadEvaluations.Columns.Add(xcoll)

        xcoll = New Xceed.Grid.Column(MCONST_XCGFIELD_END, GetType(Date))
        xcoll.FormatSpecifier = "yyyy/MM/dd HH:00"
        xcoll.Title = "History Data End"
        xcoll.ReadOnly = True
        xcoll.Width = 120
        xcgLoadEvaluations.Columns.Add(xcoll)


    End Sub

    ''' <summary>
    ''' Call before using the toolbar. It tears down any running create or save workers, stores the
    ''' plan, location, quarter and folders, and resets the grid, display and export. A Nothing plan
    ''' disables the whole control until Setup is called again with a plan.
    ''' </summary>
    Public Sub Setup(ByVal mpMonPlan As XmlMonPlan.MonitoringPlan, ByVal uspID As String, ByVal firstDateInQuarter As Date, _
                       ByVal historyFolder As String, ByVal candidateFolder As String)

        ' Workers still listed here belong to an earlier Setup or load.
        If mBackGroundWorkers.Count > 0 Then

            While mBackGroundWorkers.Count > 0
                'clean up after the background worker was running.
                Dim bgWorker As BackgroundWorker = mBackGroundWorkers(0)
                RemoveHandler bgWorker.RunWorkerCompleted, AddressOf BGW_CreateLoadEvaluationComplete
                RemoveHandler bgWorker.ProgressChanged, AddressOf BGW_CreateLoadEvaluationProgress
                RemoveHandler bgWorker.DoWork, AddressOf BGW_CreateLoadEvaluationMain
                RemoveHandler bgWorker.RunWorkerCompleted, AddressOf BGW_SaveMPLoadEvaluationComplete
                RemoveHandler bgWorker.DoWork, AddressOf BGW_SaveMPLoadEvaluationMain
                mBackGroundWorkers.Remove(bgWorker)
                bgWorker.Dispose()
                bgWorker = Nothing
            End While

            ' Restores the toolbar, bar and cursor the way the detached completion handlers would
            ' have.
            tsbLoad.Enabled = True
            tsbNext.Enabled = True
            tsbPrevious.Enabled = True
            tsbSaveMP.Enabled = True
            tsbSaveEval.Enabled = True
            tspbEvaluationProgress.Visible = False
            tspbEvaluationProgress.Style = ProgressBarStyle.Blocks


            Me.Cursor = Cursors.Default
        End If

        mmpMonPlan = mpMonPlan
        mUnitID = uspID
        mSelectedQuarterStart = firstDateInQuarter
        mHistoryFolder = historyFolder
        mCandidateFolder = candidateFolder

        'check for a valid monitoring plan
        If mmpMonPlan Is Nothing Then
            ' Without a plan the view is cleared and the control disabled; the stored location,
            ' quarter and folders are kept.
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0052", "Cannot load load evaluator, Monitoring Plan is not supplied.")
            LoadEvaluation1.LoadEvaluationData = Nothing
            Me.Enabled = False
            Exit Sub
        End If
        Me.Enabled = True

        'clear out old evaluations and display
        mevaldLoads.Clear()
        ' With mevaldLoads empty, the grid rebuild below shows only the "No Load Evaluations" row.
        LoadEvaluation1.LoadEvaluationData = Nothing
        xcgLoadEvaluations.DataRows.Clear()
        LoadEvaluationGrid()

        'clear style of save toolstrip button
        mMonitorLoadExport = Nothing
        ' Any export built for a previous plan or quarter is dropped, so Save MP cannot write
        ' stale changes.
        tsbSaveMP.Visible = False
        tsbSaveEval.Enabled = False

    End Sub


    ''' <summary>
    ''' Rebuilds grid rows from mevaldLoads, then makes the last row current and selected and pushes
    ''' its display data to the detail view. With no usable rows it shows the empty-state text row
    ''' and clears the view.
    ''' </summary>
    Private Sub LoadEvaluationGrid()

        Dim evalCount As Integer = 0
        ' HeaderRows holds only the shared empty-state row, so clearing it removes an earlier "No
        ' Load Evaluations" message.
        xcgLoadEvaluations.HeaderRows.Clear()
        xcgLoadEvaluations.DataRows.Clear()

        Dim xcRow As Xceed.Grid.DataRow

        If mevaldLoads IsNot Nothing Then
            For Each loadtag As Load_Eval_RowTagData In mevaldLoads
                ' Entries missing the location, the load record or the counts are skipped, because
                ' the cell assignments below dereference all three.
                If loadtag.USP Is Nothing OrElse loadtag.ExistingMonitorLoadData Is Nothing OrElse _
                loadtag.LoadLevelCountData Is Nothing Then
                    Continue For
                End If

                xcRow = xcgLoadEvaluations.DataRows.AddNew
                ' The row Tag carries the whole evaluation, which selection changes and PDF export
                ' read back.
                xcRow.Tag = loadtag
                xcRow.Cells(MCONST_XCGFIELD_USPID).Value = loadtag.USP.ID_
                ' novalue is shown as dashes instead of the enum name.
                If loadtag.ExistingMonitorLoadData.MaximumLoadUnitsOfMeasureCode = XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.novalue Then
                    xcRow.Cells(MCONST_XCGFIELD_UOM).Value = "---"
                Else
                    xcRow.Cells(MCONST_XCGFIELD_UOM).Value = loadtag.ExistingMonitorLoadData.MaximumLoadUnitsOfMeasureCode.ToString
                End If
                xcRow.Cells(MCONST_XCGFIELD_START).Value = loadtag.LoadLevelCountData.HistoryStartTime
                xcRow.Cells(MCONST_XCGFIELD_END).Value = loadtag.LoadLevelCountData.HistoryEndTime

                xcRow.IsSelected = False
                evalCount += 1
                xcRow.EndEdit()

            Next
        End If

        ' evalCount counts rows actually added, not list entries, so a list made only of skipped
        ' entries still shows the empty-state row.
        If evalCount = 0 Then
            xcgLoadEvaluations.HeaderRows.Add(MCONST_XCGROW_NOEVALUATIONS)
            LoadEvaluation1.LoadEvaluationData = Nothing
        Else
            ' Clears the selection on every row except the last (indices 0 to Count-2); the last
            ' row is selected just below.
            For rowIndex As Integer = 0 To xcgLoadEvaluations.DataRows.Count - 2
                xcgLoadEvaluations.DataRows(rowIndex).IsSelected = False
            Next

            ' Making the last row current also gives Next and Previous their starting point.
            xcgLoadEvaluations.CurrentRow = xcgLoadEvaluations.DataRows(xcgLoadEvaluations.DataRows.Count - 1)
            If xcgLoadEvaluations.CurrentRow.CanBeSelected Then
                xcgLoadEvaluations.CurrentRow.IsSelected = True
            End If

            ' The detail view follows the current row; a row without an evaluation tag clears it.
            Dim loadtag As Load_Eval_RowTagData = TryCast(xcgLoadEvaluations.CurrentRow.Tag, Load_Eval_RowTagData)
            If loadtag IsNot Nothing Then
                LoadEvaluation1.LoadEvaluationData = loadtag.LoadDisplayData
            Else
                LoadEvaluation1.LoadEvaluationData = Nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' Resets the list and view before the worker starts, so the grid shows the empty-state row
    ''' during the run. Load, Next, Previous and PDF export stay disabled and Save MP stays hidden
    ''' until the completion handler.
    ''' </summary>
    Private Sub tsbLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbLoad.Click

        Me.Cursor = Cursors.WaitCursor
        tsbSaveMP.Visible = False
        tsbSaveEval.Enabled = False
        tsbNext.Enabled = False
        tsbPrevious.Enabled = False
        tsbLoad.Enabled = False
        LoadEvaluation1.LoadEvaluationData = Nothing
        mevaldLoads.Clear()
        LoadEvaluationGrid()

        ' Progress is on because parse progress is forwarded to the bar. Cancellation is off, so
        ' the only way to abandon a run is Setup detaching its handlers.
        Dim bgWorker As New BackgroundWorker
        bgWorker.WorkerReportsProgress = True
        bgWorker.WorkerSupportsCancellation = False
        mBackGroundWorkers.Add(bgWorker)
        AddHandler bgWorker.DoWork, AddressOf BGW_CreateLoadEvaluationMain
        AddHandler bgWorker.RunWorkerCompleted, AddressOf BGW_CreateLoadEvaluationComplete
        AddHandler bgWorker.ProgressChanged, AddressOf BGW_CreateLoadEvaluationProgress

        ' Arguments are captured now, so the run evaluates the plan and folders current at the
        ' click.
        Dim args As New BGW_CreateLoadEvaluationArgs(mmpMonPlan, mHistoryFolder, mSelectedQuarterStart)

        tspbEvaluationProgress.Value = 0
        tspbEvaluationProgress.Visible = True
        bgWorker.RunWorkerAsync(args)

    End Sub

    ''' <summary>
    ''' Runs on a worker thread and touches no controls; results go back through e.Result. It parses
    ''' the history folder, then handles each location that has a load record valid at the quarter's
    ''' last hour. For each one it walks back to the earliest contiguous record with the same units
    ''' and counts hourly load levels from there up to the hour before the quarter.
    ''' </summary>
    Private Sub BGW_CreateLoadEvaluationMain(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        Dim bgWorker As BackgroundWorker = TryCast(sender, BackgroundWorker)
        Dim arg As BGW_CreateLoadEvaluationArgs = TryCast(e.Argument, BGW_CreateLoadEvaluationArgs)
        Dim results As New BGW_CreateLoadEvaluationResults

        ' A Nothing result makes the completion handler show that evaluations could not be
        ' created.
        If bgWorker Is Nothing OrElse arg Is Nothing OrElse arg.MonitoringPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0053", "Invalid arguments used for creating load evaluations.")
            e.Result = Nothing
            Exit Sub
        End If

        bgWorker.ReportProgress(0)
        ' The loader's Folder raises parse progress events and returns whether all files parsed.
        Dim historyLoader As New HistoryDataLoader(arg.HistoryFolderPath)
        Dim parseFileSuccessful As Boolean = False
        Try
            ' The thread-static delegate lets HistoryFolderParseProgress, which has no reference
            ' to this worker, report to it while ParseFiles runs on this thread.
            mProgressPassing = New ProgressReportingDelegate(AddressOf bgWorker.ReportProgress)
            AddHandler historyLoader.Folder.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress
            parseFileSuccessful = historyLoader.Folder.ParseFiles
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0054", String.Format("Error in parsing history folder: {0}.", ex.Message))
            ' Setting the loader to Nothing marks the parse as failed for the check below and
            ' skips removing the handler.
            historyLoader = Nothing
        Finally
            ' Cleared in Finally so later parse events on this thread find no delegate and report
            ' nothing.
            mProgressPassing = Nothing
            If historyLoader IsNot Nothing Then
                RemoveHandler historyLoader.Folder.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress
            End If
        End Try

        ' A failed parse ends the run with no result; the completion handler then reports the
        ' failure.
        If parseFileSuccessful = False OrElse historyLoader Is Nothing Then
            e.Result = Nothing
            Exit Sub
        End If

        ' Evaluation point: the last date-time of the quarter rounded to a whole hour (3600
        ' seconds). Each location's active load record is looked up at this time.
        Dim calcDate As Date = CalendarRoutines.CurrentIntegralTime(CalendarRoutines.GetLastDateTimeInQuarter _
                                                                    (arg.SelectedQuarterStart), 3600, False)

        ' History window end: one hour before the quarter's first hour, so only hours before the
        ' selected quarter are counted. For example, a quarter starting at hour 0 of its first day
        ' gives a window ending at hour 23 of the previous day.
        Dim historydatetime As Date = arg.SelectedQuarterStart.AddHours(-1)

        Dim evalList As New List(Of Load_Eval_RowTagData)
        Dim loadtag As Load_Eval_RowTagData = Nothing

        For Each usp As XmlMonPlan.IUnitStackPipe In arg.MonitoringPlan.UnitsStacksPipes_
            Dim mload As XmlMonPlan.MonitoringLoadData = usp.FindMonitorLoad_(calcDate)
            ' A record with novalue units is treated like a missing record and reported instead of
            ' evaluated.
            If mload IsNot Nothing AndAlso mload.MaximumLoadUnitsOfMeasureCode <> XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.novalue Then
                loadtag = New Load_Eval_RowTagData()
                loadtag.USP = usp
                loadtag.ExistingMonitorLoadData = mload

                ' The counting window starts at this record's begin hour and may move earlier in
                ' the walk below.
                Dim runningTestBeginDate As Date = mload.BeginDateHour_
                ' A record one hour earlier with different units cannot extend the window, so it
                ' ends the walk at once.
                Dim previousLoad As XmlMonPlan.MonitoringLoadData = usp.FindMonitorLoad_(runningTestBeginDate.AddHours(-1))
                If previousLoad IsNot Nothing AndAlso previousLoad.MaximumLoadUnitsOfMeasureCode <> mload.MaximumLoadUnitsOfMeasureCode Then
                    previousLoad = Nothing
                End If
                ' Walk back: look up the record in effect one hour before the current begin hour;
                ' while it has the same units, adopt its begin hour and repeat. For example, with
                ' A current, B before it and C before B, where A and B are MW and C is klb/hr, the
                ' walk stops at B's begin hour. A gap or a change of units ends the walk.
                While previousLoad IsNot Nothing
                    runningTestBeginDate = previousLoad.BeginDateHour_
                    previousLoad = usp.FindMonitorLoad_(runningTestBeginDate.AddHours(-1))
                    If previousLoad IsNot Nothing AndAlso (previousLoad.MaximumLoadUnitsOfMeasureCode <> _
                                                           mload.MaximumLoadUnitsOfMeasureCode) Then
                        previousLoad = Nothing
                    End If
                End While
                'to avoid datagaps
                If (runningTestBeginDate < historydatetime) Then
                    ' Counts are made only when the window start lies before the history end. A
                    ' record that began inside the quarter has no earlier history, so it gets no
                    ' counts and a critical message instead. Missing boundaries are passed as 0
                    ' through GetValueOrDefault.
                    loadtag.LoadLevelCountData = GetLoadIntervalCounts(arg.MonitoringPlan.ORISCode_, _
                             usp.ID_, historyLoader, _
                             loadtag.ExistingMonitorLoadData.LowerOperationBoundary_.GetValueOrDefault(), _
                             loadtag.ExistingMonitorLoadData.UpperOperationBoundary_.GetValueOrDefault(), _
                             historydatetime, runningTestBeginDate)
                    Dim uomText As String = Nothing
                    ' Units label for the chart; a code other than the three listed leaves it
                    ' Nothing.
                    Select Case mload.MaximumLoadUnitsOfMeasureCode
                        Case XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.KLBHR
                            uomText = "klb/hr"
                        Case XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.MMBTUHR
                            uomText = "mmBtu/hr"
                        Case XmlMonPlan.MaximumLoadUnitsOfMeasureCodeType.MW
                            uomText = "MW"
                    End Select

                    loadtag.LoadDisplayData = New LoadEvaluation.LoadEvaluationDisplayData(loadtag.LoadLevelCountData, uomText)
                Else
                    ' The entry is still added below without counts; the completion handler treats
                    ' it as a failed evaluation.
                    loadtag.LoadLevelCountData = Nothing
                    loadtag.LoadDisplayData = Nothing
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0055", _
                                 String.Format("The historical retrieval end date {0:yyyy-MM-dd HH:00} " & _
                                               "for load data is prior to the effective start of {1:yyyy-MM-dd HH:00} " & _
                                               "of the monitoring load data with UOM of '{2}'.", _
                                               historydatetime, runningTestBeginDate, _
                                               loadtag.ExistingMonitorLoadData.MaximumLoadUnitsOfMeasureCode.ToString))

                End If

                ' Entries with and without counts both go back, so the UI thread can report the
                ' incomplete ones.
                evalList.Add(loadtag)
            Else
                ' Locations with no usable record at the evaluation point get no entry at all.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0056", _
                     String.Format("Unable to find Monitor Load Data for USP '{0}' at {1:yyyy-MM-dd HH:00}.", usp.ID_, calcDate))
            End If
        Next

        ' Sets the bar to 100 after the per-location loop, which reports no progress of its own.
        bgWorker.ReportProgress(100)

        results.Evaluations = evalList
        e.Result = results

    End Sub

    Private Sub BGW_CreateLoadEvaluationProgress(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        ' BackgroundWorker raises ProgressChanged through the synchronization context captured at
        ' RunWorkerAsync, which here is the UI thread, so the bar is set directly.
        tspbEvaluationProgress.Value = e.ProgressPercentage
    End Sub

    Private Sub HistoryFolderParseProgress(ByVal sender As Object, ByVal e As HistoryFileParsedEvent)
        ' Parse percentages are scaled to 0-80; for example, 50 percent parsed shows as 40, and
        ' the worker's final report fills the bar to 100.
        If mProgressPassing IsNot Nothing Then

            'just to provide a buffer to keep the progress bar from prematurely extending
            mProgressPassing.Invoke(CInt(e.PercentDone * 0.8))
        Else
            'we could raise a message here, but if we get called here from another thread when 
            'unhandling, we could potentially hang up the process, which is bad because we may be 
            'trying to close this thread up.
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread when the load worker ends. It accepts results only from a worker still
    ''' tracked and keeps entries that have both a record and counts. For each kept entry it derives
    ''' normal and second level codes and, where they differ from the record, adds a split record
    ''' pair to mMonitorLoadExport. It then rebuilds the grid and re-enables the toolbar.
    ''' </summary>
    Private Sub BGW_CreateLoadEvaluationComplete(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

        ' Result is read only when Error is Nothing, because RunWorkerCompletedEventArgs.Result
        ' throws when DoWork failed. An exception in the worker therefore shows as "Unable to
        ' create load evaluations."
        Dim results As BGW_CreateLoadEvaluationResults = If(e.Error Is Nothing, TryCast(e.Result, BGW_CreateLoadEvaluationResults), Nothing)
        Dim bgWorker As BackgroundWorker = TryCast(sender, BackgroundWorker)

        ' A worker removed by Setup is no longer listed, so its results are ignored.
        If mBackGroundWorkers.Contains(bgWorker) Then

            'verify that the results are there.
            If results Is Nothing OrElse results.Evaluations Is Nothing OrElse results.Evaluations.Count = 0 Then
                MsgBox("Unable to create load evaluations.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Else
                ' One entry without counts raises the error box, but the other entries are still
                ' kept and shown.
                Dim allLoaded As Boolean = True
                For Each eval In results.Evaluations
                    If eval.ExistingMonitorLoadData Is Nothing OrElse eval.LoadLevelCountData Is Nothing Then
                        allLoaded = False
                    Else
                        mevaldLoads.Add(eval)

                    End If
                Next
                If allLoaded = False Then
                    MsgBox("Error in evaluating load data.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                End If

            End If
        End If

        'remove the background worker
        If bgWorker IsNot Nothing Then
            ' Detaches this worker's handlers and drops it from tracking; Setup no longer needs to
            ' clean it up.
            RemoveHandler bgWorker.DoWork, AddressOf BGW_CreateLoadEvaluationMain
            RemoveHandler bgWorker.RunWorkerCompleted, AddressOf BGW_CreateLoadEvaluationComplete
            RemoveHandler bgWorker.ProgressChanged, AddressOf BGW_CreateLoadEvaluationProgress

            mBackGroundWorkers.Remove(bgWorker)
        Else
            ' Reached only when the sender is not a BackgroundWorker.
            MessageRaising.RaiseMessage(SeverityLevel.Debugging, "BUIQA-0057", "Lost reference to background worker, this should not happen!")
        End If

        ' The export is rebuilt from mevaldLoads on every completed load.
        mMonitorLoadExport = Nothing

        'determine - as part of the completion of the background worker, what to send into the monitoring plan
        'the additional stump of code was due to a desire to ensure that the grid would reset after the process
        'is complete.  This prevent some sync issues when the user uses the prev/next buttons.
        'Also reduces delays in processing if the buttons are addressed before the async run is complete.

        For Each eval In mevaldLoads

            ' Hour counts per level over the history window; the Low count is held in
            ' sampledLoadLevelCount.
            Dim sampledLoadLevelCount As Integer = eval.LoadLevelCountData.LoadCount(LoadLevelCountSummary.LoadLevelEnum.Low)
            Dim middleLoadLevelCount As Integer = eval.LoadLevelCountData.LoadCount(LoadLevelCountSummary.LoadLevelEnum.Mid)
            Dim highLoadLevelCount As Integer = eval.LoadLevelCountData.LoadCount(LoadLevelCountSummary.LoadLevelEnum.High)

            ' Both codes start as the record's values and change only where a level strictly wins
            ' below. For example, Low 10, Mid 25, High 5 gives Mid as normal, then High 5 against
            ' Low 10 gives Low as second. With Low 10, Mid 10, High 5 nothing wins outright and
            ' the normal code stays as recorded.
            Dim pdLoadCode As XmlMonPlan.LevelCodeType = eval.ExistingMonitorLoadData.NormalLevelCode
            Dim sdLoadCode As XmlMonPlan.LevelCodeType = eval.ExistingMonitorLoadData.SecondLevelCode

            'determine the most popular sampled level
            If highLoadLevelCount > middleLoadLevelCount AndAlso highLoadLevelCount > sampledLoadLevelCount Then
                pdLoadCode = XmlMonPlan.LevelCodeType.High
            ElseIf middleLoadLevelCount > highLoadLevelCount AndAlso middleLoadLevelCount > sampledLoadLevelCount Then
                pdLoadCode = XmlMonPlan.LevelCodeType.Mid
            ElseIf sampledLoadLevelCount > highLoadLevelCount AndAlso sampledLoadLevelCount > middleLoadLevelCount Then
                pdLoadCode = XmlMonPlan.LevelCodeType.Low
            End If

            'determine the second set value
            Select Case pdLoadCode
                ' The second level is the larger of the two remaining counts. A tie between them,
                ' or a normal code outside these three cases, keeps the recorded second code.
                Case XmlMonPlan.LevelCodeType.Low
                    If highLoadLevelCount > middleLoadLevelCount Then
                        sdLoadCode = XmlMonPlan.LevelCodeType.High
                    ElseIf middleLoadLevelCount > highLoadLevelCount Then
                        sdLoadCode = XmlMonPlan.LevelCodeType.Mid
                    End If
                Case XmlMonPlan.LevelCodeType.Mid
                    If highLoadLevelCount > sampledLoadLevelCount Then
                        sdLoadCode = XmlMonPlan.LevelCodeType.High
                    ElseIf sampledLoadLevelCount > highLoadLevelCount Then
                        sdLoadCode = XmlMonPlan.LevelCodeType.Low
                    End If
                Case XmlMonPlan.LevelCodeType.High
                    If middleLoadLevelCount > sampledLoadLevelCount Then
                        sdLoadCode = XmlMonPlan.LevelCodeType.Mid
                    ElseIf sampledLoadLevelCount > middleLoadLevelCount Then
                        sdLoadCode = XmlMonPlan.LevelCodeType.Low
                    End If
            End Select

            'if the load levels changed, then create a monitor load data and export the change over into the monitoring plan
            '!! It could be that these conditions are not met because of a change in monitor catigory

            If (eval.ExistingMonitorLoadData.NormalLevelCode <> XmlMonPlan.LevelCodeType.None AndAlso _
               eval.ExistingMonitorLoadData.NormalLevelCode <> pdLoadCode) OrElse _
              (eval.ExistingMonitorLoadData.SecondLevelCode <> XmlMonPlan.LevelCodeType.None AndAlso _
               eval.ExistingMonitorLoadData.SecondLevelCode <> sdLoadCode) Then

                'set up the monitoring plan export if it was not already done
                If mMonitorLoadExport Is Nothing Then
                    ' Created on the first changed entry and reused for the rest. The change test
                    ' around it passes only when a recorded code is not None and differs from the
                    ' derived one, so a None code never causes an export.
                    mMonitorLoadExport = New XmlMonPlan.MonitoringPlan
                    'copy over as much of the monitoring plan as possible
                    mMonitorLoadExport.ORISCode = mmpMonPlan.ORISCode
                    ' Plan-level fields are copied by assignment; locations and records are added
                    ' separately below.
                    mMonitorLoadExport.Version = mmpMonPlan.Version
                    mMonitorLoadExport.noNamespaceSchemaLocation = mmpMonPlan.noNamespaceSchemaLocation
                    mMonitorLoadExport.MonitoringPlanCommentData = mmpMonPlan.MonitoringPlanCommentData

                    'setup the stacks and unit configuration for the export monitoring plan.
                    Dim usedStackPipes As New List(Of String)
                    ' Only configurations active on the quarter's first date are copied, and each
                    ' stack pipe they reference is gathered for the next loop.
                    If mmpMonPlan.UnitStackConfigurationData IsNot Nothing Then
                        For Each usc As XmlMonPlan.UnitStackConfigurationData In mmpMonPlan.UnitStackConfigurationData
                            If usc.IsConfigurationActive_(mSelectedQuarterStart) Then
                                Dim usc_copy As New XmlMonPlan.UnitStackConfigurationData
                                usc_copy.EndDate = usc.EndDate
                                usc_copy.BeginDate = usc.BeginDate
                                usc_copy.StackPipeID = usc.StackPipeID
                                usc_copy.UnitID = usc.UnitID
                                mMonitorLoadExport.UnitStackConfigurationData.Add(usc_copy)

                                ' usedStackPipes holds each stack pipe ID once, even when several
                                ' units share it.
                                If usedStackPipes.Contains(usc_copy.StackPipeID) = False Then
                                    usedStackPipes.Add(usc_copy.StackPipeID)
                                End If

                            End If
                        Next
                    End If

                    ' Each referenced stack pipe becomes an export location with its active and
                    ' retire dates; the FindStackPipe_ check stops it being added twice.
                    For Each stackPipeID In usedStackPipes
                        If mMonitorLoadExport.FindStackPipe_(stackPipeID) Is Nothing Then
                            Dim copy_src As XmlMonPlan.StackPipeData = mmpMonPlan.FindStackPipe_(stackPipeID)
                            Dim copy_dest As XmlMonPlan.StackPipeData = TryCast(mMonitorLoadExport.AddMonitorLocation_(stackPipeID), XmlMonPlan.StackPipeData)
                            ' The dates are copied only when the added location really is a stack
                            ' pipe.
                            If copy_dest IsNot Nothing Then
                                copy_dest.ActiveDate = copy_src.ActiveDate
                                copy_dest.RetireDate = copy_src.RetireDate
                            End If

                        End If
                    Next

                End If

                ' The evaluated location may already be in the export, for example as a stack pipe
                ' added by the configuration copy, so it is looked up before being added.
                Dim export_usp As XmlMonPlan.IUnitStackPipe = mMonitorLoadExport.FindUnitStackPipe_(eval.USP.ID_)
                'setup the usp if not already setup
                If export_usp Is Nothing Then
                    export_usp = mMonitorLoadExport.AddMonitorLocation_(eval.USP.ID_)

                    'copy over the active dates
                    If export_usp.IsUnit_ Then
                        ' Units get their non-load-based indicator and stack pipes their active
                        ' and retire dates; nothing else of the location is copied here.
                        Dim export_unit As XmlMonPlan.UnitData = TryCast(export_usp, XmlMonPlan.UnitData)
                        Dim lookup_unit As XmlMonPlan.UnitData = mmpMonPlan.FindUnit_(export_usp.ID_)
                        If export_unit IsNot Nothing AndAlso lookup_unit IsNot Nothing Then
                            export_unit.NonLoadBasedIndicator = lookup_unit.NonLoadBasedIndicator
                        End If
                    Else
                        Dim export_pipe As XmlMonPlan.StackPipeData = TryCast(export_usp, XmlMonPlan.StackPipeData)
                        Dim lookup_pipe As XmlMonPlan.StackPipeData = mmpMonPlan.FindStackPipe_(export_usp.ID_)
                        If export_pipe IsNot Nothing AndAlso lookup_pipe IsNot Nothing Then
                            export_pipe.ActiveDate = lookup_pipe.ActiveDate
                            export_pipe.RetireDate = lookup_pipe.RetireDate
                        End If
                    End If
                End If

                ' The existing record is split in two. priorMon keeps the old level codes and ends
                ' at the last counted hour; postMon starts the next hour with the derived codes.
                ' Both start as field copies of the existing record.
                Dim priorMon As New XmlMonPlan.MonitoringLoadData
                Dim postMon As New XmlMonPlan.MonitoringLoadData

                priorMon.BeginDate = eval.ExistingMonitorLoadData.BeginDate
                postMon.BeginDate = eval.ExistingMonitorLoadData.BeginDate
                priorMon.BeginHour = eval.ExistingMonitorLoadData.BeginHour
                postMon.BeginHour = eval.ExistingMonitorLoadData.BeginHour

                priorMon.EndDate = eval.ExistingMonitorLoadData.EndDate
                postMon.EndDate = eval.ExistingMonitorLoadData.EndDate
                priorMon.EndHour = eval.ExistingMonitorLoadData.EndHour
                postMon.EndHour = eval.ExistingMonitorLoadData.EndHour

                priorMon.LoadAnalysisDate = eval.ExistingMonitorLoadData.LoadAnalysisDate
                postMon.LoadAnalysisDate = eval.ExistingMonitorLoadData.LoadAnalysisDate
                priorMon.LowerOperationBoundary = eval.ExistingMonitorLoadData.LowerOperationBoundary
                postMon.LowerOperationBoundary = eval.ExistingMonitorLoadData.LowerOperationBoundary
                priorMon.MaximumLoadUnitsOfMeasureCode = eval.ExistingMonitorLoadData.MaximumLoadUnitsOfMeasureCode
                postMon.MaximumLoadUnitsOfMeasureCode = eval.ExistingMonitorLoadData.MaximumLoadUnitsOfMeasureCode
                priorMon.MaximumLoadValue = eval.ExistingMonitorLoadData.MaximumLoadValue
                postMon.MaximumLoadValue = eval.ExistingMonitorLoadData.MaximumLoadValue
                priorMon.NormalLevelCode = eval.ExistingMonitorLoadData.NormalLevelCode
                postMon.NormalLevelCode = eval.ExistingMonitorLoadData.NormalLevelCode
                priorMon.SecondLevelCode = eval.ExistingMonitorLoadData.SecondLevelCode
                postMon.SecondLevelCode = eval.ExistingMonitorLoadData.SecondLevelCode
                priorMon.SecondNormalIndicator = eval.ExistingMonitorLoadData.SecondNormalIndicator
                postMon.SecondNormalIndicator = eval.ExistingMonitorLoadData.SecondNormalIndicator
                priorMon.UpperOperationBoundary = eval.ExistingMonitorLoadData.UpperOperationBoundary
                postMon.UpperOperationBoundary = eval.ExistingMonitorLoadData.UpperOperationBoundary

                'setup the prior load for export
                priorMon.EndDate = String.Format("{0:yyyy-MM-dd}", eval.LoadLevelCountData.HistoryEndTime.Date)
                ' For example, a history end at hour 23 makes priorMon end that day at hour 23 and
                ' postMon begin at hour 0 of the next day, which is also postMon's load analysis
                ' date.
                priorMon.EndHour = eval.LoadLevelCountData.HistoryEndTime.Hour.ToString

                postMon.BeginDate = eval.LoadLevelCountData.HistoryEndTime.AddHours(1).Date
                postMon.BeginHour = eval.LoadLevelCountData.HistoryEndTime.AddHours(1).Hour.ToString
                postMon.LoadAnalysisDate = String.Format("{0:yyyy-MM-dd}", postMon.BeginDate)

                ' Codes that are None on the record stay None on the new record.
                If postMon.NormalLevelCode <> XmlMonPlan.LevelCodeType.None Then
                    postMon.NormalLevelCode = pdLoadCode
                End If
                If postMon.SecondLevelCode <> XmlMonPlan.LevelCodeType.None Then
                    postMon.SecondLevelCode = sdLoadCode
                End If

                ' Both records are appended to the location, so repeated changed entries for one
                ' location add pairs in list order.
                If (export_usp IsNot Nothing) Then
                    export_usp.MonitoringLoadData().Add(priorMon)
                    export_usp.MonitoringLoadData().Add(postMon)
                End If

            End If

        Next

        'allow for save
        If mMonitorLoadExport IsNot Nothing Then
            ' Save MP appears only when at least one entry produced a record pair.
            tsbSaveMP.Visible = True
        End If

        xcgLoadEvaluations.DataRows.Clear()
        LoadEvaluationGrid()
        xcgLoadEvaluations.Focus()

        tspbEvaluationProgress.Visible = False

        ' The PDF export button is not re-enabled here; SelectedRowsChanged enables it when a row
        ' with evaluation data is selected.
        tsbLoad.Enabled = True
        tsbNext.Enabled = True
        tsbPrevious.Enabled = True

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Keeps the detail view and PDF export button in step with the selected row; with nothing
    ''' selected both are left as they are.
    ''' </summary>
    Private Sub xcgLoadEvaluations_SelectedRowsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles xcgLoadEvaluations.SelectedRowsChanged

        If xcgLoadEvaluations.SelectedRows.Count > 0 Then
            Dim rowTag As Load_Eval_RowTagData = TryCast(xcgLoadEvaluations.SelectedRows(0).Tag, Load_Eval_RowTagData)
            If rowTag IsNot Nothing Then
                LoadEvaluation1.LoadEvaluationData = rowTag.LoadDisplayData
                tsbSaveEval.Enabled = True
            Else
                LoadEvaluation1.LoadEvaluationData = Nothing
                tsbSaveEval.Enabled = False
            End If
        End If

    End Sub

    Private Sub tsbNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbNext.Click

        ' Moves the current row and selection one data row down and stops at the last row; the
        ' selection change then updates the detail view.
        Dim CurrentDataRow As Xceed.Grid.DataRow = TryCast(xcgLoadEvaluations.CurrentRow, Xceed.Grid.DataRow)
        If CurrentDataRow IsNot Nothing Then
            Dim CurrentIndex As Integer = xcgLoadEvaluations.DataRows.IndexOf(CurrentDataRow)
            If CurrentIndex < xcgLoadEvaluations.DataRows.Count - 1 Then
                CurrentDataRow.IsSelected = False
                CurrentDataRow = xcgLoadEvaluations.DataRows(CurrentIndex + 1)
                If CurrentDataRow.CanBeSelected Then
                    CurrentDataRow.IsSelected = True
                End If
                If CurrentDataRow.CanBeCurrent Then
                    xcgLoadEvaluations.CurrentRow = CurrentDataRow
                End If
                CurrentDataRow.BringIntoView()
            End If
        End If

    End Sub

    Private Sub tsbPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbPrevious.Click

        ' Moves the current row and selection one data row up and stops at the first row.
        Dim CurrentDataRow As Xceed.Grid.DataRow = TryCast(xcgLoadEvaluations.CurrentRow, Xceed.Grid.DataRow)
        If CurrentDataRow IsNot Nothing Then
            Dim CurrentIndex As Integer = xcgLoadEvaluations.DataRows.IndexOf(CurrentDataRow)
            If CurrentIndex > 0 Then
                CurrentDataRow.IsSelected = False
                CurrentDataRow = xcgLoadEvaluations.DataRows(CurrentIndex - 1)
                If CurrentDataRow.CanBeSelected Then
                    CurrentDataRow.IsSelected = True
                End If
                If CurrentDataRow.CanBeCurrent Then
                    xcgLoadEvaluations.CurrentRow = CurrentDataRow
                End If
                CurrentDataRow.BringIntoView()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only when a load produced level changes; the worker writes the export plan object built
    ''' by the load completion handler.
    ''' </summary>
    Private Sub tsbSaveMP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbSaveMP.Click

        If mMonitorLoadExport IsNot Nothing Then
            Me.Cursor = Cursors.WaitCursor
            tsbSaveMP.Enabled = False
            tsbSaveEval.Enabled = False
            tsbNext.Enabled = False
            tsbPrevious.Enabled = False
            tsbLoad.Enabled = False

            Dim bgWorker As New BackgroundWorker
            bgWorker.WorkerReportsProgress = False
            bgWorker.WorkerSupportsCancellation = False

            AddHandler bgWorker.DoWork, AddressOf BGW_SaveMPLoadEvaluationMain
            AddHandler bgWorker.RunWorkerCompleted, AddressOf BGW_SaveMPLoadEvaluationComplete

            ' The file name uses the location ID from Setup, not the locations that were
            ' evaluated.
            Dim args As New BGW_SaveMPLoadEvaluationArgs(mMonitorLoadExport, mUnitID, _
                                                         mCandidateFolder, mSelectedQuarterStart)

            mBackGroundWorkers.Add(bgWorker)
            ' Marquee style because this worker reports no progress.
            tspbEvaluationProgress.Style = ProgressBarStyle.Marquee
            tspbEvaluationProgress.Visible = True
            bgWorker.RunWorkerAsync(args)
        End If
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. It makes sure the candidate folder exists, builds a time-stamped
    ''' file name and writes the export plan as XML through MonPlanWrapper. Successful stays False
    ''' on any failure, and the completion handler reports it.
    ''' </summary>
    Private Sub BGW_SaveMPLoadEvaluationMain(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        Dim bgWorker As BackgroundWorker = TryCast(sender, BackgroundWorker)
        Dim arg As BGW_SaveMPLoadEvaluationArgs = TryCast(e.Argument, BGW_SaveMPLoadEvaluationArgs)
        Dim results As New BGW_SaveMPLoadEvaluationResults
        results.Successful = False

        If bgWorker Is Nothing OrElse arg Is Nothing OrElse arg.ExportMonitoringPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0058", "Invalid arguments used for saving load evaluations.")
            e.Result = results
            Exit Sub
        End If

        'check for structure
        Try
            ' A folder that cannot be created ends the run as unsuccessful with a critical
            ' message.
            If System.IO.Directory.Exists(arg.CandidatesFolder) = False Then
                System.IO.Directory.CreateDirectory(arg.CandidatesFolder)
            End If
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0059", String.Format("Unable to create system paths for evaluation generations: {0}.", ex.Message))
            e.Result = results
            Exit Sub

        End Try

        'create file name
        Dim filename As String = ""
        ' Name pattern: year, "Q", quarter number, ORIS code and location ID, then " MP Load Eval
        ' gen" and the save time. A '*' in the ID becomes 'X' and the time uses dots, because
        ' Windows file names allow neither '*' nor ':'. For example, an ID of '*CS1' yields
        ' 'XCS1'.
        Dim saveDate As Date = Now()
        filename = String.Format("{0}Q{1}_{2}_{3} MP Load Eval gen{4}.xml", _
                                 arg.SelectedQuarter.Year, _
                                 CalendarRoutines.GetQuarterNumber(arg.SelectedQuarter), _
                                 arg.ExportMonitoringPlan.ORISCode_, _
                                 arg.USPID.Replace("*"c, "X"c), _
                                 saveDate.ToString("yyyy-MM-dd HH.mm.ss"))

        Dim mpWrapper As New XmlMonPlan.MonPlanWrapper(arg.ExportMonitoringPlan)
        results.SaveFilePath = arg.CandidatesFolder & "\" & filename
        ' Success depends only on WriteToFile returning True.
        If mpWrapper.WriteToFile(results.SaveFilePath) Then
            results.Successful = True
        End If


        e.Result = results

    End Sub

    ''' <summary>
    ''' Runs on the UI thread when the save worker ends. It shows an error box for a failed tracked
    ''' run, detaches and untracks the sender, and restores the toolbar and cursor. It offers to
    ''' open the file only when the write succeeded and the file exists.
    ''' </summary>
    Private Sub BGW_SaveMPLoadEvaluationComplete(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

        Dim results As BGW_SaveMPLoadEvaluationResults = If(e.Error Is Nothing, TryCast(e.Result, BGW_SaveMPLoadEvaluationResults), Nothing)
        Dim bgWorker As BackgroundWorker = TryCast(sender, BackgroundWorker)

        ' A run for a worker Setup has already removed shows no error box.
        If mBackGroundWorkers.Contains(bgWorker) Then

            'verify that the results are there.
            If results Is Nothing OrElse results.Successful = False Then
                MsgBox("Error in saving load evaluations to file.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            End If

        End If

        'remove the background worker
        If bgWorker IsNot Nothing Then
            RemoveHandler bgWorker.DoWork, AddressOf BGW_SaveMPLoadEvaluationMain
            RemoveHandler bgWorker.RunWorkerCompleted, AddressOf BGW_SaveMPLoadEvaluationComplete
            mBackGroundWorkers.Remove(bgWorker)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Debugging, "BUIQA-0061", "Lost reference to background worker, this should not happen!")
        End If

        'reset the wait cursor.
        tspbEvaluationProgress.Style = ProgressBarStyle.Blocks
        tspbEvaluationProgress.Visible = False
        tsbLoad.Enabled = True
        tsbPrevious.Enabled = True
        tsbNext.Enabled = True
        tsbSaveMP.Enabled = True
        tsbSaveEval.Enabled = True
        Me.Cursor = Cursors.Default

        'check for the load evaluations file
        If results IsNot Nothing AndAlso results.Successful = True AndAlso _
        System.IO.File.Exists(results.SaveFilePath) Then

            'if the file exists, then pop up a question box and allow for the user to look at the file.
            If MsgBox("View load evaluations' file?", MsgBoxStyle.YesNo, My.Application.Info.ProductName) = MsgBoxResult.Yes Then
                UtilityMethods.OpenFileWithApp(results.SaveFilePath, Me.Handle.ToInt32())
            End If
        End If

    End Sub

    ''' <summary>
    ''' Exports the selected row's evaluation to a PDF chosen in a save dialog that starts in the
    ''' candidate folder's parent. Nothing happens without a selected row carrying evaluation data,
    ''' or when the dialog is cancelled.
    ''' </summary>
    Private Sub tsbSaveEval_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbSaveEval.Click

        Dim load_eval_rowtag As Load_Eval_RowTagData = Nothing

        If xcgLoadEvaluations.SelectedRows.Count > 0 Then
            load_eval_rowtag = TryCast(xcgLoadEvaluations.SelectedRows(0).Tag, Load_Eval_RowTagData)
        End If

        If load_eval_rowtag IsNot Nothing Then
            Dim info As New IO.DirectoryInfo(mCandidateFolder)
            dialSave.DefaultExt = "pdf"
            dialSave.Filter = "PDF File (*.pdf)|*.pdf"

            If String.IsNullOrEmpty(info.Parent.FullName) = False Then
                dialSave.InitialDirectory = info.Parent.FullName
            End If

            ' Any dialog result other than Cancel is treated as a confirmed file choice.
            If dialSave.ShowDialog <> DialogResult.Cancel Then

                Dim saveFileName As String = dialSave.FileName

                If String.IsNullOrEmpty(saveFileName) = False Then

                    Me.Cursor = Cursors.WaitCursor
                    tsbSaveMP.Enabled = False
                    tsbSaveEval.Enabled = False
                    tsbNext.Enabled = False
                    tsbPrevious.Enabled = False
                    tsbLoad.Enabled = False

                    Dim bgWorker As New BackgroundWorker
                    bgWorker.WorkerReportsProgress = False
                    bgWorker.WorkerSupportsCancellation = False

                    AddHandler bgWorker.DoWork, AddressOf BGW_ExportEvalToPDFMain
                    AddHandler bgWorker.RunWorkerCompleted, AddressOf BGW_ExportEvalToPDFComplete

                    ' The whole evaluation is passed. GetPDFDocument returns Nothing if its counts
                    ' or display data are missing, and that ends in the save error box.
                    Dim args As New BGW_ExportEvalArgs(mmpMonPlan, load_eval_rowtag, saveFileName)

                    mBackGroundWorkers.Add(bgWorker)
                    tspbEvaluationProgress.Style = ProgressBarStyle.Marquee
                    tspbEvaluationProgress.Visible = True
                    bgWorker.RunWorkerAsync(args)

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. It builds the PDF for the evaluation and saves it; with no document
    ''' or a failed save, Successful stays False.
    ''' </summary>
    Private Sub BGW_ExportEvalToPDFMain(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim bgWorker As BackgroundWorker = TryCast(sender, BackgroundWorker)
        Dim arg As BGW_ExportEvalArgs = TryCast(e.Argument, BGW_ExportEvalArgs)
        Dim results As New BGW_ExportEvalResults
        results.Successful = False

        If bgWorker Is Nothing OrElse arg Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0124", "Invalid arguments used for saving load evaluations.")
            e.Result = results
            Exit Sub
        End If

        'create the document
        Dim doc As Lantarel.Common.PDFEngine.CPDocument = Nothing
        ' A missing evaluation leaves doc as Nothing, so nothing is written.
        If arg.EvaluationTag IsNot Nothing Then
            doc = GetPDFDocument(arg.MonitoringPlan, arg.EvaluationTag.USP, _
                                 arg.EvaluationTag.LoadLevelCountData, arg.EvaluationTag.LoadDisplayData)

        End If

        If doc IsNot Nothing Then
            Try
                doc.SaveToFile(arg.FileName)
                results.Successful = True
                results.SaveFilePath = arg.FileName

            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BUIQA-0125", "Unable to save load evaluation file. " & ex.Message)
                results.Successful = False
            End Try
        End If


        e.Result = results

    End Sub

    ''' <summary>
    ''' Same steps as the plan-save completion, but for the PDF worker: an error box for a failed
    ''' tracked run, worker cleanup, toolbar reset and an offer to open the file.
    ''' </summary>
    Private Sub BGW_ExportEvalToPDFComplete(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' Result is read only without an error, because Result throws when DoWork failed.
        Dim results As BGW_ExportEvalResults = If(e.Error Is Nothing, TryCast(e.Result, BGW_ExportEvalResults), Nothing)
        Dim bgWorker As BackgroundWorker = TryCast(sender, BackgroundWorker)

        If mBackGroundWorkers.Contains(bgWorker) Then

            'verify that the results are there.
            If results Is Nothing OrElse results.Successful = False Then
                MsgBox("Error in saving load evaluations to file.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            End If

        End If

        'remove the background worker
        If bgWorker IsNot Nothing Then
            RemoveHandler bgWorker.DoWork, AddressOf BGW_ExportEvalToPDFMain
            RemoveHandler bgWorker.RunWorkerCompleted, AddressOf BGW_ExportEvalToPDFComplete
            mBackGroundWorkers.Remove(bgWorker)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Debugging, "BUIQA-0126", "Lost reference to background worker, this should not happen!")
        End If

        'reset the wait cursor.
        tspbEvaluationProgress.Style = ProgressBarStyle.Blocks
        tspbEvaluationProgress.Visible = False
        tsbLoad.Enabled = True
        tsbPrevious.Enabled = True
        tsbNext.Enabled = True
        tsbSaveMP.Enabled = True
        tsbSaveEval.Enabled = True
        Me.Cursor = Cursors.Default

        'check for the load evaluations file
        If results IsNot Nothing AndAlso results.Successful = True AndAlso _
        System.IO.File.Exists(results.SaveFilePath) Then

            'if the file exists, then pop up a question box and allow for the user to look at the file.
            If MsgBox("View load evaluation file?", MsgBoxStyle.YesNo, My.Application.Info.ProductName) = MsgBoxResult.Yes Then
                UtilityMethods.OpenFileWithApp(results.SaveFilePath, Me.Handle.ToInt32())
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws a one-page landscape Letter report. It holds a title block, the low, mid and high
    ''' percentage and tooltip texts centred in their bands, and an axis from minimum through 30%
    ''' and 60% to maximum with its values. It adds one bar per non-zero interval count and a footer
    ''' rule with a time stamp. PDF y grows upward, so each lower line gets a smaller y. Returns
    ''' Nothing when any input is Nothing.
    ''' </summary>
    Private Function GetPDFDocument(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                    ByVal loadcounts As LoadLevelCountSummary, _
                                    ByVal loaddisplay As LoadEvaluation.LoadEvaluationDisplayData) As Lantarel.Common.PDFEngine.CPDocument

        Dim doc As Lantarel.Common.PDFEngine.CPDocument
        Dim page As Lantarel.Common.PDFEngine.CPDocumentPage

        Dim pt As Lantarel.Common.PDFEngine.CPMarkingObjects.CPText
        Dim pl As Lantarel.Common.PDFEngine.CPMarkingObjects.CPLine

        Dim pcenter As Single  'an x-value of the center of the page
        Dim pmargin As Single 'an x-value 72 pt from the left margin
        Dim prmargin As Single 'an x-value 72 pt from the right margin
        Dim pm30 As Single 'an x-value 30% across the lines excluding the margin distances
        Dim pm60 As Single 'an x-value 60% across the lines excluding the margin distances

        If mp Is Nothing OrElse usp Is Nothing OrElse loadcounts Is Nothing OrElse loaddisplay Is Nothing Then
            Return Nothing
        End If

        doc = New Lantarel.Common.PDFEngine.CPDocument(My.Application.Info.ProductName, My.Application.Info.AssemblyName, _
                                                        String.Format("{0} Load Evaluation", usp.ID_), "", "")
        ' Only one page is added; every mark below goes on it.
        page = doc.Pages.AddNew(Common.PDFEngine.PDFCommon.PDFRectangleF.Letter_Landscape)

        'establish an x center and margin
        pcenter = CSng(Math.Round(page.MediaBox.Width / 2, 3))
        pmargin = CType(Math.Round(72, 3), Single)
        prmargin = CSng(Math.Round(page.MediaBox.Width - 72, 3))
        pm30 = CType(Math.Round(pmargin + 0.3 * (prmargin - pmargin), 3), Single)
        pm60 = CType(Math.Round(pmargin + 0.6 * (prmargin - pmargin), 3), Single)

        'establish the axis for the chart

        ' y-axis: this will be dynamically extended based on maximum count number

        ' x-axis:  The width of the x-axis will be 30 intervals
        ' plus an enxtended leader up to about 100 px in length.
        ' each interval will be labeled in 5% increments
        Dim maxIntervalCount As Integer = loaddisplay.IntervalCounts.GetLength(0)
        ' The number of intervals sets each bar's width; the tallest count scales every bar's
        ' height.
        Dim maxLoadCount As Integer = 0
        For Each icount As Integer In loaddisplay.IntervalCounts
            If icount > maxLoadCount Then
                maxLoadCount = icount
            End If
        Next

        Dim pxtoplinestext As Single = 0
        Dim pytoplinestext As Single = 0
        Dim pxbottextleft As Single = 0
        Dim pycontent As Single = 0
        Dim pxbottextright As Single = 0
        Dim pyfixed As Single = 0

        pt = Nothing
        ' Each title line is centred by moving left half its measured width. The baseline drops
        ' one line height per line, leaving one blank line after the date range.
        pt = page.Texts.AddNew("Load Evaluation", Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Bold, 14)
        pxtoplinestext = CSng(Math.Round(pcenter - (pt.TextSize.Width / 2), 3))
        pytoplinestext = CSng(page.MediaBox.Height - 72 - pt.LineHeight)
        pt.Location = New PointF(pxtoplinestext, pytoplinestext)
        pt = page.Texts.AddNew(String.Format("ORIS: {0} - Location ID: {1}", mp.ORISCode, usp.ID_), Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 12)
        pxtoplinestext = CSng(Math.Round(pcenter - (pt.TextSize.Width / 2), 3))
        pytoplinestext -= pt.LineHeight
        pt.Location = New PointF(pxtoplinestext, pytoplinestext)
        pt = page.Texts.AddNew(String.Format("{0:yyyy/MM/dd HH:00} - {1:yyyy/MM/dd HH:00}", loadcounts.HistoryStartTime, loadcounts.HistoryEndTime), _
                               Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 12)
        pxtoplinestext = CSng(Math.Round(pcenter - (pt.TextSize.Width / 2), 3))
        pytoplinestext -= pt.LineHeight
        pt.Location = New PointF(pxtoplinestext, pytoplinestext)
        pytoplinestext -= pt.LineHeight

        'construct the line with headers into the chart
        pl = page.Lines.AddNew
        ' Footer rule one inch above the bottom edge; the credit line with the current time sits
        ' one line below it.
        pl.StartPosition = New PointF(72, 72)
        pl.EndPosition = New PointF(page.MediaBox.Width - 72, 72)
        pyfixed = 72

        pt = page.Texts.AddNew(String.Format("Breeze {0} Load Evaluation {1}", usp.ID_, Date.Now), _
                               Common.PDFEngine.PDFCommon.PDFType1Fonts.Courier, 8)
        pycontent = 72 - pt.LineHeight
        pt.Location = New Drawing.PointF(72, pycontent)

        pt = page.Texts.AddNew(loaddisplay.BelowLowerToolTip, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        ' The tooltips for values below the lower and above the upper boundary sit 1.5 lines above
        ' the footer rule, left- and right-aligned. pyfixed then moves a further 1.5 lines up and
        ' becomes the baseline of the axis labels.
        pycontent = 72 + pt.Descent + (1.5F * pt.LineHeight)
        pt.Location = New Drawing.PointF(72, pycontent)
        If (pt.Location.Y + pt.LineHeight) > pyfixed Then
            pyfixed = pt.Location.Y + (1.5F * pt.LineHeight)
        End If

        pt = page.Texts.AddNew(loaddisplay.AboveUpperToolTip, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextright = page.MediaBox.Width - 72 - pt.TextSize.Width
        pt.Location = New PointF(pxbottextright, pycontent)
        If pyfixed = 72 Then 'this only happens if the other text is not evaluated
            pyfixed = pyfixed + 10
        End If

        ' Percentages, and below them the tooltips, are centred in their bands with left edge =
        ' (band start + band end − text width) / 2. For example, a 40-point text in the low band
        ' starts at (266.4 + 72 − 40) / 2 = 149.2.
        pt = page.Texts.AddNew(loaddisplay.LowLoadPercentage, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = CSng(Math.Round(((pm30 + pmargin) - pt.TextSize.Width) / 2, 3))
        pycontent = pytoplinestext - pt.LineHeight
        pt.Location = New PointF(pxbottextleft, pycontent)
        pt = page.Texts.AddNew(loaddisplay.MidLoadPercentage, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = CSng(Math.Round(((pm60 + pm30) - pt.TextSize.Width) / 2, 3))
        pt.Location = New PointF(pxbottextleft, pycontent)
        pt = page.Texts.AddNew(loaddisplay.HighLoadPercentage, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = CSng(Math.Round(((prmargin + pm60) - pt.TextSize.Width) / 2, 3))
        pt.Location = New PointF(pxbottextleft, pycontent)

        pt = page.Texts.AddNew(loaddisplay.LowLoadToolTip, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = CSng(Math.Round(((pm30 + pmargin) - pt.TextSize.Width) / 2, 3))
        ' Tooltips sit one line below the percentages.
        pycontent -= pt.LineHeight
        pt.Location = New PointF(pxbottextleft, pycontent)
        pt = page.Texts.AddNew(loaddisplay.MidLoadToolTip, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = CSng(Math.Round(((pm60 + pm30) - pt.TextSize.Width) / 2, 3))
        pt.Location = New PointF(pxbottextleft, pycontent)
        pt = page.Texts.AddNew(loaddisplay.HighLoadToolTip, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = CSng(Math.Round(((prmargin + pm60) - pt.TextSize.Width) / 2, 3))
        pt.Location = New PointF(pxbottextleft, pycontent)

        'use a holing location a use the height from a subsequenttext
        pytoplinestext = pycontent - pt.LineHeight
        ' Axis labels sit on the pyfixed baseline found from the bottom tooltips: Minimum at the
        ' left margin, 30% and 60% centred on their marks, Maximum right-aligned.
        pt = page.Texts.AddNew("Minimum", Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pycontent = pyfixed
        pt.Location = New PointF(pmargin, pycontent)
        pt = page.Texts.AddNew("30%", Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = CSng(Math.Round(pm30 - (pt.TextSize.Width / 2), 3))
        pt.Location = New PointF(pxbottextleft, pycontent)
        pt = page.Texts.AddNew("60%", Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = CSng(Math.Round(pm60 - (pt.TextSize.Width / 2), 3))
        pt.Location = New PointF(pxbottextleft, pycontent)
        pt = page.Texts.AddNew("Maximum", Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = prmargin - pt.TextSize.Width
        pt.Location = New PointF(pxbottextleft, pycontent)

        'place the lower and upper boundary values
        pt = page.Texts.AddNew(loaddisplay.LowerBoundaryValue, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        ' The boundary and 30%/60% values go one line above the labels and are aligned the same
        ' way.
        pycontent += pt.LineHeight
        pt.Location = New PointF(pmargin, pycontent)
        pt = page.Texts.AddNew(loaddisplay.ThirtyPercentValue, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = CSng(Math.Round(pm30 - (pt.TextSize.Width / 2), 3))
        pt.Location = New PointF(pxbottextleft, pycontent)
        pt = page.Texts.AddNew(loaddisplay.SixtyPercentValue, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = CSng(Math.Round(pm60 - (pt.TextSize.Width / 2), 3))
        pt.Location = New PointF(pxbottextleft, pycontent)
        pt = page.Texts.AddNew(loaddisplay.UpperBoundaryValue, Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 10)
        pxbottextleft = prmargin - pt.TextSize.Width
        pt.Location = New PointF(pxbottextleft, pycontent)


        ' The x-axis lies one line above the values; bars grow upward from it toward
        ' pytoplinestext.
        pyfixed = pycontent + pt.LineHeight
        Dim xaxis As Common.PDFEngine.CPMarkingObjects.CPLine
        xaxis = page.Lines.AddNew()
        xaxis.StartPosition = New PointF(pmargin, pyfixed)
        xaxis.EndPosition = New PointF(prmargin, pyfixed)

        'use a lines to display the 30% and 60 %, max and min
        Dim lowLine As Common.PDFEngine.CPMarkingObjects.CPLine
        ' Dotted verticals at minimum, 30%, 60% and maximum run from the top of the chart area
        ' down to the axis.
        Dim thirtyLine As Common.PDFEngine.CPMarkingObjects.CPLine
        Dim sixtyLine As Common.PDFEngine.CPMarkingObjects.CPLine
        Dim highLine As Common.PDFEngine.CPMarkingObjects.CPLine
        lowLine = page.Lines.AddNew()
        lowLine.StartPosition = New PointF(pmargin, pytoplinestext)
        lowLine.EndPosition = New PointF(pmargin, pyfixed)
        lowLine.DashStyle = Common.PDFEngine.PDFCommon.CPLineDashStyle.Dot
        thirtyLine = page.Lines.AddNew()
        thirtyLine.StartPosition = New PointF(pm30, pytoplinestext)
        thirtyLine.EndPosition = New PointF(pm30, pyfixed)
        thirtyLine.DashStyle = Common.PDFEngine.PDFCommon.CPLineDashStyle.Dot
        sixtyLine = page.Lines.AddNew()
        sixtyLine.StartPosition = New PointF(pm60, pytoplinestext)
        sixtyLine.EndPosition = New PointF(pm60, pyfixed)
        sixtyLine.DashStyle = Common.PDFEngine.PDFCommon.CPLineDashStyle.Dot
        highLine = page.Lines.AddNew()
        highLine.StartPosition = New PointF(prmargin, pytoplinestext)
        highLine.EndPosition = New PointF(prmargin, pyfixed)
        highLine.DashStyle = Common.PDFEngine.PDFCommon.CPLineDashStyle.Dot

        'go through the loop to get the bars
        Dim singleBar As Common.PDFEngine.PDFCommon.PDFRectangleF = Common.PDFEngine.PDFCommon.PDFRectangleF.Empty
        ' Bar i spans margin + i/n × width to margin + (i+1)/n × width, where n is the interval
        ' count. For example, with 30 intervals and 648 points between margins, bar 0 covers 72 to
        ' 93.6. Zero counts draw nothing.
        For i As Integer = loaddisplay.IntervalCounts.GetLowerBound(0) To loaddisplay.IntervalCounts.GetUpperBound(0)
            If loaddisplay.IntervalCounts(i) <> 0 Then
                singleBar.X = CSng(Math.Round(((i / maxIntervalCount) * (prmargin - pmargin)) + pmargin, 3))
                singleBar.Y = pyfixed
                singleBar.Width = CSng(Math.Round((((i + 1) / maxIntervalCount) * (prmargin - pmargin)) + pmargin, 3)) - singleBar.X
                If maxLoadCount <> 0 Then
                    ' Height is the count's share of the tallest count times the chart height; for
                    ' example, count 5 of a maximum of 20 over 200 points gives 50.
                    singleBar.Height = CSng(Math.Round((loaddisplay.IntervalCounts(i) / maxLoadCount) * (pytoplinestext - pyfixed), 3))
                Else
                    singleBar.Height = 0
                End If
                If singleBar.Height < 4 Then
                    ' Heights under 4 points are raised to 4, so the smallest non-zero counts
                    ' still show a bar.
                    singleBar.Height = 4
                End If

                'place the rectangle into the display
                page.Rectangles.AddNew(singleBar)

                'place a textual number above the bar
                pt = New Common.PDFEngine.CPMarkingObjects.CPText(String.Format("{0}", loaddisplay.IntervalCounts(i)), Common.PDFEngine.PDFCommon.PDFType1Fonts.Times_Roman, 9)
                ' The count text is rotated, so its width runs along the bar. It goes inside the
                ' bar's top end when that width plus 3 points fits the bar height; otherwise it is
                ' offset 3 points from Top the other way.
                pt.Orientation = Common.PDFEngine.PDFCommon.CPTextOrientation.VerticalAsian
                If (pt.TextSize.Width + 3) < singleBar.Height Then
                    pycontent = singleBar.Top - pt.TextSize.Width - 3
                Else
                    pycontent = singleBar.Top + 3
                End If
                ' The horizontal position centres the rotated text on the bar using its descent
                ' and internal leading.
                pxbottextleft = CSng(Math.Round(singleBar.X + pt.Descent + ((singleBar.Width - pt.InternalLeading) / 2), 3))
                pt.Location = New PointF(pxbottextleft, pycontent)
                page.Texts.Add(pt)

            End If
        Next

        Return doc

    End Function

End Class
End Namespace
