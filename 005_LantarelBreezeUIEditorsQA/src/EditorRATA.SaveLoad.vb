' Saves RATA test summaries to the database and loads them back, doing the database work on
' BackgroundWorker threads. The save and load button handlers lock the toolbar and grid, register
' a worker in mBackGroundWorkers and pass it an argument object. The DoWork method runs against
' the DIWrapper, and its completion handler, on the UI thread, updates mrtdCreatedRATAs and
' mrtdRetrievedRATAs and re-enables the controls. Each test is stored as TestSummaryData XML text,
' and a QARecordWrapper in TestSummary.Tag marks a test that already has a database record.
' Loading is limited to the quarter of a given date and to units whose ORIS code matches the
' monitoring plan.
#Region " Imports "

Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Lantarel.Breeze.DataImport
Imports System.IO

Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Xceed.Grid

#End Region ' Imports

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class EditorRATA
    Inherits System.Windows.Forms.UserControl

#Region " Class Variables & Structures "

    ''' <summary>
    ''' Per-test state kept for a RATA grid row: the unit/stack/pipe and monitoring system found in
    ''' the plan, an optional one-minute load PID, and the test summary. Once a test is loaded or
    ''' saved, its TestSummary.Tag holds its QARecordWrapper.
    ''' </summary>
    Friend Class QAUI_RATA_RowTagData
        Friend UnitStack As IUnitStackPipe
        Friend MinuteLoadPID As System.Nullable(Of Integer)
        Friend System As MonitoringSystemData
        Friend TestSummary As TestSummaryData
    End Class

    ''' <summary>
    ''' Argument bundle for a background worker that takes run data, the DIWrapper and an optional
    ''' parameter ID; the parameterless constructor leaves every field Nothing.
    ''' </summary>
    Friend Class BGW_PopulateRunLoadArgs
        Friend RunDataList As List(Of RATARunData)
        Friend DI As DIWrapper
        Friend PID As System.Nullable(Of Integer)
        Friend Sub New()
        End Sub
        Friend Sub New(ByVal list As List(Of RATARunData), ByVal dataInterface As DIWrapper, ByVal paramID As System.Nullable(Of Integer))
            RunDataList = list
            DI = dataInterface
            PID = paramID
        End Sub
    End Class

    ''' <summary>
    ''' Result bundle handing a list of run data back from a background worker to the UI thread.
    ''' </summary>
    Friend Class BGW_PopulateRunLoadResults
        Friend RunDataList As List(Of RATARunData)
        Public Sub New()
        End Sub
        Public Sub New(ByVal list As List(Of RATARunData))
            RunDataList = list
        End Sub
    End Class

    ''' <summary>
    ''' Argument bundle of monitoring plan, unit/stack/pipe, emission input options and test
    ''' qualification data for a background worker.
    ''' </summary>
    Friend Class BGW_CalculateLoadUsagePercentArgs
        Friend MonitoringPlan As MonitoringPlan
        Friend UnitStackPipe As IUnitStackPipe
        Friend EmissionInputs As InputOptions
        Friend TestQualification As TestQualificationData
        Friend Sub New()
        End Sub
        Friend Sub New(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal inputs As InputOptions, ByVal tqd As TestQualificationData)
            MonitoringPlan = mp
            UnitStackPipe = usp
            EmissionInputs = inputs
            TestQualification = tqd
        End Sub
    End Class

    ''' <summary>
    ''' Result bundle holding high, mid and low load hour counts together with the test
    ''' qualification data they go with.
    ''' </summary>
    Friend Class BGW_CalculateLoadUsagePercentResults
        Friend HighLoadHourCount As Integer
        Friend MidLoadHourCount As Integer
        Friend LowLoadHourCount As Integer
        Friend TestQualification As TestQualificationData
        Friend Sub New()
        End Sub
        Friend Sub New(ByVal highHours As Integer, ByVal midHours As Integer, ByVal lowHours As Integer, ByVal tqd As TestQualificationData)
            HighLoadHourCount = highHours
            MidLoadHourCount = midHours
            LowLoadHourCount = lowHours
            TestQualification = tqd
        End Sub
    End Class

    ''' <summary>
    ''' Passed to BGW_SaveRATAsMain; TestTags is a new list but holds the same row tag objects the
    ''' editor keeps, so Tag values set by the worker are seen by BGW_SaveRATAsComplete.
    ''' </summary>
    Friend Class BGW_SaveRATAsArgs
        Friend DIWrapper As DIWrapper
        Friend MonitoringPlan As MonitoringPlan
        Friend TestTags As List(Of QAUI_RATA_RowTagData)
        Friend Sub New()
        End Sub
        Friend Sub New(ByVal di As DIWrapper, ByVal mp As MonitoringPlan, ByVal tags As List(Of QAUI_RATA_RowTagData))
            DIWrapper = di
            MonitoringPlan = mp
            TestTags = tags
        End Sub
    End Class

    ''' <summary>
    ''' Passed to BGW_LoadRATAsMain; every reference field must be set or the worker returns
    ''' Nothing.
    ''' </summary>
    Friend Class BGW_LoadRATAsArgs
        Friend DIWrapper As DIWrapper
        Friend BreezeConfig As BreezeHourlyConfigDictionary
        Friend MonitoringPlan As MonitoringPlan
        ''' <summary>
        ''' Any date inside the wanted quarter; the worker widens it to the quarter's first and last
        ''' date-times.
        ''' </summary>
        Friend DateInRetrieveQuarter As Date
        Friend Sub New()
        End Sub
        Friend Sub New(ByVal di As DIWrapper, ByVal bzConfig As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal dtmDate As DateTime)
            MonitoringPlan = mp
            DIWrapper = di
            BreezeConfig = bzConfig
            DateInRetrieveQuarter = dtmDate
        End Sub
    End Class

    ''' <summary>
    ''' The field starts as an empty list, but BGW_LoadRATAsMain replaces it with its own list.
    ''' </summary>
    Friend Class BGW_LoadRATAsResults
        Friend RATATags As List(Of QAUI_RATA_RowTagData) = New List(Of QAUI_RATA_RowTagData)
        Friend Sub New()
        End Sub
    End Class

    Private Enum GridDisplay
        RATATest
        RATAConflict
    End Enum

    Private Enum ElementAddLevelEnum
        None
        LoadRun
        RunData
        RunDataWithTraverse
        PGVPAETB
    End Enum

    Private Delegate Sub ProgressReportingDelegate(ByVal percent As Integer)

#End Region

#Region " Form Control Handling "

    ''' <summary>
    ''' Validation runs first so the Validating and Validated events of the Rata1 editor's child
    ''' controls are raised before the tag list is gathered.
    ''' </summary>
    Private Sub tsbSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbSave.Click
        Try
            Me.Rata1.ValidateChildren()

            ' Toolbar buttons and grid stay disabled until BGW_SaveRATAsComplete, so no second
            ' save or load can start while the worker changes the shared tag objects.
            Me.Cursor = Cursors.WaitCursor
            Me.tsbCreate.Enabled = False
            Me.tsbLoad.Enabled = False
            Me.tsbSave.Enabled = False
            Me.tsbPrevious.Enabled = False
            Me.tsbNext.Enabled = False
            Me.tspbRATAsProgress.Visible = True
            Me.tspbRATAsProgress.Style = ProgressBarStyle.Marquee
            Me.xgcRATAs.Enabled = False

            Dim bgwSave As New BackgroundWorker
            ' BGW_SaveRATAsComplete acts only on workers still held in mBackGroundWorkers, so the
            ' worker is added before it is started.
            mBackGroundWorkers.Add(bgwSave)
            AddHandler bgwSave.DoWork, AddressOf BGW_SaveRATAsMain
            AddHandler bgwSave.RunWorkerCompleted, AddressOf BGW_SaveRATAsComplete

            ' Created tests go first, then retrieved ones, and Nothing entries are skipped in both
            ' lists.
            Dim rtdList As New List(Of QAUI_RATA_RowTagData)
            For Each rtd As QAUI_RATA_RowTagData In Me.mrtdCreatedRATAs
                If (rtd IsNot Nothing) Then
                    rtdList.Add(rtd)
                End If
            Next

            For Each rtd As QAUI_RATA_RowTagData In Me.mrtdRetrievedRATAs
                If (rtd IsNot Nothing) Then
                    rtdList.Add(rtd)
                End If
            Next

            Dim bgwaSaveArgs As New BGW_SaveRATAsArgs(Me.mdiDIWrapper, Me.mmpMonPlan, rtdList)
            bgwSave.RunWorkerAsync(bgwaSaveArgs)
        Catch exError As Exception
            ' On a failure before the worker starts, the controls disabled above are re-enabled so
            ' the editor stays usable.
            MsgBox("Error is processing save RATAs click event:  " & exError.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
            MessageRaising.RaiseMessage(SeverityLevel.Errored, "BUIQA-0150", exError.Message)
            Me.Cursor = Cursors.Default
            Me.xgcRATAs.Enabled = True
            Me.tspbRATAsProgress.Style = ProgressBarStyle.Continuous
            Me.tspbRATAsProgress.Visible = False
            Me.tsbNext.Enabled = True
            Me.tsbPrevious.Enabled = False
            Me.tsbSave.Enabled = Me.mUsesCeDAR5
            Me.tsbLoad.Enabled = Me.mUsesCeDAR5
            Me.tsbCreate.Enabled = True
        End Try
    End Sub


    ''' <summary>
    ''' Runs on the worker thread. e.Result is False if an argument is missing or any test fails to
    ''' create or save; otherwise it is True, including when TestTags is empty.
    ''' </summary>
    Private Sub BGW_SaveRATAsMain(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim bgw As BackgroundWorker = TryCast(sender, BackgroundWorker)
        Dim bgwaSaveArgs As BGW_SaveRATAsArgs = TryCast(e.Argument, BGW_SaveRATAsArgs)
        If ((bgw Is Nothing) OrElse (bgwaSaveArgs Is Nothing) OrElse (bgwaSaveArgs.DIWrapper Is Nothing) OrElse (bgwaSaveArgs.MonitoringPlan Is Nothing) OrElse _
            (bgwaSaveArgs.TestTags Is Nothing)) Then
            e.Result = False
            Return
        End If

        Dim bolResults As Boolean = True

        ' A unit lookup is needed only for tests whose summary has no Tag, since only those get a
        ' new record that needs a location ID.
        Dim loadUnitNumbers As Boolean = False
        For Each rtd As QAUI_RATA_RowTagData In bgwaSaveArgs.TestTags
            If ((rtd IsNot Nothing) AndAlso (rtd.TestSummary IsNot Nothing) AndAlso _
                (rtd.TestSummary.Tag Is Nothing)) Then
                loadUnitNumbers = True
                Exit For
            End If
        Next rtd

        ' Maps trimmed EDR unit ID to CEDAR unit PID for units whose ORIS code is numeric and
        ' equals the plan's ORIS code; an ORIS text such as "N/A" is skipped. A repeated EDR unit
        ' ID makes Add throw, which ends the work with e.Error set.
        Dim dictEDRUnitToCEDARUnit As New Dictionary(Of String, Integer)
        If (loadUnitNumbers = True) Then
            Dim listUnitPIDs As Integer() = bgwaSaveArgs.DIWrapper.GetListOfTypeXPIDs(ParameterTypeEnum.Unit)
            For ndx As Integer = 0 To listUnitPIDs.Length - 1
                Dim intPID As Integer = listUnitPIDs(ndx)
                Dim strORIS As String = bgwaSaveArgs.DIWrapper.Utils_GetORISCodeForCedarUnit(intPID)
                If ((IsNumeric(strORIS) = True) AndAlso (CInt(strORIS) = bgwaSaveArgs.MonitoringPlan.ORISCode_)) Then
                    Dim strEDRUnitID As String = bgwaSaveArgs.DIWrapper.Utils_GetEDRUnitIDForCedarUnit(intPID).Trim
                    dictEDRUnitToCEDARUnit.Add(strEDRUnitID, intPID)
                End If
            Next ndx
        End If

        For Each rtd As QAUI_RATA_RowTagData In bgwaSaveArgs.TestTags
            If ((rtd IsNot Nothing) AndAlso (rtd.TestSummary IsNot Nothing)) Then
                ' A QARecordWrapper in Tag means the test already has a record and is updated;
                ' otherwise a new record is created.
                Dim di As QARecordWrapper = TryCast(rtd.TestSummary.Tag, QARecordWrapper)
                If (di Is Nothing) Then

                    ' Location ID stays 0 when the test's trimmed USPID is not in the map.
                    Dim intLocationID As Integer = 0
                    If (dictEDRUnitToCEDARUnit.ContainsKey(rtd.TestSummary.USPID.Trim) = True) Then
                        intLocationID = dictEDRUnitToCEDARUnit.Item(rtd.TestSummary.USPID.Trim)
                    End If

                    ' For a new record a Blank result code is stored as an empty string rather
                    ' than as an enum name.
                    Dim strTestResult As String = ""
                    If (rtd.TestSummary.TestResultCode <> TestSummaryTestResultCodeType.Blank) Then
                        strTestResult = FirstEnumName(rtd.TestSummary.TestResultCode)
                    End If

                    ' The whole TestSummaryData is serialized to UTF-8 XML in memory and read back
                    ' as a string; BGW_LoadRATAsMain deserializes this same text from TestInfo.
                    Dim xsTestSerializer As New XmlSerializer(GetType(TestSummaryData))
                    Dim memData As New MemoryStream
                    Dim xmlWrtr As New System.Xml.XmlTextWriter(memData, System.Text.Encoding.UTF8)
                    xmlWrtr.Formatting = Xml.Formatting.Indented
                    xsTestSerializer.Serialize(xmlWrtr, rtd.TestSummary)
                    ' The stream must be rewound after serializing, or ReadToEnd would start at
                    ' the end and return nothing.
                    memData.Seek(0, SeekOrigin.Begin)
                    Dim strTestSummaryXml As String = (New StreamReader(memData)).ReadToEnd()

                    ' Creates the record with the system type code as text, the editor's test name
                    ' constant, the test's begin and end times, the result text and the XML.
                    Dim qarw As QARecordWrapper = bgwaSaveArgs.DIWrapper.CreateQATest(0, intLocationID, rtd.System.SystemTypeCode.ToString, "", Me.MCONST_DBTESTNAME, rtd.TestSummary.BeginDateTime_, _
                                                                 rtd.TestSummary.EndDateTime_, strTestResult, strTestSummaryXml)
                    ' A failed create raises a message and marks the overall result False, but the
                    ' loop goes on with the remaining tests.
                    If (qarw Is Nothing) Then
                        MessageRaising.RaiseMessage(SeverityLevel.ProcessStop, "BUIQA-0151", String.Format("Unable to save RATA test {0}.", rtd.TestSummary.TestNumber))
                        bolResults = False
                    End If
                    ' A created record is kept in Tag so a later save updates it rather than
                    ' creating another; a failed create leaves Tag Nothing, so the test is tried
                    ' again next time.
                    rtd.TestSummary.Tag = qarw
                Else
                    Dim xsTestSerializer As New XmlSerializer(GetType(TestSummaryData))
                    Dim memData As New MemoryStream
                    Dim xmlWrtr As New System.Xml.XmlTextWriter(memData, System.Text.Encoding.UTF8)
                    xmlWrtr.Formatting = Xml.Formatting.Indented
                    xsTestSerializer.Serialize(xmlWrtr, rtd.TestSummary)
                    memData.Seek(0, SeekOrigin.Begin)
                    Dim strTestSummaryXml As String = (New StreamReader(memData)).ReadToEnd()

                    ' The existing record is updated in place with times, result and XML before
                    ' SaveQATest writes it.
                    di.QAStartTime = rtd.TestSummary.BeginDateTime_
                    di.QAEndTime = rtd.TestSummary.EndDateTime_
                    di.Result = FirstEnumName(rtd.TestSummary.TestResultCode)
                    di.TestInfo = strTestSummaryXml
                    If (bgwaSaveArgs.DIWrapper.SaveQATest(di) = False) Then
                        MessageRaising.RaiseMessage(SeverityLevel.ProcessStop, "BUIQA-0152", String.Format("Unable to save RATA test {0}.", rtd.TestSummary.TestNumber))
                        bolResults = False
                    End If
                End If
            End If
        Next rtd

        e.Result = bolResults
    End Sub

    ''' <summary>
    ''' Handles only workers still registered in mBackGroundWorkers; for any other sender nothing is
    ''' done, not even restoring the controls.
    ''' </summary>
    Private Sub BGW_SaveRATAsComplete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        'Assume we are in the Main UI thread
        Dim bgw As BackgroundWorker = TryCast(sender, BackgroundWorker)
        If (Me.mBackGroundWorkers.Contains(bgw) = True) Then

            ' Error is tested first because reading e.Result throws when the worker ended with an
            ' exception; an exception therefore counts as a failed save.
            Dim bolResults As Boolean = e.Error Is Nothing AndAlso CType(e.Result, Boolean)

            If (bgw IsNot Nothing) Then
                RemoveHandler bgw.DoWork, AddressOf BGW_SaveRATAsMain
                RemoveHandler bgw.RunWorkerCompleted, AddressOf BGW_SaveRATAsComplete
                Me.mBackGroundWorkers.Remove(bgw)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.BUErrored, "BUIQA-0153", "Lost reference to background worker, this should not happen!")
            End If

            If (bolResults = False) Then
                MsgBox("Errors occurred in saving the RATA tests.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            End If

            ' Created tests that now carry a Tag were saved, so they move to the retrieved list;
            ' unsaved ones stay in mrtdCreatedRATAs. They are collected first because removing
            ' from a list inside its own For Each would throw.
            Dim lstCreatedTagsProcessed As New List(Of QAUI_RATA_RowTagData)
            For Each rtd As QAUI_RATA_RowTagData In Me.mrtdCreatedRATAs
                If ((rtd IsNot Nothing) AndAlso (rtd.TestSummary IsNot Nothing) AndAlso _
                    (rtd.TestSummary.Tag IsNot Nothing)) Then
                    lstCreatedTagsProcessed.Add(rtd)
                End If
            Next rtd

            For Each ctp As QAUI_RATA_RowTagData In lstCreatedTagsProcessed
                Me.mrtdCreatedRATAs.Remove(ctp)
                Me.mrtdRetrievedRATAs.Add(ctp)
            Next

            lstCreatedTagsProcessed.Clear()
            lstCreatedTagsProcessed = Nothing

            ' Re-enables the controls that tsbSave_Click disabled.
            Me.xgcRATAs.Enabled = True
            Me.tspbRATAsProgress.Style = ProgressBarStyle.Blocks
            Me.tspbRATAsProgress.Visible = False
            Me.tsbNext.Enabled = True
            Me.tsbPrevious.Enabled = True
            Me.tsbSave.Enabled = Me.mUsesCeDAR5
            Me.tsbLoad.Enabled = Me.mUsesCeDAR5
            Me.tsbCreate.Enabled = True
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Clears the editor, the grid rows and the retrieved list before loading; tests in
    ''' mrtdCreatedRATAs are kept.
    ''' </summary>
    Private Sub tsbLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbLoad.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.tsbCreate.Enabled = False
            Me.tsbLoad.Enabled = False
            Me.tsbSave.Enabled = False
            Me.tsbNext.Enabled = False
            Me.tsbPrevious.Enabled = False
            Me.tspbRATAsProgress.Visible = True
            Me.tspbRATAsProgress.Style = ProgressBarStyle.Marquee

            Me.Rata1.QATestSummaryData = Nothing
            Me.xgcRATAs.HeaderRows.Clear()
            Me.xgcRATAs.DataRows.Clear()
            Me.mrtdRetrievedRATAs.Clear()

            Dim bgwLoad As New BackgroundWorker
            mBackGroundWorkers.Add(bgwLoad)
            AddHandler bgwLoad.DoWork, AddressOf BGW_LoadRATAsMain
            AddHandler bgwLoad.RunWorkerCompleted, AddressOf BGW_LoadRATAsComplete

            ' The quarter to load is the one holding the inputs' first date in quarter.
            Dim bgwaLoad As New BGW_LoadRATAsArgs(Me.mdiDIWrapper, Me.mbcngBreezeConfig, Me.mmpMonPlan, Me.memmInputs.FirstDateInQuarter)
            bgwLoad.RunWorkerAsync(bgwaLoad)

        Catch exError As Exception
            ' On a failure before the worker starts, the controls are re-enabled and the cursor
            ' reset.
            MsgBox("Error is processing load RATAs click event:  " & exError.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
            MessageRaising.RaiseMessage(SeverityLevel.Errored, "BUIQA-0154", exError.Message)
            Me.Cursor = Cursors.WaitCursor
            Me.tsbCreate.Enabled = True
            Me.tsbLoad.Enabled = Me.mUsesCeDAR5
            Me.tsbSave.Enabled = Me.mUsesCeDAR5
            Me.tsbNext.Enabled = True
            Me.tsbPrevious.Enabled = True
            Me.tspbRATAsProgress.Visible = False
            Me.tspbRATAsProgress.Style = ProgressBarStyle.Continuous
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. e.Result is a BGW_LoadRATAsResults, or Nothing when arguments are
    ''' missing or GetQATests returns Nothing.
    ''' </summary>
    Private Sub BGW_LoadRATAsMain(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim bgw As BackgroundWorker = TryCast(sender, BackgroundWorker)
        Dim bgwaLoadArgs As BGW_LoadRATAsArgs = TryCast(e.Argument, BGW_LoadRATAsArgs)
        If ((bgw Is Nothing) OrElse (bgwaLoadArgs Is Nothing) OrElse (bgwaLoadArgs.DIWrapper Is Nothing) OrElse (bgwaLoadArgs.MonitoringPlan Is Nothing) OrElse _
            (bgwaLoadArgs.BreezeConfig Is Nothing)) Then
            e.Result = Nothing
            Return
        End If

        ' Retrieval runs from the first date of the quarter to its last date-time.
        Dim dtmFirstDateOfRetrieval As DateTime = CalendarRoutines.GetFirstDateInQuarter(bgwaLoadArgs.DateInRetrieveQuarter)
        Dim dtmLastDateOfRetrieval As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(bgwaLoadArgs.DateInRetrieveQuarter)

        'Get a list of CEDARS units for our facility
        Dim arrintUnitPIDs As Integer() = bgwaLoadArgs.DIWrapper.GetListOfTypeXPIDs(ParameterTypeEnum.Unit)
        ' Keeps unit PIDs whose ORIS code matches the plan and whose EDR unit ID is found as a
        ' unit/stack/pipe in the plan; only tests for these units are asked for.
        Dim listCEDARUnitIDs2 As New List(Of Integer)
        For Each intPID As Integer In arrintUnitPIDs
            Dim strORISCode As String = bgwaLoadArgs.DIWrapper.Utils_GetORISCodeForCedarUnit(intPID)
            If ((IsNumeric(strORISCode) = True) AndAlso (CInt(strORISCode) = bgwaLoadArgs.MonitoringPlan.ORISCode_)) Then
                Dim strEDRUnitID As String = bgwaLoadArgs.DIWrapper.Utils_GetEDRUnitIDForCedarUnit(intPID).Trim
                Dim paUnitStackPipe As IUnitStackPipe = bgwaLoadArgs.MonitoringPlan.FindUnitStackPipe_(strEDRUnitID)
                If (paUnitStackPipe IsNot Nothing) Then
                    listCEDARUnitIDs2.Add(intPID)
                End If
            End If
        Next

        ' Queries records of the editor's test name in the quarter for the kept units; the
        ' remaining filters are passed as Nothing or empty strings.
        Dim listQARS As List(Of QARecordWrapper) = bgwaLoadArgs.DIWrapper.GetQATests(dtmFirstDateOfRetrieval, dtmLastDateOfRetrieval, Me.MCONST_DBTESTNAME, Nothing, listCEDARUnitIDs2, "", "", "")
        If (listQARS IsNot Nothing) Then
            Dim listRATATags As New List(Of QAUI_RATA_RowTagData)
            Dim xmlQATest As TestSummaryData = Nothing
            Dim xsTestSerializer As XmlSerializer = New XmlSerializer(GetType(TestSummaryData))
            Dim strReader As StringReader = Nothing

            'Cycle through each test found in DI, trying to match the USPID with a unitstack and monitoring system and only keep the ones having one
            Dim rtdLast As QAUI_RATA_RowTagData = Nothing
            ' Records with no TestInfo are skipped, and a record whose XML fails to deserialize
            ' raises a message and is skipped too.
            For Each qarw As QARecordWrapper In listQARS
                If ((qarw IsNot Nothing) AndAlso (String.IsNullOrEmpty(qarw.TestInfo) = False)) Then
                    xmlQATest = Nothing
                    Try
                        strReader = New StringReader(qarw.TestInfo)
                        xmlQATest = TryCast(xsTestSerializer.Deserialize(strReader), TestSummaryData)
                    Catch exError As Exception
                        MessageRaising.RaiseMessage(SeverityLevel.ProcessStop, "BUIQA-0155", "Error in deserializing RATA test from database.", New String() {exError.Message})
                        xmlQATest = Nothing
                    End Try

                    Dim paUnitStackPipe As IUnitStackPipe = Nothing
                    Dim msdMonSys As MonitoringSystemData = Nothing
                    Dim pidMinuteLoadPID As System.Nullable(Of Integer) = Nothing
                    'If this QA item is a RATA test then create the tags necessary
                    If (xmlQATest IsNot Nothing) AndAlso (xmlQATest.TestTypeCode = TestTypeCodeType.RATA) Then
                        ' The record is kept in Tag so a later save updates it rather than
                        ' creating a copy.
                        xmlQATest.Tag = qarw

                        ' A test is kept only when both its USPID and its monitoring system ID are
                        ' found in the plan; other tests are dropped without a message.
                        paUnitStackPipe = bgwaLoadArgs.MonitoringPlan.FindUnitStackPipe_(xmlQATest.USPID)
                        If (paUnitStackPipe IsNot Nothing) Then
                            msdMonSys = paUnitStackPipe.FindMonSystem_(xmlQATest.MonitoringSystemID)
                        End If

                        'Find a minute load PID associated with this 
                        If (msdMonSys IsNot Nothing) Then
                            ' Looks up the Breeze config entry for the unit's Load parameter; only
                            ' a CEM data source gives a PID.
                            Dim strItemName As String = HourlyParameterFunctions.AssembleItemName(bgwaLoadArgs.MonitoringPlan.ORISCode_, paUnitStackPipe.ID_, BreezeHourlyParameterEnum.Load, Nothing)
                            If (bgwaLoadArgs.BreezeConfig.ContainsKey(strItemName) = True) Then
                                Dim bcrMONLVL As BreezeHourlyConfigRecord = bgwaLoadArgs.BreezeConfig.Item(strItemName)
                                If (bcrMONLVL.DataSourceType = DataSourceTypeEnum.CEM) Then
                                    pidMinuteLoadPID = bcrMONLVL.DataSourcePID
                                End If
                                If (pidMinuteLoadPID IsNot Nothing) Then
                                    ' Rebuilds the PID from its unit, parameter group, regs and
                                    ' group item parts, with the third AssemblePID part set to 2.
                                    pidMinuteLoadPID = PIDFunctions.AssemblePID(PIDFunctions.GetPIDPart(pidMinuteLoadPID.Value, PIDFunctions.PIDPartEnum.PIDPart_Unit), PIDFunctions.GetPIDPart(pidMinuteLoadPID.Value, PIDFunctions.PIDPartEnum.PIDPart_ParamGroup), 2, PIDFunctions.GetPIDPart(pidMinuteLoadPID.Value, PIDFunctions.PIDPartEnum.PIDPart_Regs), PIDFunctions.GetPIDPart(pidMinuteLoadPID.Value, PIDFunctions.PIDPartEnum.PIDPart_GroupItem))
                                    'See if this PID is really a part of our database
                                    If (bgwaLoadArgs.DIWrapper.Param_DoesExist(pidMinuteLoadPID.Value) = False) Then
                                        MessageRaising.RaiseMessage(SeverityLevel.ProcessStop, "BUIQA-0156", "One minute load PID {0} not fournd in DI, unable to evaluation run load data.", New String() {PIDFunctions.PIDToStr(pidMinuteLoadPID.Value)})
                                        pidMinuteLoadPID = Nothing
                                    End If
                                End If
                            End If

                            ' One row tag is made for each kept RATA test.
                            rtdLast = New QAUI_RATA_RowTagData
                            rtdLast.UnitStack = paUnitStackPipe
                            rtdLast.System = msdMonSys
                            rtdLast.MinuteLoadPID = pidMinuteLoadPID
                            rtdLast.TestSummary = xmlQATest

                            listRATATags.Add(rtdLast)
                        End If
                    End If
                End If
            Next qarw

            'Okay, we are all done. The main user interface thread will now take these loaded tests and display them
            Dim bgwrResults As New BGW_LoadRATAsResults
            bgwrResults.RATATags = listRATATags
            e.Result = bgwrResults
        Else
            e.Result = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. mrtdRetrievedRATAs is cleared first, so a cancelled, failed or empty
    ''' load leaves it empty; on success it becomes the worker's own list.
    ''' </summary>
    Private Sub BGW_LoadRATAsComplete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        'Assume we are in the Main UI thread
        Dim bgwrResults As BGW_LoadRATAsResults = Nothing
        Me.mrtdRetrievedRATAs.Clear()
        If (e.Cancelled = False AndAlso e.Error Is Nothing) Then
            bgwrResults = TryCast(e.Result, BGW_LoadRATAsResults)
            If ((bgwrResults IsNot Nothing) AndAlso (bgwrResults.RATATags IsNot Nothing)) Then
                Me.mrtdRetrievedRATAs = bgwrResults.RATATags
            End If
        End If

        ' Unlike the save path, this handler does not check mBackGroundWorkers before releasing
        ' the worker.
        Dim bgw As BackgroundWorker = TryCast(sender, BackgroundWorker)
        If (bgw IsNot Nothing) Then
            RemoveHandler bgw.DoWork, AddressOf BGW_LoadRATAsMain
            RemoveHandler bgw.RunWorkerCompleted, AddressOf BGW_LoadRATAsComplete
            Me.mBackGroundWorkers.Remove(bgw)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.BUErrored, "BUIQA-0157", "Lost reference to background worker, this should not happen!")
        End If

        ' Runs only after mrtdRetrievedRATAs has been replaced and the worker released; the
        ' controls are re-enabled afterwards.
        LoadTestGrid()
        Me.tspbRATAsProgress.Visible = False
        Me.tspbRATAsProgress.Style = ProgressBarStyle.Continuous
        Me.tsbPrevious.Enabled = True
        Me.tsbNext.Enabled = True
        Me.tsbLoad.Enabled = Me.mUsesCeDAR5
        Me.tsbSave.Enabled = Me.mUsesCeDAR5
        Me.tsbCreate.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

#End Region ' Form Handling

End Class
End Namespace
