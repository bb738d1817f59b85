Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Common.General
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.CedarAxBridge
Imports Xceed.Grid
Imports Lantarel.Breeze.DataImport

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class EditorRATA
    Inherits System.Windows.Forms.UserControl
    Implements QA.IQATestEditor

#Region "Constants"

#End Region

#Region "Private"

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Creates a test for a system the user picks. The user may then copy tester details and run
    ''' timing from an earlier test. A cancelled system choice does nothing.
    ''' </summary>
    Private Sub tsbCreate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbCreate.Click

        ''Call on the QA Utility Form to make assignments for the user.
        Dim dateEndQuarter As Nullable(Of Date) = Nothing
        If Not memmInputs Is Nothing Then
            dateEndQuarter = CalendarRoutines.GetLastDateTimeInQuarter(memmInputs.FirstDateInQuarter)
        End If
        Dim monsys As QAUIUtilities.MonSysUSP_Selection = QAUIUtilities.SelectSystemForRATA(mmpMonPlan, dateEndQuarter, True)

        Try
            If Not monsys Is Nothing Then
                Dim rtdNewRATA As QAUI_RATA_RowTagData = CreateRATA(monsys)

                'Next, if we have a RATA created, allow the user to choose whether a new one is created of an existing one
                'is loaded for this system.
                If Not rtdNewRATA Is Nothing Then
                    Dim lsTestToSelectFrom As New List(Of TestSummaryData)

                    'Load up the tests that we are to choose from.
                    Dim tsdSelectedTest As TestSummaryData = Nothing
                    ' Candidates are gathered in the order created, imported, retrieved. Null
                    ' entries and entries without a test summary are skipped. When nothing is
                    ' left, no selection is offered and the new test keeps only the defaults from
                    ' CreateRATA.
                    If mrtdCreatedRATAs.Count > 0 Then
                        For Each rtdRATA As QAUI_RATA_RowTagData In mrtdCreatedRATAs
                            If Not rtdRATA Is Nothing AndAlso Not rtdRATA.TestSummary Is Nothing Then
                                lsTestToSelectFrom.Add(rtdRATA.TestSummary)
                            End If
                        Next
                    End If

                    If mrtdImportedRATAs.Count > 0 Then
                        For Each rtdRATA As QAUI_RATA_RowTagData In mrtdImportedRATAs
                            If Not rtdRATA Is Nothing AndAlso Not rtdRATA.TestSummary Is Nothing Then
                                lsTestToSelectFrom.Add(rtdRATA.TestSummary)
                            End If
                        Next
                    End If

                    If mrtdRetrievedRATAs.Count > 0 Then
                        For Each rtdRATA As QAUI_RATA_RowTagData In mrtdRetrievedRATAs
                            If Not rtdRATA Is Nothing AndAlso Not rtdRATA.TestSummary Is Nothing Then
                                lsTestToSelectFrom.Add(rtdRATA.TestSummary)
                            End If
                        Next
                    End If

                    If lsTestToSelectFrom.Count > 0 Then
                        ' A Nothing result is handled below by skipping all copying.
                        tsdSelectedTest = QAUIUtilities.SelectQATest(mmpMonPlan, lsTestToSelectFrom)

                    End If

                    Dim lsImportedRunData As List(Of RATARunData) = Nothing
                    Dim lsImportedAirEmissionTestingData As List(Of AirEmissionTestingData) = Nothing
                    Dim lsNewRunData As List(Of RATARunData) = Nothing
                    Dim lsNewAirEmissionTestingData As List(Of AirEmissionTestingData) = Nothing


                    If Not tsdSelectedTest Is Nothing Then
                        'Retrieve the Air emission data from the file
                        lsImportedAirEmissionTestingData = tsdSelectedTest.AirEmissionTestingData
                        Dim ratData As RATAData = Nothing
                        ' Only the first item of the source test and its first summary are read,
                        ' so run data from any further load levels is not copied.
                        If tsdSelectedTest.Items.Count > 0 Then
                            ratData = TryCast(tsdSelectedTest.Items(0), RATAData)
                        End If

                        Dim ratrsd As RATASummaryData = Nothing
                        If Not ratData Is Nothing AndAlso ratData.RATASummaryData.Count > 0 Then
                            ratrsd = ratData.RATASummaryData(0)
                        End If
                        If Not ratrsd Is Nothing Then
                            lsImportedRunData = ratrsd.RATARunData
                        End If

                        'Next, if we have a new RATA created in the new system, find the run data so that we can take
                        'the attributes from the run data for the new test.
                        If Not rtdNewRATA.TestSummary Is Nothing AndAlso Not rtdNewRATA.TestSummary.AirEmissionTestingData Is Nothing Then
                            lsNewAirEmissionTestingData = rtdNewRATA.TestSummary.AirEmissionTestingData
                        End If

                        If Not rtdNewRATA.TestSummary Is Nothing AndAlso rtdNewRATA.TestSummary.Items.Count > 0 Then
                            ratData = TryCast(rtdNewRATA.TestSummary.Items(0), RATAData)
                            If Not ratData Is Nothing AndAlso ratData.RATASummaryData.Count > 0 Then
                                ratrsd = ratData.RATASummaryData(0)
                            End If
                            If Not ratrsd Is Nothing Then
                                lsNewRunData = ratrsd.RATARunData
                            End If
                        End If


                        'Go through the imported run data and assign the attributes from it to the
                        If Not lsImportedAirEmissionTestingData Is Nothing AndAlso Not lsNewAirEmissionTestingData Is Nothing Then
                            ' Each tester record is copied field by field into a new object and
                            ' appended to the new test, so later edits to the new test do not
                            ' touch the source test's records.
                            For Each aetdImported As AirEmissionTestingData In lsImportedAirEmissionTestingData
                                If Not aetdImported Is Nothing Then
                                    Dim aetdNew As New AirEmissionTestingData
                                    aetdNew.AETBEmail = aetdImported.AETBEmail
                                    aetdNew.AETBName = aetdImported.AETBName
                                    aetdNew.AETBPhoneNumber = aetdImported.AETBPhoneNumber
                                    aetdNew.ExamDate = aetdImported.ExamDate
                                    aetdNew.ProviderEmail = aetdImported.ProviderEmail
                                    aetdNew.ProviderName = aetdImported.ProviderName
                                    aetdNew.QIFirstName = aetdImported.QIFirstName
                                    aetdNew.QILastName = aetdImported.QILastName
                                    aetdNew.QIMiddleInitial = aetdImported.QIMiddleInitial

                                    lsNewAirEmissionTestingData.Add(aetdNew)
                                End If
                            Next
                        End If

                        ' Copying is skipped when either run list is Nothing. Timing, gross load
                        ' and run number carry over. CEM and reference values start blank so the
                        ' new test holds no results from the earlier one, and every copied run is
                        ' reset to a normal test status.
                        If Not lsImportedRunData Is Nothing AndAlso Not lsNewRunData Is Nothing Then
                            For Each rrdImported As RATARunData In lsImportedRunData
                                If Not rrdImported Is Nothing Then
                                    Dim rrdNew As New RATARunData
                                    rrdNew.BeginDate = rrdImported.BeginDate
                                    rrdNew.BeginHour = rrdImported.BeginHour
                                    rrdNew.BeginMinute = rrdImported.BeginMinute
                                    rrdNew.EndDate = rrdImported.EndDate
                                    rrdNew.EndHour = rrdImported.EndHour
                                    rrdNew.EndMinute = rrdImported.EndMinute
                                    rrdNew.GrossUnitLoad = rrdImported.GrossUnitLoad
                                    rrdNew.CEMValue = ""
                                    rrdNew.RATAReferenceValue = ""
                                    rrdNew.RunNumber = rrdImported.RunNumber

                                    rrdNew.RunStatusCode = RunStatusCodeType.RUNUSED

                                    lsNewRunData.Add(rrdNew)
                                End If
                            Next
                        End If

                    End If

                    ' The new test is added only after the candidate list was built, so it is
                    ' never offered as its own copy source. If the reload below throws, the test
                    ' stays in this list.
                    mrtdCreatedRATAs.Add(rtdNewRATA)


                    'Force a reload of everything.
                    Me.xgcRATAs.DataRows.Clear()
                    ' Rows were cleared just above so the grid is rebuilt once, now including the
                    ' new test, instead of gaining duplicate rows.
                    LoadTestGrid()
                End If
            End If

        Catch exErr As Exception
            MsgBox("Error in processing Create click event:  " & exErr.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.BasicUserError, "BUIQA-0184", exErr.Message)
        End Try


    End Sub

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Returns Nothing when monsys is Nothing. Otherwise it returns an unsaved test with one load
    ''' level, one summary, no runs, a QA test reason, a blank result code and grace period
    ''' indicator 1.
    ''' </summary>
    Private Function CreateRATA(ByVal monsys As QAUIUtilities.MonSysUSP_Selection) As QAUI_RATA_RowTagData
        'Hardwire the creation of a RATA Test Exam with one "Operating Level".
        'This is only a temporary measure.

        Dim tsdRATATest As New TestSummaryData

        Dim dateEndQuarter As DateTime = If(memmInputs Is Nothing, CalendarRoutines.GetLastDateTimeInQuarter(DateTime.Today), memmInputs.LastDateTimeInQuarter)

        Dim rtdTestToReturn As QAUI_RATA_RowTagData = Nothing

        If Not monsys Is Nothing Then

            tsdRATATest.USPID = monsys.UnitStackPipe.ID_()

            tsdRATATest.TestTypeCode = TestTypeCodeType.RATA
            tsdRATATest.MonitoringSystemID = monsys.MonitorSystem.MonitoringSystemID
            tsdRATATest.ComponentID = ""
            tsdRATATest.SpanScaleCode = SpanScaleCodeType._0
            ' For example, system ID 101 in quarter number 4 gives "101-<year>" style text
            ' "101-RATA<year>Q4". Tests created for the same system in the same quarter get the
            ' same number.
            tsdRATATest.TestNumber = String.Format("{0}-RATA{1}Q{2}", monsys.MonitorSystem.MonitoringSystemID, dateEndQuarter.Year(), CalendarRoutines.GetQuarterNumber(dateEndQuarter))
            tsdRATATest.TestReasonCode = TestReasonCodeType.QA


            tsdRATATest.TestDescription = ""
            tsdRATATest.TestResultCode = TestSummaryTestResultCodeType.Blank
            tsdRATATest.BeginDateTime_ = Nothing
            tsdRATATest.EndDateTime_ = Nothing
            tsdRATATest.GracePeriodIndicator = XmlQACert.IndicatorType._1
            tsdRATATest.Year = ""
            tsdRATATest.Quarter = ""
            tsdRATATest.TestComment = ""

            Dim ratData As New RATAData
            ' Kept at 1 to match the single RATASummaryData added below.
            ratData.NumberOfLoadLevels_ = 1
            ratData.RelativeAccuracy_ = Nothing
            ratData.RATAFrequencyCode = RATAFrequencyCodeType._0
            ratData.OverallBiasAdjustmentFactor_ = Nothing
            tsdRATATest.Items.Add(ratData)

            'The reason that the RATASummaryData() is used is so that the operating data.
            '  Requirements are that the RATA has to have the number of operating levels
            'One test summary to parallel the test summary data. Make a new RATASummaryData() and starts to fill with the
            '  appropriate data that is filled in for each 


            Dim ratrsdOperating As New RATASummaryData()

            'Get the Monitor Load
            Dim mldLevel As MonitoringLoadData = Nothing
            Dim bAssumeNormalLevel As Boolean = False
            If Not monsys.UnitStackPipe Is Nothing Then
                mldLevel = monsys.UnitStackPipe.FindMonitorLoad_(dateEndQuarter)
                ' Only qualifications with an empty EndDate count as current. The first current
                ' Frequent_Ops or Seasonal qualification sets the flag and ends the search.
                For Each mqd As MonitoringQualificationData In monsys.UnitStackPipe.MonitoringQualificationData()
                    If String.IsNullOrEmpty(mqd.EndDate) Then
                        If mqd.QualificationTypeCode = QualTypeCodeType.Frequent_Ops OrElse mqd.QualificationTypeCode = QualTypeCodeType.Seasonal Then
                            bAssumeNormalLevel = True
                            Exit For
                        End If
                    End If
                Next
            End If

            ' The normal level code of the monitor load picks the operating level: High gives H,
            ' Low L, Normal M and NotApplicable N. A code not listed leaves the summary's
            ' default. With neither a current qualification nor a monitor load, N is used.
            If bAssumeNormalLevel OrElse Not mldLevel Is Nothing Then
                Select Case If(mldLevel Is Nothing, LevelCodeType.Normal, mldLevel.NormalLevelCode)
                    Case LevelCodeType.High
                        ratrsdOperating.OperatingLevelCode = OperatingLevelCodeType.H
                    Case LevelCodeType.Normal
                        ratrsdOperating.OperatingLevelCode = OperatingLevelCodeType.M
                    Case LevelCodeType.Low
                        ratrsdOperating.OperatingLevelCode = OperatingLevelCodeType.L
                    Case LevelCodeType.NotApplicable
                        ratrsdOperating.OperatingLevelCode = OperatingLevelCodeType.N
                End Select

            Else
                ratrsdOperating.OperatingLevelCode = OperatingLevelCodeType.N
            End If

            ratrsdOperating.AverageGrossUnitLoad_ = Nothing
            'Assign to the reference method the oldest one available.
            If Not monsys.MonitorSystem Is Nothing Then
                ' A default reference method is chosen from the system type. Unlisted types, and a
                ' missing system, get Blank.
                Select Case monsys.MonitorSystem.SystemTypeCode
                    Case SystemTypeCodeType.ASCII
                        ratrsdOperating.ReferenceMethodCode = RefMethodCodeType.Blank
                    Case SystemTypeCodeType.FLOW, SystemTypeCodeType.HG
                        ratrsdOperating.ReferenceMethodCode = RefMethodCodeType.Item2
                    Case SystemTypeCodeType.O2
                        ratrsdOperating.ReferenceMethodCode = RefMethodCodeType.Item3A
                    Case SystemTypeCodeType._36
                        ratrsdOperating.ReferenceMethodCode = RefMethodCodeType.Blank
                    Case SystemTypeCodeType.GAD
                        ratrsdOperating.ReferenceMethodCode = RefMethodCodeType.Item3A
                    Case SystemTypeCodeType.SO2, SystemTypeCodeType.NOX
                        ratrsdOperating.ReferenceMethodCode = RefMethodCodeType.Item6C
                    Case Else
                        ratrsdOperating.ReferenceMethodCode = RefMethodCodeType.Blank
                End Select
            Else
                ratrsdOperating.ReferenceMethodCode = RefMethodCodeType.Blank
            End If

            ratrsdOperating.MeanCEMValue_ = Nothing
            ratrsdOperating.MeanRATAReferenceValue_ = Nothing
            ratrsdOperating.MeanDifference_ = Nothing
            ratrsdOperating.StandardDeviationDifference_ = Nothing
            ratrsdOperating.ConfidenceCoefficient_ = Nothing
            ratrsdOperating.TValue_ = Nothing
            ratrsdOperating.APSIndicator = XmlQACert.IndicatorType._1

            'Final calculations.
            ratrsdOperating.RelativeAccuracy_ = Nothing
            ratrsdOperating.BiasAdjustmentFactor_ = Nothing
            ratrsdOperating.CO2OrO2ReferenceMethodCode = CO2OrO2ReferenceMethodType._0
            ratrsdOperating.StackDiameter_ = Nothing
            ratrsdOperating.StackArea_ = Nothing
            ratrsdOperating.NumberOfTraversePoints_ = Nothing
            ratrsdOperating.CalculatedWAF_ = Nothing
            ratrsdOperating.DefaultWAF_ = Nothing


            ' This is the only operating level summary the new test gets, matching
            ' NumberOfLoadLevels_ above.
            ratData.RATASummaryData.Add(ratrsdOperating)


            'Populate the minute load data, if applicable.
            Dim iMinuteLoadPID As Nullable(Of Integer) = Nothing
            ' The key is built from the ORIS code, the unit/stack/pipe ID and the gross unit load
            ' parameter. With no config or no matching key, the test has no minute load PID.
            Dim sItemName As String = HourlyParameterFunctions.AssembleItemName(mmpMonPlan.ORISCode_(), monsys.UnitStackPipe.ID_(), Lantarel.Breeze.DataImport.BreezeHourlyParameterEnum.GrossUnitLoad, Nothing)
            If Not mbcngBreezeConfig Is Nothing AndAlso mbcngBreezeConfig.ContainsKey(sItemName) Then
                Dim bcrGrossLoad1MinAverage As BreezeHourlyConfigRecord = mbcngBreezeConfig(sItemName)
                ' Only instrument tag sources supply a PID. Any other source type leaves
                ' iMinuteLoadPID as Nothing, so the rebuild below is skipped.
                If bcrGrossLoad1MinAverage.DataSourceType = DataSourceTypeEnum.InstrumentTag Then
                    iMinuteLoadPID = bcrGrossLoad1MinAverage.DataSourcePID
                End If
                If iMinuteLoadPID.HasValue Then
                    ' The configured PID is rebuilt keeping its program, derived code, number part
                    ' and hour average parts, with the third argument set to 2. The rebuilt PID,
                    ' not the configured one, is what the test stores.
                    iMinuteLoadPID = PIDFunctions.AssemblePID(PIDFunctions.GetPIDPart(iMinuteLoadPID.Value, PIDFunctions.PIDPartEnum.PIDPart_Unit), PIDFunctions.GetPIDPart(iMinuteLoadPID.Value, PIDFunctions.PIDPartEnum.PIDPart_ParamGroup), 2, PIDFunctions.GetPIDPart(iMinuteLoadPID.Value, PIDFunctions.PIDPartEnum.PIDPart_Regs), PIDFunctions.GetPIDPart(iMinuteLoadPID.Value, PIDFunctions.PIDPartEnum.PIDPart_GroupItem))

                    ' A rebuilt PID missing from DI is logged and cleared, so the test never
                    ' carries a minute load PID that cannot be read.
                    If Not mdiDIWrapper.Param_DoesExist(iMinuteLoadPID.Value) Then
                        MessageRaising.RaiseMessage(SeverityLevel.ExceptionLog, "BUIQA-0098", "One minute load PID {0} not found in DI, unable to evaluation run load data.", PIDFunctions.PIDToStr(iMinuteLoadPID.Value))
                        iMinuteLoadPID = Nothing
                    End If
                End If
            End If

            rtdTestToReturn = New QAUI_RATA_RowTagData
            rtdTestToReturn.UnitStack = monsys.UnitStackPipe
            rtdTestToReturn.System = monsys.MonitorSystem
            rtdTestToReturn.MinuteLoadPID = iMinuteLoadPID
            rtdTestToReturn.TestSummary = tsdRATATest


        End If

        Return rtdTestToReturn

    End Function

    ''' <summary>
    ''' Each case sets both labels and visibility of the node buttons. Delete buttons only get new
    ''' tooltips, never new text. An enum value not listed leaves the toolbar as it was.
    ''' </summary>
    Private Sub SetAddNodeToolBarDisplay(ByVal enumAddType As ElementAddLevelEnum)
        Select Case enumAddType
            Case ElementAddLevelEnum.None
                Me.tsbAddNode.Visible = False
                Me.tsbDeleteNode.Visible = False
                Me.tsbAddNode2.Visible = False
                Me.tsbDeleteNode2.Visible = False
                Me.tsbCalcNode.Visible = False
                Me.tssepNode.Visible = False
            Case ElementAddLevelEnum.LoadRun
                'Set the name of the button and show it.
                Me.tsbAddNode.Text = "Add Load Level"
                Me.tsbAddNode.ToolTipText = "Add Load Level"
                Me.tsbAddNode.Visible = True
                Me.tsbDeleteNode.ToolTipText = "Delete Load Level"
                Me.tsbDeleteNode.Visible = True

                Me.tsbCalcNode.Visible = False
                Me.tsbAddNode2.Visible = False
                Me.tsbDeleteNode2.Visible = False
                Me.tssepNode.Visible = True
            Case ElementAddLevelEnum.RunData
                Me.tsbAddNode.Text = "Add Run Data"
                Me.tsbAddNode.ToolTipText = "Add Run"
                Me.tsbAddNode.Visible = True
                Me.tsbDeleteNode.ToolTipText = "Delete Run"
                Me.tsbDeleteNode.Visible = True
                Me.tsbCalcNode.ToolTipText = "Get Unit Load Data"
                Me.tsbCalcNode.Visible = True
                Me.tsbAddNode2.Visible = False
                Me.tsbDeleteNode2.Visible = False
                Me.tssepNode.Visible = True

            Case ElementAddLevelEnum.RunDataWithTraverse
                Me.tsbAddNode.Text = "Add Run Data"
                Me.tsbAddNode.ToolTipText = "Add Run"
                Me.tsbAddNode.Visible = True
                Me.tsbDeleteNode.ToolTipText = "Delete Run"
                Me.tsbDeleteNode.Visible = True
                Me.tsbCalcNode.ToolTipText = "Get Unit Load Data"
                Me.tsbCalcNode.Visible = True
                Me.tsbAddNode2.Text = "Add Traverse Data"
                Me.tsbAddNode2.ToolTipText = "Add Traverse"
                Me.tsbAddNode2.Visible = True
                Me.tsbDeleteNode2.ToolTipText = "Delete Traverse"
                Me.tsbDeleteNode2.Visible = True
                Me.tssepNode.Visible = True
            Case ElementAddLevelEnum.PGVPAETB

                Me.tsbAddNode.Text = "Add Protocol Gas"
                Me.tsbAddNode.ToolTipText = "Add Protocol Gas"
                Me.tsbAddNode.Visible = True
                Me.tsbDeleteNode.ToolTipText = "Delete Protocol Gas"
                Me.tsbDeleteNode.Visible = True
                Me.tsbCalcNode.Visible = False
                Me.tsbAddNode2.Text = "Add Air Emission Testing"
                Me.tsbAddNode2.ToolTipText = "Add Air Emission Testing"
                Me.tsbAddNode2.Visible = True
                Me.tsbDeleteNode2.ToolTipText = "Delete Air Emission Testing"
                Me.tsbDeleteNode2.Visible = True
                Me.tssepNode.Visible = True
        End Select

    End Sub

    ''' <summary>
    ''' The four test qualification controls are always shown or hidden together.
    ''' </summary>
    Private Sub SetAddTestQualToolBarDisplay(ByVal show As Boolean)
        Me.tsbAddTestQual.Visible = show
        Me.tsbDeleteTestQual.Visible = show
        Me.tsbCalcLoadPercentages.Visible = show
        Me.tssepTestQual.Visible = show
    End Sub

    Private Sub Rata1_DataEdited(ByVal sender As Object, ByVal e As System.EventArgs) Handles Rata1.DataEdited
        Try
            'Careful, this is handling when the RATA internal data is changed and broadcasts the "DataEdited" event so that
            '  the update operations can take place here.
            'However, the reloading of the entire set of entries in the test grid is called for when the RATA data is
            '  loaded into the object. In those cases, the reload operation calls the UnitData_Selection_Changed and
            '  thus, this event must be overridden. I realize that it is confusing on the naming convention (horrible choice)
            '  while developing the system, but I'm afraid that I'm not going to fix it now.

            If Me.tsbEvaluate.CheckState <> CheckState.Checked Then
                ' Load percentages can only be calculated while the viewed qualification claims
                ' Normal. Any other element leaves the button's enabled state unchanged.
                If Not Rata1.ViewedTestSummaryElement Is Nothing AndAlso TypeOf Rata1.ViewedTestSummaryElement Is TestQualificationData Then
                    Me.tsbCalcLoadPercentages.Enabled = (DirectCast(Rata1.ViewedTestSummaryElement, TestQualificationData).TestClaimCode = TestClaimCodeType.SLC)
                End If

                'What needs to be done is that the changed values from the grid screen need to be put back into the editor screen
                'since the editor itself is not closed and reopened.
                For Each dr As Xceed.Grid.DataRow In xgcRATAs.DataRows
                    ' Rows without tag data or a test summary are skipped. The others get their
                    ' three cells rewritten from the summary, because the editor stays open and
                    ' the grid would otherwise keep the old values.
                    Dim rdTagData As QAUI_RATA_RowTagData = TryCast(dr.Tag, QAUI_RATA_RowTagData)
                    If Not rdTagData Is Nothing AndAlso Not rdTagData.TestSummary Is Nothing Then
                        ' BeginEdit and EndEdit bracket the three cell writes so they are
                        ' committed together for the row.
                        dr.BeginEdit()
                        dr.Cells(EditorRATA.MCONST_XGCFIELD_TESTID).Value = rdTagData.TestSummary.TestNumber
                        dr.Cells(EditorRATA.MCONST_XGCFIELD_MID).Value = rdTagData.TestSummary.MonitoringSystemID
                        ' The __ result code is shown as an empty cell rather than its enum name.
                        If rdTagData.TestSummary.TestResultCode = TestSummaryTestResultCodeType.__ Then
                            dr.Cells(EditorRATA.MCONST_XGCFIELD_TESTRESULT).Value = ""
                        Else
                            dr.Cells(EditorRATA.MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(rdTagData.TestSummary.TestResultCode)
                        End If
                        dr.EndEdit()
                    End If
                Next dr
            Else
                'Reload the conflict grid here.
                If Not Me.mtsdTestToCheck Is Nothing Then
                    ' The conflict grid is reloaded only when there is a test to check; otherwise
                    ' the grid is left as it is.
                    Me.xgcRATAs.DataRows.Clear()
                    LoadConflictGrid()
                End If


            End If

        Catch exErr As Exception
            MsgBox("Error in processing DataEdited event:  " & exErr.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.ExceptionLog, "BUIQA-0195", exErr.Message)
        End Try


    End Sub

#End Region

End Class
End Namespace
