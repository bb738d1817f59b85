' Holds the background work behind two RATA editor tasks: matching computed run loads back to
' their test summary, and counting operating hours by load band to fill in the high, mid and low
' load usage percentages. Both tasks follow one pattern. A UI step disables toolstrip buttons,
' adds a BackgroundWorker to mBackGroundWorkers and wires its handlers. The worker then runs off
' the UI thread, and the completion handler unhooks everything, drops the worker from the list and
' re-enables the buttons. Load usage counting walks hour by hour through current-quarter data and
' then through history files for earlier hours, and it classifies each operating hour against the
' load record in force at that hour.
Imports System.Xml.XPath
Imports Lantarel.Common.General
Imports Lantarel.Common.PDFEngine
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.OfficialData


Namespace Lantarel.Breeze.UI.Editors.QA
    Partial Public Class EditorRATA
        Inherits System.Windows.Forms.UserControl
        Implements IQATestEditor

        'Special note:  Instead of determining and storing the load usage level for each RATA run,
        'the editor requires the user to enter the duration range for the monitoring span and it then does the math to figure out the percentage

#Region " Private Attributes "

#End Region

#Region " Controls "
#End Region

#Region " Criteria Evaluation Background Workers "
        ''' <summary>
        ''' Runs on the UI thread when the run-load worker ends. It finds the RATA summary whose run
        ''' list is the exact object the worker returned, recalculates that summary and may reassign
        ''' its operating level from the unit's load range.
        ''' </summary>
        Private Sub BGW_PopulateRunLoadsComplete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            Dim bgw As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
            ' Membership in mBackGroundWorkers is the sign that the task is still wanted; a worker
            ' removed from the list earlier is ignored here.
            If mBackGroundWorkers.Contains(bgw) = False Then Exit Sub '-----> This task was terminated by a Clear/Clean Call during process, so do nothing.

            Dim results As BGW_PopulateRunLoadResults = Nothing
            ' Reading e.Result after a cancelled or failed run raises an exception, so the result
            ' is read only when both checks pass; otherwise it stays Nothing and only the UI reset
            ' below runs.
            If e.Cancelled = False AndAlso e.Error Is Nothing Then results = TryCast(e.Result, BGW_PopulateRunLoadResults)

            ' Detaching every handler before removing the worker keeps the finished worker and
            ' this control from holding references to each other.
            If bgw IsNot Nothing Then
                RemoveHandler bgw.DoWork, AddressOf BGW_PopulateRunLoadsMain
                RemoveHandler bgw.RunWorkerCompleted, AddressOf BGW_PopulateRunLoadsComplete
                RemoveHandler bgw.ProgressChanged, AddressOf BGW_PopulateRunLoadsProgress
                RemoveHandler Me.tsbCalcNode.Click, AddressOf BGW_PopulateRunLoadsCancel
                mBackGroundWorkers.Remove(bgw)
            Else
                'GENERAL PLAN: If for some reason, the reference to the background worker gets lost, the thread continues to run
                '              while the form has allowance to create additional instances.  Generally speaking, this should
                '              NEVER happen.  However, to solve this problem, more thought must go into cleaning up code.
                RaiseMessage(SeverityLevel.Debug, "BUIQA-0109", "Lost reference to background worker, this should not happen!")
            End If

            'Populate the run load information
            Dim load As MonitoringLoadData = Nothing
            Dim summaryData As RATASummaryData = Nothing
            Dim monSys As MonitoringSystemData = Nothing
            ' A missing result or run list shows a message box, but the toolstrip is still
            ' restored below.
            If results IsNot Nothing AndAlso results.RunDataList IsNot Nothing Then
                'First check the loaded test summary
                If Me.Rata1.QATestSummaryData IsNot Nothing AndAlso Me.Rata1.QATestSummaryData.Items IsNot Nothing Then
                    ' The summary loaded in the Rata1 control is searched first. The match is by
                    ' reference (Is), so only the summary that owns the very list the worker
                    ' filled qualifies.
                    For Each item As Object In Me.Rata1.QATestSummaryData.Items
                        Dim data As RATAData = TryCast(item, RATAData)
                        If data IsNot Nothing AndAlso data.RATASummaryData IsNot Nothing Then
                            For Each temSummData As RATASummaryData In data.RATASummaryData
                                If temSummData.RATARunData Is results.RunDataList Then
                                    ' The load record comes from the test end date when it is set.
                                    ' Otherwise the last date and time of the emissions quarter is
                                    ' used.
                                    Dim usp As IUnitStackPipe = Me.mmpMonPlan.FindUnitStackPipe_(Me.Rata1.QATestSummaryData.USPID)
                                    If usp IsNot Nothing Then monSys = usp.FindMonSystem_(Me.Rata1.QATestSummaryData.MonitoringSystemID)
                                    ' A summary counts as found only when its monitoring system
                                    ' also resolves, because the recalculation below needs that
                                    ' system.
                                    If monSys IsNot Nothing Then
                                        summaryData = temSummData
                                        If Me.Rata1.QATestSummaryData.EndDateTime_.HasValue Then
                                            load = usp.FindMonitorLoad_(Me.Rata1.QATestSummaryData.EndDateTime_.Value)
                                        Else
                                            load = usp.FindMonitorLoad_(Me.memmInputs.LastDateTimeInQuarter)
                                        End If
                                    End If
                                End If
                                ' Exit For leaves only the inner loop; the check after the inner
                                ' loop ends the outer one.
                                If summaryData IsNot Nothing Then Exit For
                            Next
                        End If
                        If summaryData IsNot Nothing Then Exit For
                    Next
                End If
                'Then check the current test summary from the data grid window
                If summaryData Is Nothing Then
                    ' Fallback search through the grid rows, whose tag data carries its own system
                    ' and unit/stack, so no monitoring plan lookup is needed.
                    For Each row As Xceed.Grid.DataRow In Me.xgcRATAs.DataRows
                        Dim rowData As QAUI_RATA_RowTagData = TryCast(row.Tag, QAUI_RATA_RowTagData)
                        If rowData IsNot Nothing AndAlso rowData.TestSummary IsNot Nothing AndAlso rowData.TestSummary.Items IsNot Nothing Then
                            For Each item As Object In rowData.TestSummary.Items
                                Dim data As RATAData = TryCast(item, RATAData)
                                If data IsNot Nothing AndAlso data.RATASummaryData IsNot Nothing Then
                                    For Each temSummData As RATASummaryData In data.RATASummaryData
                                        If temSummData.RATARunData Is results.RunDataList AndAlso rowData.System IsNot Nothing AndAlso rowData.UnitStack IsNot Nothing Then
                                            summaryData = temSummData
                                            monSys = rowData.System
                                            If rowData.TestSummary.EndDateTime_.HasValue Then
                                                load = rowData.UnitStack.FindMonitorLoad_(rowData.TestSummary.EndDateTime_.Value)
                                            Else
                                                load = rowData.UnitStack.FindMonitorLoad_(Me.memmInputs.LastDateTimeInQuarter)
                                            End If
                                        End If
                                        If summaryData IsNot Nothing Then Exit For
                                    Next
                                End If
                                If summaryData IsNot Nothing Then Exit For
                            Next
                        End If
                    Next
                End If
            Else
                MsgBox("Unable to determine load data for RATA runs.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            End If
            If summaryData IsNot Nothing Then
                ' Recalculation runs before the level check so that AverageGrossUnitLoad_ reflects
                ' the current runs.
                DataPrep_RATA.RecalculateRATASummaryData(monSys, summaryData)
                ' A Normal level is never reassigned. Other levels are reclassified only when a
                ' load record exists and an average gross load is known; if either boundary is
                ' missing, the existing code is written back unchanged.
                If summaryData.OperatingLevelCode <> OperatingLevelCodeType.Normal AndAlso load IsNot Nothing Then
                    If summaryData.AverageGrossUnitLoad_.HasValue Then
                        Dim temOperatingLevelCode As OperatingLevelCodeType = summaryData.OperatingLevelCode
                        If load.LowerOperationBoundary_.HasValue AndAlso load.UpperOperationBoundary_.HasValue Then
                            ' The thresholds sit 40% and 70% of the range below the upper
                            ' boundary. For lower 100 and upper 500, an average of 340 or more is
                            ' High, 220 up to 340 is Mid, and below 220 is Low. These are the same
                            ' points ParseLoadData gives as midCutOff and lowCutOff, but here a
                            ' value exactly at a cutoff goes to the higher band.
                            If summaryData.AverageGrossUnitLoad_.Value >= (load.UpperOperationBoundary_.Value - (0.4D * (load.UpperOperationBoundary_.Value - load.LowerOperationBoundary_.Value))) Then
                                temOperatingLevelCode = OperatingLevelCodeType.High
                            ElseIf summaryData.AverageGrossUnitLoad_.Value >= (load.UpperOperationBoundary_.Value - (0.7D * (load.UpperOperationBoundary_.Value - load.LowerOperationBoundary_.Value))) Then
                                temOperatingLevelCode = OperatingLevelCodeType.Mid
                            Else
                                temOperatingLevelCode = OperatingLevelCodeType.Low
                            End If
                        End If
                        summaryData.OperatingLevelCode = temOperatingLevelCode
                    End If
                End If
            End If
            ' The display is refreshed whether or not a summary was found, so any recalculated
            ' values appear.
            Me.Rata1.RefreshActiveDisplay()

            'If the Evaluate Step is active the reevaluate the data.
            If Me.tsbEvaluate.Checked = True Then Me.LoadConflictGrid()

            'Enable toolstrip items
            Me.tspbDataProgress.Visible = False
            Me.tsbDataCancel.Visible = False
            Me.tsbCreate.Enabled = True
            Me.tsbDelete.Enabled = True
            ' Load and Save are available only when mUsesCeDAR5 is set; the other buttons are
            ' always re-enabled.
            Me.tsbLoad.Enabled = Me.mUsesCeDAR5
            Me.tsbSave.Enabled = Me.mUsesCeDAR5
            Me.tsbEvaluate.Enabled = True
            Me.tsbNext.Enabled = True
            Me.tsbPrevious.Enabled = True
            Me.tsbCalcNode.Enabled = True
            Me.UseWaitCursor = False

        End Sub
        ''' <summary>
        ''' ProgressChanged is raised on the thread that started the worker, so setting the progress
        ''' bar here needs no cross-thread marshalling.
        ''' </summary>
        Private Sub BGW_PopulateRunLoadsProgress(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
            Me.tspbDataProgress.Value = e.ProgressPercentage
        End Sub
        ''' <summary>
        ''' This requests cancellation of every worker in the list, not just the one behind this
        ''' task. CancelAsync only sets CancellationPending, and the work method must poll it.
        ''' </summary>
        Private Sub BGW_PopulateRunLoadsCancel(ByVal sender As Object, ByVal e As System.EventArgs)
            For Each bgw As System.ComponentModel.BackgroundWorker In Me.mBackGroundWorkers
                bgw.CancelAsync()
            Next
        End Sub

#End Region
#Region " Calculate Load Usage Background Workers "
        ''' <summary>
        ''' Starts the load usage count for the test qualification element shown in Rata1. The dates
        ''' are checked here on the UI thread so that the worker normally receives a valid, ordered
        ''' range.
        ''' </summary>
        Private Sub tsbCalcLoadPercentages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbCalcLoadPercentages.Click
            Dim testQual As TestQualificationData = TryCast(Me.Rata1.ViewedTestSummaryElement, TestQualificationData)
            Dim summaryData As TestSummaryData = Me.Rata1.QATestSummaryData
            ' Failed validation of the child controls stops the calculation so that the dates read
            ' below are the committed values.
            If summaryData Is Nothing OrElse testQual Is Nothing OrElse Me.Rata1.ValidateChildren = False Then Exit Sub

            Try
                Dim usp As IUnitStackPipe = Me.mmpMonPlan.FindUnitStackPipe_(summaryData.USPID)
                ' Both dates are required, and the end date must come strictly after the begin
                ' date; equal dates are rejected as well.
                If testQual.BeginDate_.HasValue = False OrElse testQual.EndDate_.HasValue = False Then
                    MsgBox("Please enter the dates for determining the load usage." & vbCrLf & "(See 40CFR75 Appendix B 2.3.1.3(c)(3)).", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    Exit Sub
                ElseIf testQual.EndDate_.Value <= testQual.BeginDate_.Value Then
                    MsgBox("Incorrect order of dates used for load usage data collection period.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    Exit Sub
                End If

                ' This button and all navigation and edit buttons stay disabled until
                ' BGW_CalculateLoadUsagePercentComplete re-enables them, so no second calculation
                ' or record change can start mid-run.
                Me.UseWaitCursor = True
                Me.tsbCalcLoadPercentages.Enabled = False
                Me.tsbNext.Enabled = False
                Me.tsbPrevious.Enabled = False
                Me.tsbCreate.Enabled = False
                Me.tsbDelete.Enabled = False
                Me.tsbLoad.Enabled = False
                Me.tsbSave.Enabled = False
                Me.tsbEvaluate.Enabled = False
                Me.tspbDataProgress.Visible = True
                Me.tsbDataCancel.Visible = True

                Dim newBGW As New System.ComponentModel.BackgroundWorker
                newBGW.WorkerReportsProgress = True
                ' Cancellation support must be on, or CancelAsync in
                ' BGW_CalculateLoadUsagePercentCancel would throw.
                newBGW.WorkerSupportsCancellation = True
                Me.mBackGroundWorkers.Add(newBGW)
                AddHandler newBGW.DoWork, AddressOf BGW_CalculateLoadUsagePercentMain
                AddHandler newBGW.RunWorkerCompleted, AddressOf BGW_CalculateLoadUsagePercentComplete
                AddHandler newBGW.ProgressChanged, AddressOf BGW_CalculateLoadUsagePercentProgress
                ' The cancel handler is attached to tsbDataCancel and is detached again in the
                ' completion handler.
                AddHandler Me.tsbDataCancel.Click, AddressOf BGW_CalculateLoadUsagePercentCancel

                ' testQual travels through the worker and comes back in the result, so the
                ' percentages are written onto the same object the user was viewing.
                Dim args As New BGW_CalculateLoadUsagePercentArgs(Me.mmpMonPlan, usp, Me.memmInputs, testQual)
                newBGW.RunWorkerAsync(args)
            Catch ex As Exception
                MsgBox("Error in processing calculate load percentages click event:  " & ex.Message, MsgBoxStyle.Critical)
                RaiseMessage(SeverityLevel.Normal, "BUIQA-0209", ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Runs on the worker thread. It counts operating hours as upper, mid or lower load over
        ''' the requested dates and returns the three counts. A Nothing result makes the completion
        ''' handler leave the percentages untouched.
        ''' </summary>
        Private Sub BGW_CalculateLoadUsagePercentMain(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            Dim bgw As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
            Dim args As BGW_CalculateLoadUsagePercentArgs = TryCast(e.Argument, BGW_CalculateLoadUsagePercentArgs)
            If bgw Is Nothing OrElse args Is Nothing OrElse args.MonitoringPlan Is Nothing OrElse args.UnitStackPipe Is Nothing OrElse args.EmissionInputs Is Nothing OrElse args.TestQualification Is Nothing OrElse _
            args.TestQualification.BeginDate_.HasValue = False OrElse args.TestQualification.EndDate_.HasValue = False Then
                e.Result = Nothing
                Exit Sub
            End If

            Dim beginDateTime As Date = args.TestQualification.BeginDate_.Value
            Dim endDate As Date = args.TestQualification.EndDate_.Value
            ' Reversed dates are swapped so that the loops below always run forward.
            If beginDateTime > endDate Then
                beginDateTime = endDate
                endDate = args.TestQualification.BeginDate_.Value
            End If
            ' The end date is moved to the last second of its day. An end date at midnight thus
            ' becomes 23:59:59, and all 24 hours of that day are counted.
            endDate = endDate.AddDays(1).AddSeconds(-1)
            ' The range is split at the first date of the emissions quarter. Hours from that date
            ' on come from current-quarter processing, and earlier hours come from history files;
            ' a range can need both.
            Dim selectedHasCeDAR As Boolean = (endDate >= args.EmissionInputs.FirstDateInQuarter)
            Dim selectedHasHistory As Boolean = (beginDateTime < args.EmissionInputs.FirstDateInQuarter)
            Dim monLoad As MonitoringLoadData = Nothing
            Dim nodeExpirationDate As Date = Date.MinValue
            ' Sentinels match ParseLoadData with no load record. The lower boundary of MaxValue
            ' means no hour reaches the lower band, and cutoffs of MinValue mean any operating
            ' hour falls in the upper band.
            Dim lowerOpBoundary As Decimal = Decimal.MaxValue
            Dim upperOpBoundary As Decimal = Decimal.MaxValue
            Dim lowCutOff As Decimal = Decimal.MinValue
            Dim midCutOff As Decimal = Decimal.MinValue
            Dim lowerLoad As Integer = 0
            Dim midLoad As Integer = 0
            Dim upperLoad As Integer = 0
            ' Two item names are built: the gross load series decides whether an hour counts
            ' (value above zero), and the thermal output series supplies the value that is
            ' classified.
            Dim unitStack As String = HourlyParameterFunctions.AssembleItemName(args.MonitoringPlan.ORISCode_, args.UnitStackPipe.ID_, BreezeHourlyParameterEnum.HourlyGrossLoad, Nothing)
            Dim steamLoad As String = HourlyParameterFunctions.AssembleItemName(args.MonitoringPlan.ORISCode_, args.UnitStackPipe.ID_, BreezeHourlyParameterEnum.ThermalOutput, Nothing)
            Dim cedUnitData As DPANumeric(Of TermiteDecimal) = Nothing
            Dim cedSteamData As DPANumeric(Of TermiteDecimal) = Nothing

            ' With history to follow, this section reports 0 to 30% and history takes 30 to 100%;
            ' without history, it reports the full 0 to 100%.
            bgw.ReportProgress(0)
            If selectedHasCeDAR = True Then
                Dim ced As New EmissionsMain.Main
                ced.InputOptions = args.EmissionInputs
                ' The steps must run in order, each building on the previous one. A pending
                ' cancellation sets e.Cancel, which makes the completion handler discard the
                ' result.
                Dim go As Boolean = ced.Step01_LoadCedarDI 'Loads crosswalk file

                If bgw.CancellationPending = False Then
                    go = ced.Step02_LoadMonPlan
                    If selectedHasHistory = True Then
                        bgw.ReportProgress(5) '-----> 5/100 Completed
                    Else
                        bgw.ReportProgress(10) '-----> 10/100 Completed
                    End If
                Else
                    e.Cancel = True
                End If

                If bgw.CancellationPending = False Then
                    go = go AndAlso ced.Step03_VerifyInputOptions 'To compensate for freshened data
                    If selectedHasHistory = True Then
                        bgw.ReportProgress(10) '-----> 10/100 Completed
                    Else
                        bgw.ReportProgress(20) '-----> 20/100 Completed
                    End If
                Else
                    e.Cancel = True
                End If

                If bgw.CancellationPending = False Then
                    go = go AndAlso ced.Step04_CopyInputOptions 'CEM folder references probably changed by user since last creation
                    If selectedHasHistory = True Then
                        bgw.ReportProgress(15) '-----> 15/100 Completed
                    Else
                        bgw.ReportProgress(30) '-----> 30/100 Completed
                    End If
                Else
                    e.Cancel = True
                End If

                If bgw.CancellationPending = False Then
                    go = go AndAlso ced.Step05_LoadBreezeHourlyConfig 'User could customize (add/remove) parameters
                    If selectedHasHistory = True Then
                        bgw.ReportProgress(20) '-----> 20/100 Completed
                    Else
                        bgw.ReportProgress(50) '-----> 50/100 Completed
                    End If
                Else
                    e.Cancel = True
                End If

                If bgw.CancellationPending = False Then
                    go = go AndAlso ced.Step06_ImportRawHourlyData
                    If selectedHasHistory = True Then
                        bgw.ReportProgress(25) '-----> 25/100 Completed
                    Else
                        bgw.ReportProgress(75) '-----> 75/100 Completed
                    End If
                Else
                    e.Cancel = True
                End If

                ' Both hourly series must be present in the imported raw data, or there is nothing
                ' to count.
                If go = True Then
                    cedUnitData = TryCast(ced.RawHourlyData.ItemOrNothing(unitStack), DPANumeric(Of TermiteDecimal))
                    cedSteamData = TryCast(ced.RawHourlyData.ItemOrNothing(steamLoad), DPANumeric(Of TermiteDecimal))
                    go = (cedUnitData IsNot Nothing AndAlso cedSteamData IsNot Nothing)
                End If

                If go = False Then
                    RaiseMessage(SeverityLevel.Debug, "BUIQA-0110", "Unable to determine raw hourly data to calculate load usage percentages.")
                    e.Result = Nothing
                    Exit Sub
                End If

                ' The current-quarter count starts at the later of beginDateTime and the first hour
                ' of the loaded data. It stops at the earlier of endDate and the last loaded hour.
                monLoad = args.UnitStackPipe.FindMonitorLoad_(cedUnitData.BeginDate)
                ' The first load record is taken at the first hour of the loaded data. The end is
                ' then clamped so the loop never reads past that data.
                ParseLoadData(monLoad, lowerOpBoundary, upperOpBoundary, nodeExpirationDate, lowCutOff, midCutOff)
                If endDate > cedUnitData.EndDate Then endDate = cedUnitData.EndDate
                If bgw.CancellationPending = False Then
                    Dim hourDateTime As Date = cedUnitData.BeginDate
                    ' When the user's begin date is later than the data start, counting starts at
                    ' the begin date, and the load record is looked up again for that hour.
                    If hourDateTime < beginDateTime Then
                        hourDateTime = beginDateTime
                        monLoad = args.UnitStackPipe.FindMonitorLoad_(hourDateTime)
                        ParseLoadData(monLoad, lowerOpBoundary, upperOpBoundary, nodeExpirationDate, lowCutOff, midCutOff)
                    End If
                    ' Bands for a range of 100 to 500 are: above 340 upper, above 220 mid, and 100
                    ' up to 220 lower. Thermal outputs of 350, 300, 220 and 90 count as upper,
                    ' mid, lower and none; hours with zero or missing gross load are skipped.
                    Do While hourDateTime <= endDate
                        If cedUnitData.GetValue(hourDateTime).GetValueOrDefault > 0 Then
                            Dim steamLoadHere As Decimal = cedSteamData.GetValue(hourDateTime).GetValueOrDefault
                            If steamLoadHere > midCutOff Then
                                upperLoad += 1
                            ElseIf steamLoadHere > lowCutOff Then
                                midLoad += 1
                            ElseIf steamLoadHere >= lowerOpBoundary Then
                                lowerLoad += 1
                            End If
                        End If

                        hourDateTime = hourDateTime.AddHours(1)

                        ' Once the hour passes the current record's end, the record for the new
                        ' hour is loaded. With no record the expiration is MinValue, so a lookup
                        ' happens every hour.
                        If hourDateTime > nodeExpirationDate Then
                            monLoad = args.UnitStackPipe.FindMonitorLoad_(hourDateTime)
                            ParseLoadData(monLoad, lowerOpBoundary, upperOpBoundary, nodeExpirationDate, lowCutOff, midCutOff)
                        End If
                    Loop

                    If selectedHasHistory = True Then
                        bgw.ReportProgress(30) '-----> 30/100 Completed
                    Else
                        bgw.ReportProgress(100) '-----> 100/100 Completed
                    End If
                Else
                    e.Cancel = True
                End If
            End If

            If selectedHasHistory = True Then
                ' History files come from the official data folder configured in the emission
                ' inputs.
                Dim historyLoader As HistoryDataLoader = New HistoryDataLoader(args.EmissionInputs.BreezeOfficialDataFolder)
                Dim parsedHistory As Boolean = False
                Try
                    ' mProgressPassing lets the parse progress handlers report through this
                    ' worker. Only one scaling handler is attached, chosen by whether
                    ' current-quarter work already used 0 to 30%.
                    Me.mProgressPassing = AddressOf bgw.ReportProgress
                    If selectedHasCeDAR = True Then
                        AddHandler historyLoader.Folder.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress30to80
                    Else
                        AddHandler historyLoader.Folder.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress00to80
                    End If
                    parsedHistory = historyLoader.Folder.ParseFiles
                Catch ex As Exception
                    RaiseMessage(SeverityLevel.VeryHigh, "BUIQA-0111", String.Format("Error in parsing history folder: {0}.", ex.Message))
                    ' Setting the loader to Nothing after a parse failure skips handler removal in
                    ' Finally and ends the work below with a Nothing result.
                    historyLoader = Nothing
                Finally
                    Me.mProgressPassing = Nothing
                    If historyLoader IsNot Nothing Then
                        ' Both handlers are removed because which of the two was added depends on
                        ' selectedHasCeDAR.
                        RemoveHandler historyLoader.Folder.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress00to80
                        RemoveHandler historyLoader.Folder.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress30to80
                    End If
                End Try

                If parsedHistory = False OrElse historyLoader Is Nothing Then
                    e.Result = Nothing
                    Exit Sub
                End If

                'Get historic data
                Dim lastHistoryDateTime As Date = args.EmissionInputs.FirstDateInQuarter.AddHours(-1)
                Dim firstDateInQuarter As Date = CalendarRoutines.GetFirstDateInQuarter(beginDateTime)
                ' Unit_Time plays the role of the gross load series here, gating whether an hour
                ' counts, and Unit_Load is the value classified.
                cedUnitData = TryCast(historyLoader.LoadHourlyData(args.MonitoringPlan.ORISCode_, args.UnitStackPipe.ID_, firstDateInQuarter, lastHistoryDateTime, "BUIQA-0112", False, HistoryLoadableHourlyParameter.Unit_Time, Nothing), DPANumeric(Of TermiteDecimal))
                cedSteamData = TryCast(historyLoader.LoadHourlyData(args.MonitoringPlan.ORISCode_, args.UnitStackPipe.ID_, firstDateInQuarter, lastHistoryDateTime, "BUIQA-0113", False, HistoryLoadableHourlyParameter.Unit_Load, Nothing), DPANumeric(Of TermiteDecimal))
                If cedUnitData Is Nothing OrElse cedSteamData Is Nothing Then
                    RaiseMessage(SeverityLevel.Debug, "BUIQA-0114", "Unable to determine historic hourly data to calculate load usage percentages.")
                    e.Result = Nothing
                    Exit Sub
                End If

                If bgw.CancellationPending = False Then
                    ' The same counters as the current-quarter loop are used, so hours from both
                    ' sources add into one set of totals.
                    Dim hourDateTime As Date = beginDateTime
                    monLoad = args.UnitStackPipe.FindMonitorLoad_(beginDateTime)
                    ParseLoadData(monLoad, lowerOpBoundary, upperOpBoundary, nodeExpirationDate, lowCutOff, midCutOff)
                    Do While hourDateTime <= lastHistoryDateTime AndAlso hourDateTime <= endDate
                        If cedUnitData.GetValue(hourDateTime).GetValueOrDefault > 0 Then
                            Dim steamLoadHere As Decimal = cedSteamData.GetValue(hourDateTime).GetValueOrDefault
                            If steamLoadHere > midCutOff Then
                                upperLoad += 1
                            ElseIf steamLoadHere > lowCutOff Then
                                midLoad += 1
                            ElseIf steamLoadHere >= lowerOpBoundary Then
                                lowerLoad += 1
                            End If
                        End If

                        hourDateTime = hourDateTime.AddHours(1)
                        If hourDateTime > nodeExpirationDate Then
                            monLoad = args.UnitStackPipe.FindMonitorLoad_(hourDateTime)
                            ParseLoadData(monLoad, lowerOpBoundary, upperOpBoundary, nodeExpirationDate, lowCutOff, midCutOff)
                        End If
                    Loop

                    bgw.ReportProgress(100)
                Else
                    e.Cancel = True
                End If

            End If

            ' The counts are returned with the test qualification they belong to; the percentages
            ' are computed on the UI thread.
            e.Result = New BGW_CalculateLoadUsagePercentResults(upperLoad, midLoad, lowerLoad, args.TestQualification)
        End Sub
        ''' <summary>
        ''' Returns the load record's boundaries, expiration and band cutoffs through the ByRef
        ''' arguments. Cutoffs sit at 30% and 60% of the range above the lower boundary: lower 100
        ''' and upper 500 give cutoffs of 220 and 340.
        ''' </summary>
        Private Sub ParseLoadData(ByVal mld As MonitoringLoadData, ByRef lower As Decimal, ByRef upper As Decimal, ByRef expiration As Date, ByRef lowCutOff As Decimal, ByRef midCutOff As Decimal)
            ' Without a record the sentinels below are returned. Expiration at MinValue forces a
            ' fresh lookup on the next hour.
            If mld Is Nothing Then
                lower = Decimal.MaxValue
                upper = Decimal.MaxValue
                expiration = Date.MinValue
                lowCutOff = Decimal.MinValue
                midCutOff = Decimal.MinValue
                Exit Sub
            End If

            If mld.LowerOperationBoundary_.HasValue Then
                lower = mld.LowerOperationBoundary_.Value
            Else
                lower = Decimal.MaxValue
            End If
            If mld.UpperOperationBoundary_.HasValue Then
                upper = mld.UpperOperationBoundary_.Value
            Else
                upper = Decimal.MaxValue
            End If
            expiration = mld.EndDateHour_

            ' Cutoffs are computed when at least one boundary is set; a missing one stays at
            ' Decimal.MaxValue in the arithmetic.
            If upper <> Decimal.MaxValue OrElse lower <> Decimal.MaxValue Then
                lowCutOff = lower + (upper - lower) * 0.3D
                midCutOff = lower + (upper - lower) * 0.6D
            Else
                lowCutOff = Decimal.MinValue
                midCutOff = Decimal.MinValue
            End If

        End Sub
        ''' <summary>
        ''' Maps parse progress onto 0 to 80% when no current-quarter work came first, so 50% parsed
        ''' reports 40.
        ''' </summary>
        Private Sub HistoryFolderParseProgress00to80(ByVal sender As Object, ByVal e As HistoryFileParsedEvent)
            If Me.mProgressPassing IsNot Nothing Then
                Me.mProgressPassing(CInt(e.PercentDone * 0.8))
            End If
        End Sub
        ''' <summary>
        ''' Maps parse progress onto 30 to 80% after the current-quarter section, so 50% parsed
        ''' reports 55 and 100% reports 80.
        ''' </summary>
        Private Sub HistoryFolderParseProgress30to80(ByVal sender As Object, ByVal e As HistoryFileParsedEvent)
            If Me.mProgressPassing IsNot Nothing Then
                Me.mProgressPassing(CInt(30 + (e.PercentDone * 0.5)))
            End If
        End Sub
        ''' <summary>
        ''' Runs on the UI thread. It turns the three hour counts into percentages on the test
        ''' qualification and restores the toolstrip.
        ''' </summary>
        Private Sub BGW_CalculateLoadUsagePercentComplete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            Dim bgw As System.ComponentModel.BackgroundWorker = TryCast(sender, System.ComponentModel.BackgroundWorker)
            If Me.mBackGroundWorkers.Contains(bgw) = False Then Exit Sub '-----> This task was terminated by a Clear/Clean Call during process, so do nothing.

            Dim results As BGW_CalculateLoadUsagePercentResults = Nothing
            If e.Cancelled = False AndAlso e.Error Is Nothing Then results = TryCast(e.Result, BGW_CalculateLoadUsagePercentResults)

            If bgw IsNot Nothing Then
                RemoveHandler bgw.DoWork, AddressOf BGW_CalculateLoadUsagePercentMain
                RemoveHandler bgw.RunWorkerCompleted, AddressOf BGW_CalculateLoadUsagePercentComplete
                RemoveHandler bgw.ProgressChanged, AddressOf BGW_CalculateLoadUsagePercentProgress
                RemoveHandler Me.tsbDataCancel.Click, AddressOf BGW_CalculateLoadUsagePercentCancel
                Me.mBackGroundWorkers.Remove(bgw)
            Else
                'GENERAL PLAN: If for some reason, the reference to the background worker gets lost, the thread continues to run
                '              while the form has allowance to create additional instances.  Generally speaking, this should
                '              NEVER happen.  However, to solve this problem, more thought must go into cleaning up code.
                RaiseMessage(SeverityLevel.Debug, "BUIQA-0115", "Lost reference to background worker, this should not happen!")
            End If

            'Calculate the load usage percentages and store
            If results IsNot Nothing AndAlso results.TestQualification IsNot Nothing Then
                Dim totalHours As Integer = results.HighLoadHourCount + results.MidLoadHourCount + results.LowLoadHourCount
                If totalHours <> 0 Then
                    ' Each share is scaled by 1000, rounded, then divided by 10 for one decimal
                    ' place: 1 of 3 hours gives 333.33, then 333, then 33.3, so the three can
                    ' total 99.9. Decimal rounding goes to even on halves, so 1 of 16 hours, 62.5,
                    ' becomes 6.2.
                    results.TestQualification.HighLoadPercentage_ = Math.Round((CDec(results.HighLoadHourCount) * 1000) / totalHours) / 10
                    results.TestQualification.MidLoadPercentage_ = Math.Round((CDec(results.MidLoadHourCount) * 1000) / totalHours) / 10
                    results.TestQualification.LowLoadPercentage_ = Math.Round((CDec(results.LowLoadHourCount) * 1000) / totalHours) / 10

                Else
                    ' With no counted hours, the percentages are cleared rather than set to zero.
                    results.TestQualification.HighLoadPercentage_ = Nothing
                    results.TestQualification.MidLoadPercentage_ = Nothing
                    results.TestQualification.LowLoadPercentage_ = Nothing

                End If
            End If
            Me.Rata1.RefreshActiveDisplay()

            'Enable toolstrip items
            Me.tspbDataProgress.Visible = False
            Me.tsbDataCancel.Visible = False
            Me.tsbCreate.Enabled = True
            Me.tsbDelete.Enabled = True
            Me.tsbLoad.Enabled = Me.mUsesCeDAR5
            Me.tsbSave.Enabled = Me.mUsesCeDAR5
            Me.tsbEvaluate.Enabled = True
            Me.tsbNext.Enabled = True
            Me.tsbPrevious.Enabled = True
            ' This button, disabled when the calculation started, is turned back on here.
            Me.tsbCalcLoadPercentages.Enabled = True
            Me.UseWaitCursor = False

        End Sub
        Private Sub BGW_CalculateLoadUsagePercentProgress(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
            Me.tspbDataProgress.Value = e.ProgressPercentage
        End Sub
        ''' <summary>
        ''' Requests cancellation of every worker in the list; the work method checks
        ''' CancellationPending between its steps.
        ''' </summary>
        Private Sub BGW_CalculateLoadUsagePercentCancel(ByVal sender As Object, ByVal e As System.EventArgs)
            For Each bgw As System.ComponentModel.BackgroundWorker In Me.mBackGroundWorkers
                bgw.CancelAsync()
            Next
        End Sub

#End Region

    End Class

End Namespace
