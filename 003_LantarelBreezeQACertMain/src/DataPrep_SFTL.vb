' Builds a stack flow-to-load check from a quarter of hourly report series, a monitoring plan and
' a flow reference test. GetSFTLEvaluation validates its inputs and then calls
' FindStackFlowToLoadData. That function uses SetReportKeys and SetDPAReferences to find, hour by
' hour, the flow, MODC, bias, operating-time and load series of the locations tied to the flow
' system. It turns them into derived series: values, percent errors, and at-load, ramping and
' pre-RATA flags. SFTLSummaries reads those series back by their AssembleSFTLDataKey keys and
' tallies averaged errors and excluded hours for every combination of its options.
' PassingSummaryData picks one combination, and a PREPDATA test summary with one flow-to-load
' check is built from it.
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports IndicatorType = Lantarel.Breeze.XmlQACert.IndicatorType
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.QACertMain

    ''' <summary>
    ''' The module keeps no fields of its own, so each evaluation depends only on the plan, test and
    ''' report data passed in and on the objects built during the call.
    ''' </summary>
    Public Module DataPrep_SFTL

#Region " Stack Flow-To-Load Data Public Methods "
        ''' <summary>
        ''' Derived series are stored and looked up by this key, so builder and reader must pass the
        ''' same ORIS code, location ID and parameter. For example, ORIS 3, location "CS001" and
        ''' IsRamping give "SFTL:3.CS001.ISRAMPING". The enum name, not its number, forms the
        ''' suffix.
        ''' </summary>
        Public Function AssembleSFTLDataKey(ByVal oris As Integer, ByVal uspID As String, ByVal param As StackFlowToLoadParamEnum) As String
            Return String.Format("SFTL:{0}.{1}.{2}", oris, uspID, param.ToString.ToUpper)
        End Function

        ''' <summary>
        ''' Returns the PREPDATA test summary, or Nothing when any input is unusable or no load
        ''' units can be found. The ByRef dpadSFTLData receives the derived hourly series so the
        ''' caller can report them alongside the summary.
        ''' </summary>
        Public Function GetSFTLEvaluation(ByVal mpMonPlan As MonitoringPlan, ByVal msFlowSystem As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData, _
                                          ByVal refSummary As TestSummaryData, ByVal dpaReportData As DPADictionary, _
                                          ByRef dpadSFTLData As DPADictionary) As TestSummaryData

            Dim frtlRefData As FlowToLoadReferenceData
            Dim strUSPID As String = ""

            ' The checks run in a fixed order and stop at the first failure. Each exit before the
            ' series are built raises one message, sets dpadSFTLData to Nothing and returns
            ' Nothing, so callers must test the return value before using either output.
            If mpMonPlan Is Nothing Then
                ' Error - No monitoring plan
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0111", "Unable to evaluate Stack Flow-to-Load data without a monitoring plan.")
                dpadSFTLData = Nothing
                Return Nothing
            End If

            If msFlowSystem Is Nothing Then
                ' Error - No flow system.
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0112", "Unable to evaluate Stack Flow-to-Load data without a monitoring system.")
                dpadSFTLData = Nothing
                Return Nothing
            End If

            ' Only a FLOW system may be evaluated. Other system types are rejected before any plan
            ' lookup is made.
            If msFlowSystem.SystemTypeCode <> SystemTypeCodeType.FLOW Then
                ' Error - Improper system
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0113", String.Format("Attempting to evaluate Stack Flow-to-Load data with a non-flow '{0}' monitoring system.", msFlowSystem.SystemTypeCode.ToString))
                dpadSFTLData = Nothing
                Return Nothing
            End If

            ' An empty result means the system ID was not found under any unit or stack of any
            ' location in the plan.
            strUSPID = FindUnitStackIDForFlowSystem(mpMonPlan, msFlowSystem)
            If strUSPID = "" Then
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0114", String.Format("Attempting to evaluate Stack Flow-to-Load data with a non-defined '{0}' flow monitoring system.", msFlowSystem.MonitoringSystemID))
                dpadSFTLData = Nothing
                Return Nothing
            End If

            If refSummary Is Nothing Then
                ' Error - No reference test.
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0115", "Unable to evaluate Stack Flow-to-Load data without reference data.")
                dpadSFTLData = Nothing
                Return Nothing
            End If

            ' Only an FT test carries the flow-to-load reference record that the later steps cast
            ' to FlowToLoadReferenceData.
            If refSummary.TestTypeCode <> TestTypeCodeType.FT Then
                ' Error - Incorrect test.
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0116", String.Format("Attempting to evaluate Stack Flow-to-Load data with a non-reference '{0}' test.", FirstEnumName(refSummary.TestTypeCode)))
                dpadSFTLData = Nothing
                Return Nothing
            End If

            ' The reference must belong to the same system, or its ratio and reference load would
            ' be compared against another stack's data.
            If refSummary.MonitoringSystemID <> msFlowSystem.MonitoringSystemID Then
                ' Error - test monitoring system does not match
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0117", String.Format("Attempting to evaluate Stack Flow-to-Load data for monitoring system '{0}' with reference data from another system '{1}'.", _
                                                                                                      msFlowSystem.MonitoringSystemID, refSummary.MonitoringSystemID))
                dpadSFTLData = Nothing
                Return Nothing
            End If

            ' An empty test is reported at ManualOverride severity rather than as a programming
            ' error, because it reflects submitted data rather than a wrong call.
            If refSummary.Items.Count = 0 Then
                ' Warning - No data in test
                MessageRaising.RaiseMessage(SeverityLevel.ManualOverride, "BQAM-0118", String.Format("No reference data is provided in test '{0}' for monitoring system '{1}'.", _
                                                                                                    refSummary.TestNumber, refSummary.MonitoringSystemID))
                dpadSFTLData = Nothing
                Return Nothing
            Else
                ' With several reference records, only item 0 is used here and again inside
                ' FindStackFlowToLoadData, which re-reads the same item.
                If refSummary.Items.Count > 1 Then
                    MessageRaising.RaiseMessage(SeverityLevel.DebugWarn, "BQAM-0119", String.Format("Reference data provided in test '{0}' for monitoring system '{1}' has {2} references, only the first reference will be used.", _
                                                                                                   refSummary.TestNumber, refSummary.MonitoringSystemID, refSummary.Items.Count))
                End If
                ' TryCast yields Nothing for any other record type instead of throwing. That case
                ' is reported just below.
                frtlRefData = TryCast(refSummary.Items.Item(0), FlowToLoadReferenceData)
            End If

            If frtlRefData Is Nothing Then
                ' Error - Failed casting.
                MessageRaising.RaiseMessage(SeverityLevel.ManualOverride, "BQAM-0120", String.Format("Invalid type casting for reference data in test '{0}' for monitoring system '{1}'.", _
                                                                                                    refSummary.TestNumber, refSummary.MonitoringSystemID))
                dpadSFTLData = Nothing
                Return Nothing
            End If

            If dpaReportData Is Nothing Then
                ' Error - No report data.
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0121", "Unable to evaluate Stack Flow-to-Load data without report data.")
                dpadSFTLData = Nothing
                Return Nothing
            End If

            ' FindStackFlowToLoadData also returns Nothing when the reference ratio is missing or
            ' zero, or when any report series named by the keys is absent or of the wrong type.
            dpadSFTLData = FindStackFlowToLoadData(mpMonPlan, msFlowSystem, refSummary, dpaReportData)
            If dpadSFTLData Is Nothing Then
                ' Error - return data error
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0122", "Unable to evaluate Stack Flow-to-Load data, error in correlating report data.")
                Return Nothing
            End If

            ' The load units come from the load record that is in effect at the test end time.
            ' Those units choose between the small and large error limits in PassingSummaryData.
            Dim mldLoadData As MonitoringLoadData = Nothing
            Dim umUnitsOfMeasure As MaximumLoadUnitsOfMeasureCodeType
            ' Without an end time, mldLoadData stays Nothing, so the check below exits as well
            ' after this message.
            If refSummary.EndDateTime_.HasValue Then
                mldLoadData = FindMonitoringLoadData(mpMonPlan, strUSPID, refSummary.EndDateTime_.Value)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.DebugWarn, "BQAM-0123", "Unable to determine units of measurement for load of Stack Flow-to-Load analysis for system '{0}'.", _
                                            New String() {msFlowSystem.MonitoringSystemID})
                umUnitsOfMeasure = MaximumLoadUnitsOfMeasureCodeType.novalue
            End If

            ' This exit leaves dpadSFTLData filled, so a caller can receive the derived series
            ' together with a Nothing summary.
            If mldLoadData Is Nothing OrElse mldLoadData.MaximumLoadUnitsOfMeasureCode = MaximumLoadUnitsOfMeasureCodeType.novalue Then
                ' Error - handle error return
                MessageRaising.RaiseMessage(SeverityLevel.DebugWarn, "BQAM-0124", "Unable to determine units of measurement for load for Stack Flow-to-Load analysis.")
                Return Nothing
            Else
                umUnitsOfMeasure = mldLoadData.MaximumLoadUnitsOfMeasureCode
            End If

            'Create data summaries
            Dim sftlSummaries As New SFTLSummaries(mpMonPlan, msFlowSystem, dpadSFTLData)

            ' Create reference summary data for result measurement.
            Dim sftlSummary As SFTLSummaryData = sftlSummaries.PassingSummaryData(frtlRefData.AverageGrossUnitLoad_, umUnitsOfMeasure)

            ' Create DAHS report
            Dim tsdReportData As New TestSummaryData
            ' At this point sftlSummaries has tallied every at-reference hour, and sftlSummary is
            ' the first combination that passes or is short of hours. It is Nothing when the
            ' reference load or load units are missing.
            tsdReportData.USPID = strUSPID
            tsdReportData.TestTypeCode = TestTypeCodeType.PREPDATA
            tsdReportData.MonitoringSystemID = msFlowSystem.MonitoringSystemID
            tsdReportData.FirstDateInQuarter_ = dpaReportData.FirstItem.BeginDate
            ' The test number is the system ID, "SFL", the operating level name, the year and "Q"
            ' plus the quarter; for example, system A01 at level H gives "A01-SFLH", then the
            ' year, then "Q" and the quarter.
            tsdReportData.TestNumber = String.Format("{0}-SFL{1}{2}Q{3}", msFlowSystem.MonitoringSystemID, FirstEnumName(frtlRefData.OperatingLevelCode), tsdReportData.Year, tsdReportData.Quarter)

            ' A Nothing summary gives NA and falls back to the all-exclusions cell so the check
            ' still has counts. 168 used hours give PASSED. With 100 used hours, 50 ramp and 30
            ' pre-RATA exclusions, the total of 180 is at least 168, so the result is FAILED. A
            ' total below 168 gives ABORT.
            If sftlSummary Is Nothing Then
                tsdReportData.TestResultCode = TestSummaryTestResultCodeType.NA
                sftlSummary = sftlSummaries.DefaultSummaryData()
            ElseIf sftlSummary.HoursUsed >= 168 Then
                tsdReportData.TestResultCode = TestSummaryTestResultCodeType.PASSED
            ElseIf (sftlSummary.FuelExcCount + sftlSummary.RampExcCount + sftlSummary.BypassExcCount + sftlSummary.PreRATAExcCount + sftlSummary.MaintenanceExcCount + sftlSummary.MainBypassExcCount + sftlSummary.HoursUsed) >= 168 Then
                tsdReportData.TestResultCode = TestSummaryTestResultCodeType.FAILED
            Else
                tsdReportData.TestResultCode = TestSummaryTestResultCodeType.ABORT
            End If
            ' The remaining summary fields are fixed placeholders. The begin and end parts are
            ' blank because this summary describes a quarter rather than a timed run.
            tsdReportData.TestReasonCode = TestReasonCodeType.NA
            tsdReportData.TestComment = ""
            tsdReportData.ComponentID = ""
            tsdReportData.SpanScaleCode = SpanScaleCodeType.NA
            tsdReportData.TestDescription = ""
            tsdReportData.BeginDate = ""
            tsdReportData.BeginHour = ""
            tsdReportData.BeginMinute = ""
            tsdReportData.EndDate = ""
            tsdReportData.EndHour = ""
            tsdReportData.EndMinute = ""
            tsdReportData.GracePeriodIndicator = IndicatorType.NA

            ' Create result measurement using summary data.
            Dim sftlCheck As New FlowToLoadCheckData

            ' The result code decides which measured fields the check carries: none for ABORT,
            ' exclusion counts for FAILED, and everything for PASSED and NA.
            Select Case tsdReportData.TestResultCode
                ' An aborted check reports no basis, no bias indicator, no error and no hour
                ' counts.
                Case TestSummaryTestResultCodeType.ABORT
                    sftlCheck.TestBasisCode = TestBasisCodeType.NA
                    sftlCheck.BiasAdjustedIndicator = IndicatorType.NA
                    sftlCheck.AvgAbsolutePercentDiff_ = Nothing
                    sftlCheck.NumberOfHours_ = Nothing
                    sftlCheck.NumberOfHoursExcludedForFuel_ = Nothing
                    sftlCheck.NumberOfHoursExcludedRamping_ = Nothing
                    sftlCheck.NumberOfHoursExcludedBypass_ = Nothing
                    sftlCheck.NumberOfHoursExcludedPreRATA_ = Nothing
                    sftlCheck.NumberOfHoursExcludedTest_ = Nothing
                    sftlCheck.NumberOfHoursExcMainBypass_ = Nothing
                Case TestSummaryTestResultCodeType.FAILED
                    'Include all exclusions in the checks -- 168+ hours were analyzed.  The failure could have been determined based on
                    'less than 168 hours if exclusion hours are ignored.
                    sftlCheck.TestBasisCode = TestBasisCodeType.NA
                    ' A failed check withholds the average error and the used-hour count and keeps
                    ' only the non-zero exclusion counts.
                    sftlCheck.BiasAdjustedIndicator = IndicatorType.NA
                    sftlCheck.AvgAbsolutePercentDiff_ = Nothing
                    sftlCheck.NumberOfHours_ = Nothing
                    ' A count of zero is written as Nothing rather than 0, so the check only
                    ' reports exclusion types that actually occurred.
                    If sftlSummary.FuelExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcludedForFuel_ = New Decimal(sftlSummary.FuelExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcludedForFuel_ = Nothing
                    End If
                    If sftlSummary.RampExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcludedRamping_ = New Decimal(sftlSummary.RampExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcludedRamping_ = Nothing
                    End If
                    If sftlSummary.BypassExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcludedBypass_ = New Decimal(sftlSummary.BypassExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcludedBypass_ = Nothing
                    End If
                    If sftlSummary.PreRATAExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcludedPreRATA_ = New Decimal(sftlSummary.PreRATAExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcludedPreRATA_ = Nothing
                    End If
                    If sftlSummary.MaintenanceExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcludedTest_ = New Decimal(sftlSummary.MaintenanceExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcludedTest_ = Nothing
                    End If
                    If sftlSummary.MainBypassExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcMainBypass_ = New Decimal(sftlSummary.MainBypassExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcMainBypass_ = Nothing
                    End If
                ' This branch takes PASSED and NA. For NA, the values come from the default
                ' all-exclusions summary, whose average may be Nothing.
                Case Else
                    ' The basis is HR only when the reference has a heat input rate but no
                    ' reference method flow. Every other combination, including neither value, is
                    ' reported as FLOW.
                    If frtlRefData.AverageHourlyHeatInputRate_.HasValue AndAlso _
                       Not frtlRefData.AverageReferenceMethodFlow_.HasValue Then
                        ' Passing check but missing unadjusted flow - set the basis code to heat rate.
                        sftlCheck.TestBasisCode = TestBasisCodeType.HR
                    Else
                        ' Set the basis code.
                        sftlCheck.TestBasisCode = TestBasisCodeType.FLOW
                    End If
                    ' IsBiased is true only for summaries taken from the adjusted-error half of
                    ' the table, so Y means the bias-adjusted errors were the ones that met the
                    ' limit.
                    If sftlSummary.IsBiased Then
                        sftlCheck.BiasAdjustedIndicator = IndicatorType.Y
                    Else
                        sftlCheck.BiasAdjustedIndicator = IndicatorType.N
                    End If
                    ' AvgError stays Nothing when the chosen combination used no hours, because
                    ' averaging only happens for cells with HoursUsed above zero.
                    sftlCheck.AvgAbsolutePercentDiff_ = sftlSummary.AvgError

                    If sftlSummary.HoursUsed > 0 Then
                        sftlCheck.NumberOfHours_ = New Decimal(sftlSummary.HoursUsed)
                    Else
                        sftlCheck.NumberOfHours_ = Nothing
                    End If
                    If sftlSummary.FuelExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcludedForFuel_ = New Decimal(sftlSummary.FuelExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcludedForFuel_ = Nothing
                    End If
                    If sftlSummary.RampExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcludedRamping_ = New Decimal(sftlSummary.RampExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcludedRamping_ = Nothing
                    End If
                    If sftlSummary.BypassExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcludedBypass_ = New Decimal(sftlSummary.BypassExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcludedBypass_ = Nothing
                    End If
                    If sftlSummary.PreRATAExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcludedPreRATA_ = New Decimal(sftlSummary.PreRATAExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcludedPreRATA_ = Nothing
                    End If
                    If sftlSummary.MaintenanceExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcludedTest_ = New Decimal(sftlSummary.MaintenanceExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcludedTest_ = Nothing
                    End If
                    If sftlSummary.MainBypassExcCount > 0 Then
                        sftlCheck.NumberOfHoursExcMainBypass_ = New Decimal(sftlSummary.MainBypassExcCount)
                    Else
                        sftlCheck.NumberOfHoursExcMainBypass_ = Nothing
                    End If
            End Select
            ' Levels other than L, N, H and M leave the check's operating level at its default.
            Select Case frtlRefData.OperatingLevelCode
                Case OperatingLevelCodeType.L
                    sftlCheck.OperatingLevelCode = FlowToLoadCheckOperatingLevelCodeType.L
                Case OperatingLevelCodeType.N
                    sftlCheck.OperatingLevelCode = FlowToLoadCheckOperatingLevelCodeType.N
                Case OperatingLevelCodeType.H
                    sftlCheck.OperatingLevelCode = FlowToLoadCheckOperatingLevelCodeType.H
                Case OperatingLevelCodeType.M
                    sftlCheck.OperatingLevelCode = FlowToLoadCheckOperatingLevelCodeType.M
            End Select
            ' Exactly one check is attached to the summary, carrying the operating level of the
            ' reference record.
            tsdReportData.AddStackFlowToLoadCheck_(sftlCheck)

            Return tsdReportData

        End Function

#End Region

#Region " Stack Flow-To-Load Private Methods "
        ''' <summary>
        ''' Produces nine hourly series on the grid of the first report series: summed or averaged
        ''' unadjusted and adjusted flow or heat values, the governing MODC, summed load, unadjusted
        ''' and adjusted percent errors, and the at-load, ramping and pre-RATA flags. It returns
        ''' Nothing if the reference ratio is unusable or any keyed report series cannot be read.
        ''' </summary>
        Private Function FindStackFlowToLoadData(ByVal mpMonPlan As MonitoringPlan, ByVal msFlowSystem As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData, _
                                                 ByVal refSummary As TestSummaryData, ByVal dpaReportData As DPADictionary) As DPADictionary

            Dim frtlRefData As FlowToLoadReferenceData = TryCast(refSummary.Items.Item(0), FlowToLoadReferenceData)
            Dim dtmReportEnd As Date? = refSummary.EndDateTime_

            ' The key objects can change from hour to hour as load records or unit-stack
            ' configurations begin and end. The loop below re-reads report series only when the
            ' object changes.
            Dim dpaKeysAndLoadData As DPA(Of ReportKeysAndLoadData) = SetReportKeys(mpMonPlan, msFlowSystem, dpaReportData)

            Dim decReference As Decimal? = Nothing
            Dim decRatio As Decimal? = Nothing
            Dim blnUseHeatRate As Boolean = False
            Dim blnUseUnadjustedFlows As Boolean = True

            ' The reference gross unit load later decides which hours count as being at reference
            ' load.
            decReference = frtlRefData.AverageGrossUnitLoad_
            decRatio = frtlRefData.ReferenceFlowLoadRatio_
            ' The heat-rate mode is used only when a reference gross heat rate exists and no
            ' flow-to-load ratio does. The heat rate then serves as the ratio, and both value
            ' lists are read from the heat-rate keys.
            If frtlRefData.ReferenceGrossHeatRate_.HasValue AndAlso Not frtlRefData.ReferenceFlowLoadRatio_.HasValue Then
                blnUseHeatRate = True
                decRatio = frtlRefData.ReferenceGrossHeatRate_
            End If
            ' N or NA keeps the per-hour values as sums across stacks. Any other indicator divides
            ' by the number of contributing stacks and rounds, as done after the stack loop.
            Select Case frtlRefData.CalcSeparateReferenceIndicator
                Case IndicatorType.NA, IndicatorType.N
                    blnUseUnadjustedFlows = True
                Case Else
                    blnUseUnadjustedFlows = False
            End Select

            ' A missing ratio also counts as zero here through GetValueOrDefault, so both cases
            ' stop before CalculateErrorValues would divide by it.
            If decRatio.GetValueOrDefault = 0 Then
                ' Cannot divide ...
                MessageRaising.RaiseMessage(SeverityLevel.DebugInfo, "BQAM-0593", _
                                            String.Format("Cannot determine SFTL data. Reference SFTL ratio is zero. Division by zero is not possible. RATA reference test '{0}' level '{1}'.", _
                                                          frtlRefData.RATATestNumber, _
                                                          FirstEnumName(frtlRefData.OperatingLevelCode)))
                Return Nothing
            End If

            ' Every output series copies the begin date, count and interval of this first report
            ' series, so the hour index means the same time in all inputs and outputs.
            Dim idpaTimeSource As IDPA = dpaReportData.FirstItem
            Dim strUSPID As String = FindUnitStackIDForFlowSystem(mpMonPlan, msFlowSystem)
            Dim decUnadjFlowValue As New DPANumeric(Of TermiteDecimal)("Unadjusted Flow/Heat Values", _
                                                                       idpaTimeSource.BeginDate, idpaTimeSource.Count, idpaTimeSource.Interval, _
                                                                       AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.UnadjustedValue))
            Dim decAdjFlowValue As New DPANumeric(Of TermiteDecimal)("Adjusted Flow/Heat Values", _
                                                                     idpaTimeSource.BeginDate, idpaTimeSource.Count, idpaTimeSource.Interval, _
                                                                     AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.AdjustedValue))
            Dim dpiMODC As New DPANumeric(Of TermiteDecimal)("Flow/Heat MODCs", _
                                                             idpaTimeSource.BeginDate, idpaTimeSource.Count, idpaTimeSource.Interval, _
                                                             AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.MODC))
            Dim decLoads As New DPANumeric(Of TermiteDecimal)("Load Values", _
                                                              idpaTimeSource.BeginDate, idpaTimeSource.Count, idpaTimeSource.Interval, _
                                                              AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.LoadValue))
            ' These lists are refilled in place by SetDPAReferences whenever the key object
            ' changes. Position i in the MODC, stack time, adjusted, unadjusted and bias lists
            ' must refer to the same stack, since the loop indexes them all by the same stack
            ' number.
            Dim dpaUnadjustedFlowData As New List(Of DPANumeric(Of TermiteDecimal))
            Dim dpaAdjustedFlowData As New List(Of DPANumeric(Of TermiteDecimal))
            Dim dpaBiases As New List(Of DPANumeric(Of TermiteDecimal))
            Dim dpaMODs As New List(Of DPANumeric(Of Integer))
            Dim dpaLoads As New List(Of DPANumeric(Of TermiteDecimal))
            Dim decToCheckOpTime As DPANumeric(Of TermiteDecimal) = Nothing
            Dim dpaStackOpTimes As New List(Of DPANumeric(Of TermiteDecimal))

            ' The first hour's keys are loaded before the loop. Later hours reload only when their
            ' key object is a different instance.
            Dim rklThis As ReportKeysAndLoadData = dpaKeysAndLoadData.GetValue(0)
            Dim blnAllRead As Boolean = True

            blnAllRead = blnAllRead AndAlso SetDPAReferences(rklThis, dpaReportData, blnUseHeatRate, _
                                                             dpaUnadjustedFlowData, dpaAdjustedFlowData, dpaBiases, _
                                                             dpaMODs, dpaLoads, _
                                                             decToCheckOpTime, _
                                                             dpaStackOpTimes)

            Dim inxElement As Integer = 0
            ' The loop stops at the first failed series lookup, and the function then returns
            ' Nothing instead of partly filled series.
            Do While inxElement < idpaTimeSource.Count AndAlso blnAllRead
                Dim decFlowSum As New TermiteDecimal(0)
                Dim decUnadjustedFlowSum As New TermiteDecimal(0)
                Dim intValues As Integer = 0
                Dim decUsedMODC As TermiteDecimal = New TermiteDecimal
                Dim decStackMODC As TermiteDecimal
                Dim decTotalTime As TermiteDecimal
                ' With no operating-time series, every hour is treated as having zero operating
                ' time, so it gets no MODC, no values and a zero load.
                If decToCheckOpTime IsNot Nothing Then
                    decTotalTime = decToCheckOpTime.GetValue(inxElement)
                Else
                    decTotalTime = New TermiteDecimal(0)
                End If
                If decTotalTime.GetValueOrDefault <> 0 Then
                    For inxStack As Integer = 0 To dpaMODs.Count - 1
                        decStackMODC = New Decimal(dpaMODs.Item(inxStack).GetValue(inxElement))
                        decTotalTime = dpaStackOpTimes.Item(inxStack).GetValue(inxElement)
                        ' A stack contributes only in hours where its own operating time is
                        ' non-zero and it reported a MODC.
                        If decTotalTime.GetValueOrDefault <> 0 AndAlso decStackMODC.HasValue Then
                            ' The first contributing stack sets the MODC. After that, a larger
                            ' available code replaces an available one, and any unavailable code
                            ' replaces an available one. Among unavailable codes the larger wins,
                            ' and an unavailable code is replaced only by a larger code. For
                            ' example, if 2 and 5 are both available, 5 is kept.
                            If Not decUsedMODC.HasValue Then
                                decUsedMODC.Value = decStackMODC.Value
                            Else
                                If MODCFunctions.IsMODCAvailable(CType(decStackMODC.Value, Integer)) AndAlso _
                                   MODCFunctions.IsMODCAvailable(CType(decUsedMODC.Value, Integer)) AndAlso _
                                   decStackMODC.Value > decUsedMODC.Value Then
                                    decUsedMODC.Value = decStackMODC.Value
                                ElseIf Not MODCFunctions.IsMODCAvailable(CType(decStackMODC.Value, Integer)) Then
                                    If MODCFunctions.IsMODCAvailable(CType(decUsedMODC.Value, Integer)) OrElse _
                                       decStackMODC.Value > decUsedMODC.Value Then
                                        decUsedMODC.Value = decStackMODC.Value
                                    End If
                                ElseIf decStackMODC.Value > decUsedMODC.Value Then
                                    decUsedMODC.Value = decStackMODC.Value
                                End If
                            End If

                            ' The stack is counted even when its heat-rate bias is zero and
                            ' nothing was added, so such an hour divides by a count that includes
                            ' it.
                            intValues += 1

                            ' A missing adjusted value adds zero rather than skipping the stack.
                            ' This lowers an averaged value instead of leaving it out.
                            decFlowSum.Value = decFlowSum.Value + dpaAdjustedFlowData.Item(inxStack).GetValue(inxElement).GetValueOrDefault
                            If Not blnUseHeatRate Then
                                decUnadjustedFlowSum.Value = decUnadjustedFlowSum.Value + dpaUnadjustedFlowData.Item(inxStack).GetValue(inxElement).GetValueOrDefault
                            Else
                                ' In heat-rate mode, the unadjusted value is recovered by dividing
                                ' the reported value by that stack's bias. A zero bias cannot be
                                ' divided, so only a message is raised.
                                Dim decBias As TermiteDecimal = dpaBiases.Item(inxStack).GetValue(inxElement).GetValueOrDefault
                                If decBias <> 0D Then
                                    ' Round heat rate to 1 decimal before adding up for the average.
                                    decUnadjustedFlowSum.Value = decUnadjustedFlowSum.Value + Math.Round(dpaUnadjustedFlowData.Item(inxStack).GetValue(inxElement).GetValueOrDefault / decBias.Value, 1)
                                Else
                                    MessageRaising.RaiseMessage(SeverityLevel.DebugInfo, "BQAM-0125", String.Format("Unable to find unadjusted Heat Rate item '{0}' at time {1}.", dpaUnadjustedFlowData.Item(inxStack).Key, dpaBiases.Item(inxStack).TimestampForIndex(inxElement)))
                                End If
                            End If

                        End If
                    Next inxStack
                    ' take the averages:
                    If intValues <> 0 Then
                        ' For example, two stacks with adjusted flows of 600000 and 500001 average
                        ' to 550000.5, which is rounded to 550000 in flow mode (heat rates keep
                        ' one decimal). When sums are kept instead, the hour holds 1100001
                        ' unrounded.
                        If Not blnUseUnadjustedFlows Then
                            decFlowSum.Value = decFlowSum.Value / intValues
                            decUnadjustedFlowSum.Value = decUnadjustedFlowSum.Value / intValues
                            ' Round values to integers.
                            If Not blnUseHeatRate Then
                                decFlowSum.Value = Math.Round(decFlowSum.Value, 0)
                                decUnadjustedFlowSum.Value = Math.Round(decUnadjustedFlowSum.Value, 0)
                            Else
                                decFlowSum.Value = Math.Round(decFlowSum.Value, 1)
                                decUnadjustedFlowSum.Value = Math.Round(decUnadjustedFlowSum.Value, 1)
                            End If
                        End If
                    Else
                        decFlowSum.Value = 0
                        decUnadjustedFlowSum.Value = 0
                    End If
                    ' The governing MODC is stored even when it is not available. The flow values
                    ' below are then cleared, so those hours yield no error values.
                    dpiMODC.SetValue(inxElement, decUsedMODC)

                    ' Values are recorded only when the governing MODC counts as available. An
                    ' hour with one unavailable stack therefore loses its values even if other
                    ' stacks reported good ones.
                    If MODCFunctions.IsMODCAvailable(CType(decUsedMODC.Value, Integer)) Then
                        ' Update Values
                        decUnadjFlowValue.SetValue(inxElement, decUnadjustedFlowSum)
                        decAdjFlowValue.SetValue(inxElement, decFlowSum)
                    Else
                        ' Set values to nothing
                        decUnadjFlowValue.SetValue(inxElement, Nothing)
                        decAdjFlowValue.SetValue(inxElement, Nothing)
                    End If

                    ' Assign Load Data
                    Dim decLoadSum As New TermiteDecimal(0)
                    ' Loads are summed over every load series in the current key set, regardless
                    ' of which stacks operated. This total is the load used for ratios, the
                    ' reference-load test and ramping.
                    For inxLoads As Integer = 0 To dpaLoads.Count - 1
                        decLoadSum += dpaLoads.Item(inxLoads).GetValue(inxElement).GetValueOrDefault
                    Next
                    decLoads.SetValue(inxElement, decLoadSum)
                Else
                    ' No time - no values can be set.
                    dpiMODC.SetValue(inxElement, Nothing)
                    decUnadjFlowValue.SetValue(inxElement, Nothing)
                    decAdjFlowValue.SetValue(inxElement, Nothing)
                    ' Hours without operating time get a zero load rather than Nothing.
                    ' CalculateRamping therefore sees them as shutdowns, and neighbouring hours
                    ' may be flagged as ramping.
                    decLoads.SetValue(inxElement, New TermiteDecimal(0))
                End If

                inxElement += 1

                ' Trigger setting new data ...
                If inxElement < idpaTimeSource.Count AndAlso rklThis IsNot dpaKeysAndLoadData.GetValue(inxElement) Then
                    ' The comparison is by reference, so SetDPAReferences runs only when
                    ' SetReportKeys stored a different object for this hour, not for every hour.
                    rklThis = dpaKeysAndLoadData.GetValue(inxElement)
                    blnAllRead = blnAllRead AndAlso SetDPAReferences(rklThis, dpaReportData, blnUseHeatRate, _
                                                                     dpaUnadjustedFlowData, dpaAdjustedFlowData, dpaBiases, _
                                                                     dpaMODs, dpaLoads, _
                                                                     decToCheckOpTime, _
                                                                     dpaStackOpTimes)
                End If
            Loop

            If Not blnAllRead Then
                Return Nothing
            End If

            ' Calculate error values.
            Dim decUnadjError As New DPANumeric(Of TermiteDecimal)("Unadjusted Error Values", _
                                                                   idpaTimeSource.BeginDate, idpaTimeSource.Count, idpaTimeSource.Interval, _
                                                                   AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.UnadjustedError))
            Dim decAdjError As New DPANumeric(Of TermiteDecimal)("Adjusted Error Values", _
                                                                 idpaTimeSource.BeginDate, idpaTimeSource.Count, idpaTimeSource.Interval, _
                                                                 AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.AdjustedError))
            Dim dpaInRef As New DPA(Of Boolean)("At Reference Load", _
                                                 idpaTimeSource.BeginDate, idpaTimeSource.Count, idpaTimeSource.Interval, _
                                                 AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.IsAtReferenceLoad))
            Dim dpaRamp As New DPA(Of Boolean)("Ramping", _
                                                idpaTimeSource.BeginDate, idpaTimeSource.Count, idpaTimeSource.Interval, _
                                                AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.IsRamping))
            Dim dpaPreRata As New DPA(Of Boolean)("Pre-RATA", _
                                                   idpaTimeSource.BeginDate, idpaTimeSource.Count, idpaTimeSource.Interval, _
                                                   AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.IsPreRata))

            ' Error values need the finished value and load series, so they are computed only
            ' after the hourly loop. Unadjusted and adjusted errors share the same loads and
            ' ratio.
            CalculateErrorValues(decUnadjFlowValue, decLoads, decUnadjError, decRatio, blnUseHeatRate)
            CalculateErrorValues(decAdjFlowValue, decLoads, decAdjError, decRatio, blnUseHeatRate)
            ' The at-reference flag uses the summed loads, the operating time of the last key set
            ' read and the reference gross unit load.
            CalculateAtReferenceLoad(decLoads, decToCheckOpTime, dpaInRef, decReference)
            CalculateRamping(decLoads, dpaRamp)
            ' Hours before the reference test end time are flagged as pre-RATA, and a missing end
            ' time flags none.
            CalculatePreRATA(dpaPreRata, dtmReportEnd)

            ' All nine series are stored under their AssembleSFTLDataKey keys. SFTLSummaries later
            ' looks up five of them with the same ORIS code and location ID, so those keys must
            ' not change on one side only.
            Dim dpadReturn As New DPADictionary
            dpadReturn.Add(decUnadjFlowValue.Key, decUnadjFlowValue)
            dpadReturn.Add(decAdjFlowValue.Key, decAdjFlowValue)
            dpadReturn.Add(dpiMODC.Key, dpiMODC)
            dpadReturn.Add(decLoads.Key, decLoads)
            dpadReturn.Add(decUnadjError.Key, decUnadjError)
            dpadReturn.Add(decAdjError.Key, decAdjError)
            dpadReturn.Add(dpaInRef.Key, dpaInRef)
            dpadReturn.Add(dpaRamp.Key, dpaRamp)
            dpadReturn.Add(dpaPreRata.Key, dpaPreRata)

            Return dpadReturn

        End Function

        ''' <summary>
        ''' Returns one ReportKeysAndLoadData per hour of the report grid, naming the report series
        ''' to read for that hour. Consecutive hours share one instance until the load record or the
        ''' unit-stack configuration changes.
        ''' </summary>
        Private Function SetReportKeys(ByVal mpMonPlan As MonitoringPlan, ByVal msFlowSystem As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData, ByVal dpaReportData As DPADictionary) As DPA(Of ReportKeysAndLoadData)

            Dim idpaTimeSource As IDPA = dpaReportData.FirstItem
            Dim dpaKeysAndLoadData As New DPA(Of ReportKeysAndLoadData)("Flow & Load Keys for report data", _
                                                                        idpaTimeSource.BeginDate, idpaTimeSource.Count, idpaTimeSource.Interval, _
                                                                        "BQAM-0126")
            ' Every hour starts empty, and each one is then filled by the branch below.
            dpaKeysAndLoadData.SetAllValues(Nothing, False)

            Dim strUSPID As String = FindUnitStackIDForFlowSystem(mpMonPlan, msFlowSystem)
            Dim uscConfigs As List(Of UnitStackConfigurationData) = FindUnitStackConfigurations(mpMonPlan, strUSPID)

            ' With no unit-stack configuration for the location, the flow location is read on its
            ' own. Each key list then holds exactly one key for that location.
            If uscConfigs Is Nothing OrElse uscConfigs.Count = 0 Then
                ' Flow System is the only unit at the location.

                Dim mldLoads As MonitoringLoadData = FindMonitoringLoadData(mpMonPlan, strUSPID, dpaKeysAndLoadData.BeginDate)
                ' This adjusted-flow key is passed both as the single-key argument and inside its
                ' own list, and it is also used again as the adjusted-value key.
                Dim strFlowKey As String = ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                          ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing)
                Dim strlFlowKeys As New List(Of String)
                strlFlowKeys.Add(strFlowKey)
                Dim strlLoadKeys As New List(Of String)
                ' Load keys come from the same location only when its load record has units.
                ' Otherwise an Unknown key is used, so the lookup in SetDPAReferences fails and
                ' the evaluation ends with no series.
                If mldLoads IsNot Nothing Then
                    If mldLoads.MaximumLoadUnitsOfMeasureCode <> MaximumLoadUnitsOfMeasureCodeType.novalue Then
                        strlLoadKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                        ReportedHourlyDataParameterEnum.Unit_Load, Nothing))
                    Else
                        ' Error
                        MessageRaising.RaiseMessage(SeverityLevel.DebugInfo, "BQAM-0127", "Unable to determine load units of measurement for Stack Flow-to-Load evaluation.")
                        strlLoadKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                        ReportedHourlyDataParameterEnum.Unknown, Nothing))
                    End If
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.DebugInfo, "BQAM-0128", "Unable to determine load units of measurement for Stack Flow-to-Load evaluation.")
                    strlLoadKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                    ReportedHourlyDataParameterEnum.Unknown, Nothing))
                End If
                Dim strUnadj As New List(Of String)
                Dim strMODC As New List(Of String)
                Dim strAdj As New List(Of String)
                Dim strBias As New List(Of String)
                Dim strOpTime As New List(Of String)

                strUnadj.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                            ReportedHourlyDataParameterEnum.Flow_Value, Nothing))
                strMODC.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                           ReportedHourlyDataParameterEnum.Flow_MODC, Nothing))
                strAdj.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                          ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing))
                strBias.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                           ReportedHourlyDataParameterEnum.Flow_Bias, Nothing))
                strOpTime.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                             ReportedHourlyDataParameterEnum.Unit_Time, Nothing))

                ' The argument order follows the constructor, not the order the lists were built
                ' in. Reordering either side changes which report series each field refers to.
                Dim rklNew As New ReportKeysAndLoadData(strUnadj, strMODC, strlLoadKeys, mldLoads, strAdj, strBias, strOpTime, strFlowKey, strlFlowKeys)
                dpaKeysAndLoadData.SetValue(0, rklNew)

                ' The load record is looked up again only once the current one is missing or has
                ' ended. Until then, every hour stores the same instance, so the caller skips
                ' re-reading series.
                For inxTime As Integer = 1 To dpaKeysAndLoadData.Count - 1
                    Dim dtmTime As Date = dpaKeysAndLoadData.TimestampForIndex(inxTime)
                    ' For example, if the load record ends at hour 100 of the quarter, hours 1
                    ' through 99 share the first object, and hour 100 gets a new one built from
                    ' the next load record.
                    If mldLoads Is Nothing OrElse mldLoads.EndDateHour_ <= dtmTime Then
                        mldLoads = FindMonitoringLoadData(mpMonPlan, strUSPID, dtmTime)
                        rklNew = New ReportKeysAndLoadData(strUnadj, strMODC, strlLoadKeys, mldLoads, strAdj, strBias, strOpTime, strFlowKey, strlFlowKeys)
                    End If
                    dpaKeysAndLoadData.SetValue(inxTime, rklNew)
                Next inxTime
            Else
                ' Flow System is in a Multi-unit configuration.

                Dim mldLoads As MonitoringLoadData = FindMonitoringLoadData(mpMonPlan, strUSPID, dpaKeysAndLoadData.BeginDate)
                ' In a multi-unit configuration, loads come from every unit whose configuration
                ' points at this flow location. Flow data comes from unit locations that carry
                ' their own FLOW system.
                Dim strFlowKey As String = ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                          ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing)
                Dim strlLoadKeys As New List(Of String)
                ' Units are taken as of the first hour of the grid and are re-determined only when
                ' a configuration end date is reached.
                Dim strlUnitIDs As List(Of String) = FindLoadUnitIDs(mpMonPlan, uscConfigs, strUSPID, dpaKeysAndLoadData.BeginDate)
                If mldLoads IsNot Nothing Then
                    ' Load keys are built per unit only when the load record has units and at
                    ' least one active unit was found. Otherwise a single Unknown key is used.
                    If mldLoads.MaximumLoadUnitsOfMeasureCode <> MaximumLoadUnitsOfMeasureCodeType.novalue AndAlso strlUnitIDs.Count > 0 Then
                        For Each strUnitID As String In strlUnitIDs
                            strlLoadKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUnitID, _
                                                                            ReportedHourlyDataParameterEnum.Unit_Load, Nothing))
                        Next
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.DebugInfo, "BQAM-0129", "Unable to determine load units of measurement for Stack Flow-to-Load evaluation.")
                        ' With unknown units, the load key is built with parameter Unknown, whose
                        ' name has no underscore: ReportedHourlyData.AssembleKey throws for it.
                        strlLoadKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                        ReportedHourlyDataParameterEnum.Unknown, Nothing))
                    End If
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.DebugInfo, "BQAM-0130", "Unable to determine load units of measurement for Stack Flow-to-Load evaluation.")
                    strlLoadKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                    ReportedHourlyDataParameterEnum.Unknown, Nothing))
                End If
                Dim strUnadj As New List(Of String)
                Dim strMODC As New List(Of String)
                Dim strAdj As New List(Of String)
                Dim strBias As New List(Of String)
                Dim strOpTime As New List(Of String)
                Dim strlFlowKeys As New List(Of String)
                ' The flow locations are the active units of the list that own a FLOW system. Each
                ' one contributes one key of every kind, in the same order across the lists, which
                ' keeps SetDPAReferences' lists index-aligned.
                Dim strlFlowStackIDs As List(Of String) = FindFlowStackIDs(mpMonPlan, uscConfigs, strlUnitIDs, dpaKeysAndLoadData.BeginDate)
                If strlFlowStackIDs.Count > 0 Then
                    For Each strFlowId As String In strlFlowStackIDs
                        strUnadj.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowId, _
                                                                    ReportedHourlyDataParameterEnum.Flow_Value, Nothing))
                        strMODC.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowId, _
                                                                   ReportedHourlyDataParameterEnum.Flow_MODC, Nothing))
                        strAdj.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowId, _
                                                                  ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing))
                        strBias.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowId, _
                                                                   ReportedHourlyDataParameterEnum.Flow_Bias, Nothing))
                        strOpTime.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowId, _
                                                                     ReportedHourlyDataParameterEnum.Unit_Time, Nothing))
                        strlFlowKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowId, _
                                                                        ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing))
                    Next
                Else
                    ' With no flow locations, Unknown keys are used in every list, so the series
                    ' lookup fails and the evaluation returns no series.
                    MessageRaising.RaiseMessage(SeverityLevel.DebugInfo, "BQAM-0131", "Unable to determine parameters for Stack Flow-to-Load evaluation.")
                    ' Key retrieval error
                    strUnadj.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                ReportedHourlyDataParameterEnum.Unknown, Nothing))
                    strMODC.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                               ReportedHourlyDataParameterEnum.Unknown, Nothing))
                    strAdj.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                              ReportedHourlyDataParameterEnum.Unknown, Nothing))
                    strBias.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                               ReportedHourlyDataParameterEnum.Unknown, Nothing))
                    strOpTime.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                 ReportedHourlyDataParameterEnum.Unknown, Nothing))
                    strlFlowKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                    ReportedHourlyDataParameterEnum.Unknown, Nothing))
                End If
                Dim rklNew As New ReportKeysAndLoadData(strUnadj, strMODC, strlLoadKeys, mldLoads, strAdj, strBias, strOpTime, strFlowKey, strlFlowKeys)
                dpaKeysAndLoadData.SetValue(0, rklNew)

                ' From the second hour on, a new key object is made when the load record changes
                ' or any configuration has ended by this hour. Otherwise the previous object is
                ' reused.
                For inxTime As Integer = 1 To dpaKeysAndLoadData.Count - 1
                    Dim dtmTime As Date = dpaKeysAndLoadData.TimestampForIndex(inxTime)
                    Dim blnNewUnitIDs As Boolean = False
                    ' When only the load record changes, the existing key lists are reused with
                    ' the new load record in a fresh object.
                    If mldLoads Is Nothing OrElse mldLoads.EndDateHour_ <= dtmTime Then
                        mldLoads = FindMonitoringLoadData(mpMonPlan, strUSPID, dtmTime)
                        blnNewUnitIDs = True
                    End If
                    For Each uscConfig As UnitStackConfigurationData In uscConfigs
                        Dim dtmEnd As Date
                        ' An end date that cannot be parsed, such as a missing one, is treated as
                        ' open-ended and never triggers a rebuild.
                        If Not Date.TryParse(uscConfig.EndDate, dtmEnd) Then
                            dtmEnd = Date.MaxValue
                        End If
                        ' An ended configuration stays ended, so every later hour rebuilds the
                        ' lists and gets a new object. From then on the caller re-reads the series
                        ' each hour.
                        If dtmEnd <= dtmTime Then
                            strlLoadKeys = New List(Of String)
                            strUnadj = New List(Of String)
                            strMODC = New List(Of String)
                            strAdj = New List(Of String)
                            strBias = New List(Of String)
                            strOpTime = New List(Of String)
                            strlFlowKeys = New List(Of String)
                            ' GIGO with regard to the end date of the load data could cause a failure here ...
                            strlUnitIDs = FindLoadUnitIDs(mpMonPlan, uscConfigs, strUSPID, dtmTime)
                            If mldLoads IsNot Nothing Then
                                If mldLoads.MaximumLoadUnitsOfMeasureCode <> MaximumLoadUnitsOfMeasureCodeType.novalue AndAlso strlUnitIDs.Count > 0 Then
                                    For Each strUnitID As String In strlUnitIDs
                                        strlLoadKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUnitID, _
                                                                                        ReportedHourlyDataParameterEnum.Unit_Load, Nothing))
                                    Next
                                Else
                                    MessageRaising.RaiseMessage(SeverityLevel.DebugInfo, "BQAM-0132", "Unable to determine load units of measurement for Stack Flow-to-Load evaluation.")
                                    strlLoadKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                                    ReportedHourlyDataParameterEnum.Unknown, Nothing))
                                End If
                            Else
                                MessageRaising.RaiseMessage(SeverityLevel.DebugInfo, "BQAM-0133", "Unable to determine load units of measurement for Stack Flow-to-Load evaluation.")
                                strlLoadKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                                ReportedHourlyDataParameterEnum.Unknown, Nothing))
                            End If
                            strlFlowStackIDs = FindFlowStackIDs(mpMonPlan, uscConfigs, strlUnitIDs, dtmTime)
                            If strlFlowStackIDs.Count > 0 Then
                                For Each strFlowID As String In strlFlowStackIDs
                                    strUnadj.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowID, _
                                                                                ReportedHourlyDataParameterEnum.Flow_Value, Nothing))
                                    strMODC.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowID, _
                                                                               ReportedHourlyDataParameterEnum.Flow_MODC, Nothing))
                                    strAdj.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowID, _
                                                                              ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing))
                                    strBias.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowID, _
                                                                               ReportedHourlyDataParameterEnum.Flow_Bias, Nothing))
                                    strOpTime.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowID, _
                                                                                 ReportedHourlyDataParameterEnum.Unit_Time, Nothing))
                                    strlFlowKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strFlowID, _
                                                                                    ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing))
                                Next
                            Else
                                MessageRaising.RaiseMessage(SeverityLevel.DebugInfo, "BQAM-0134", "Unable to determine parameters for Stack Flow-to-Load evaluation.")
                                ' Key retrieval error
                                strUnadj.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                            ReportedHourlyDataParameterEnum.Unknown, Nothing))
                                strMODC.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                           ReportedHourlyDataParameterEnum.Unknown, Nothing))
                                strAdj.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                          ReportedHourlyDataParameterEnum.Unknown, Nothing))
                                strBias.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                           ReportedHourlyDataParameterEnum.Unknown, Nothing))
                                strOpTime.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                             ReportedHourlyDataParameterEnum.Unknown, Nothing))
                                strlFlowKeys.Add(ReportedHourlyData.AssembleKey(mpMonPlan.ORISCode_, strUSPID, _
                                                                                ReportedHourlyDataParameterEnum.Unknown, Nothing))
                            End If
                            blnNewUnitIDs = True
                        End If
                    Next uscConfig
                    If blnNewUnitIDs Then
                        rklNew = New ReportKeysAndLoadData(strUnadj, strMODC, strlLoadKeys, mldLoads, strAdj, strBias, strOpTime, strFlowKey, strlFlowKeys)
                    End If
                    ' Each hour always receives an object: either the one just built or the one
                    ' carried over from the previous hour.
                    dpaKeysAndLoadData.SetValue(inxTime, rklNew)
                Next inxTime

            End If

            Return dpaKeysAndLoadData

        End Function

        ''' <summary>
        ''' Replaces the contents of the caller's lists with the report series named by the keys, in
        ''' key order. It returns False if any list argument is Nothing or any keyed series is
        ''' missing or not of the expected numeric type. A failing key is reported, and the
        ''' remaining keys are still read.
        ''' </summary>
        Private Function SetDPAReferences(ByVal keys As ReportKeysAndLoadData, ByVal dpaReportData As DPADictionary, _
                                          ByVal blnUseHeatRate As Boolean, ByRef dpaUnadjustedValues As List(Of DPANumeric(Of TermiteDecimal)), _
                                          ByRef dpaAdjustedValues As List(Of DPANumeric(Of TermiteDecimal)), _
                                          ByRef dpaBiases As List(Of DPANumeric(Of TermiteDecimal)), _
                                          ByRef dpaMODCs As List(Of DPANumeric(Of Integer)), _
                                          ByRef dpaLoads As List(Of DPANumeric(Of TermiteDecimal)), _
                                          ByRef dpaOpTimes As DPANumeric(Of TermiteDecimal), _
                                          ByRef dpaStackTimes As List(Of DPANumeric(Of TermiteDecimal))) As Boolean

            Dim blnGood As Boolean = True
            Dim dpaThis As DPANumeric(Of TermiteDecimal)
            Dim strlRepKeys As List(Of String)

            ' Nothing lists are replaced with empty ones before returning False, so the caller's
            ' loop has valid lists even though it will stop.
            If dpaUnadjustedValues Is Nothing OrElse dpaAdjustedValues Is Nothing OrElse _
               dpaBiases Is Nothing OrElse dpaMODCs Is Nothing OrElse _
               dpaLoads Is Nothing OrElse dpaStackTimes Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0135", "Cannot transfer Report data to Stack Flow-to-Load data, one or more list references are missing.")
                dpaUnadjustedValues = New List(Of DPANumeric(Of TermiteDecimal))
                dpaAdjustedValues = New List(Of DPANumeric(Of TermiteDecimal))
                dpaBiases = New List(Of DPANumeric(Of TermiteDecimal))
                dpaMODCs = New List(Of DPANumeric(Of Integer))
                dpaLoads = New List(Of DPANumeric(Of TermiteDecimal))
                dpaStackTimes = New List(Of DPANumeric(Of TermiteDecimal))
                Return False
            End If

            ' Unadjusted Values
            dpaUnadjustedValues.Clear()
            ' In heat-rate mode, both the unadjusted and the adjusted lists are read from the
            ' heat-rate keys. The adjusted and unadjusted values then start from the same series,
            ' and only the bias division differs.
            If Not blnUseHeatRate Then
                strlRepKeys = keys.UnadjFlowValueKeys
            Else
                strlRepKeys = keys.HeatRateKeys
            End If
            For Each strKey As String In strlRepKeys
                ' ItemOrNothing combined with TryCast turns both an absent key and a series of
                ' another type into Nothing, and either case fails the whole read.
                dpaThis = TryCast(dpaReportData.ItemOrNothing(strKey), DPANumeric(Of TermiteDecimal))
                If dpaThis IsNot Nothing Then
                    dpaUnadjustedValues.Add(dpaThis)
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0136", String.Format("Invalid typcasting to DPANumeric(Of TermiteDecimal) for unadjusted value item {0}.", strKey))
                    blnGood = False
                End If
            Next strKey

            ' Adjusted Values
            dpaAdjustedValues.Clear()
            If Not blnUseHeatRate Then
                strlRepKeys = keys.AdjFlowValueKeys
            Else
                strlRepKeys = keys.HeatRateKeys
            End If
            For Each strKey As String In strlRepKeys
                dpaThis = TryCast(dpaReportData.ItemOrNothing(strKey), DPANumeric(Of TermiteDecimal))
                If dpaThis IsNot Nothing Then
                    dpaAdjustedValues.Add(dpaThis)
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0137", String.Format("Invalid typcasting to DPANumeric(Of TermiteDecimal) for adjusted value item {0}.", strKey))
                    blnGood = False
                End If
            Next strKey

            ' Biases
            dpaBiases.Clear()
            ' Bias series are needed only in heat-rate mode, but they are read in every mode, so a
            ' missing bias series fails a flow evaluation too.
            For Each strKey As String In keys.BiasKeys
                dpaThis = TryCast(dpaReportData.ItemOrNothing(strKey), DPANumeric(Of TermiteDecimal))
                If dpaThis IsNot Nothing Then
                    dpaBiases.Add(dpaThis)
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0138", String.Format("Invalid typcasting to DPANumeric(Of TermiteDecimal) for Bias item {0}.", strKey))
                    blnGood = False
                End If
            Next strKey

            ' MODCs
            Dim dpaMODCThis As DPANumeric(Of Integer)
            dpaMODCs.Clear()
            ' MODC series must be integer-typed. A decimal MODC series fails the cast, even though
            ' the caller converts the codes to decimal afterwards.
            For Each strKey As String In keys.FlowMODCKeys
                dpaMODCThis = TryCast(dpaReportData.ItemOrNothing(strKey), DPANumeric(Of Integer))
                If dpaMODCThis IsNot Nothing Then
                    dpaMODCs.Add(dpaMODCThis)
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0139", String.Format("Invalid typcasting to DPANumeric(Of Integer) for MODC item {0}.", strKey))
                    blnGood = False
                End If
            Next strKey

            ' Load Values
            dpaLoads.Clear()
            For Each strKey As String In keys.LoadKeys
                dpaThis = TryCast(dpaReportData.ItemOrNothing(strKey), DPANumeric(Of TermiteDecimal))
                If dpaThis IsNot Nothing Then
                    dpaLoads.Add(dpaThis)
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0140", String.Format("Invalid typcasting to DPANumeric(Of TermiteDecimal) for load value item {0}.", strKey))
                    blnGood = False
                End If
            Next strKey

            ' Operating Times
            dpaThis = TryCast(dpaReportData.ItemOrNothing(keys.OpTimeKey), DPANumeric(Of TermiteDecimal))
            ' The single operating-time series is replaced rather than cleared. On failure it
            ' becomes Nothing, and the caller then treats every later hour as having no operating
            ' time.
            If dpaThis IsNot Nothing Then
                dpaOpTimes = dpaThis
            Else
                MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0141", String.Format("Invalid typcasting to DPANumeric(Of TermiteDecimal) for operating time value item {0}.", keys.OpTimeKey))
                dpaOpTimes = Nothing
                blnGood = False
            End If
            ' Stack operating times are read in the same order as the MODC keys. The caller pairs
            ' them by position.
            dpaStackTimes.Clear()
            For Each strKey As String In keys.StackOpTimeKeys
                dpaThis = TryCast(dpaReportData.ItemOrNothing(strKey), DPANumeric(Of TermiteDecimal))
                If dpaThis IsNot Nothing Then
                    dpaStackTimes.Add(dpaThis)
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0142", String.Format("Invalid typcasting to DPANumeric(Of TermiteDecimal) for stack time value item {0}.", keys.OpTimeKey))
                    blnGood = False
                End If
            Next strKey

            ' The result is True only if every key in every list was resolved.
            Return blnGood

        End Function

        ''' <summary>
        ''' Fills dpaErrors with the absolute percent difference between the reference ratio and
        ''' each hour's own ratio, rounded to one decimal. An hour gets Nothing when its value or
        ''' load is missing or the load is zero.
        ''' </summary>
        Private Sub CalculateErrorValues(ByVal dpaNumerators As DPANumeric(Of TermiteDecimal), _
                                         ByVal dpaLoads As DPANumeric(Of TermiteDecimal), ByVal dpaErrors As DPANumeric(Of TermiteDecimal), _
                                         ByVal decRatio As Decimal?, blnUseHeatRate As Boolean)

            If decRatio.HasValue Then

                Dim decNumerator As TermiteDecimal
                Dim decLoad As TermiteDecimal
                Dim decSFC As TermiteDecimal

                ' In flow mode, the hourly ratio is value / load × 0.00001, rounded to two
                ' decimals. For example, a flow of 1200000 at load 100 gives 0.12; against a ratio
                ' of 0.10 the error is |100 × (0.10 − 0.12) / 0.10| = 20.0.
                If Not blnUseHeatRate Then
                    For inxElement As Integer = 0 To dpaErrors.Count - 1
                        decNumerator = dpaNumerators.GetValue(inxElement)
                        decLoad = dpaLoads.GetValue(inxElement)
                        If decNumerator.HasValue AndAlso decLoad.HasValue AndAlso _
                           decLoad.Value <> 0 Then
                            decSFC = New TermiteDecimal(Math.Round((decNumerator.Value / decLoad.Value) * 0.00001D, 2))
                            dpaErrors.SetValue(inxElement, New TermiteDecimal(Math.Round(Math.Abs(((100 * (decRatio.Value - decSFC.Value)) / decRatio.Value)), 1)))
                        Else
                            dpaErrors.SetValue(inxElement, Nothing)
                        End If
                    Next inxElement
                Else
                    ' In heat-rate mode, the hourly rate is value / load × 1000, rounded to a
                    ' whole number. For example, 950 at load 100 gives 9500; against a reference
                    ' of 10000 the error is |100 × (10000 − 9500) / 10000| = 5.0.
                    For inxElement As Integer = 0 To dpaErrors.Count - 1
                        decNumerator = dpaNumerators.GetValue(inxElement)
                        decLoad = dpaLoads.GetValue(inxElement)
                        If decNumerator.HasValue AndAlso decLoad.HasValue AndAlso _
                           decLoad.Value <> 0 Then
                            decSFC = New TermiteDecimal(Math.Round((decNumerator.Value / decLoad.Value) * 1000, 0))
                            dpaErrors.SetValue(inxElement, New TermiteDecimal(Math.Round(Math.Abs(((100 * (decRatio.Value - decSFC.Value)) / decRatio.Value)), 1)))
                        Else
                            dpaErrors.SetValue(inxElement, Nothing)
                        End If
                    Next inxElement
                End If

            Else
                ' With no ratio, every hour's error is Nothing. The caller has already stopped for
                ' a zero or missing ratio, so this branch only applies to other callers.
                dpaErrors.SetAllValues(Nothing, False)
            End If

        End Sub

        ''' <summary>
        ''' An hour is at reference load when it has operating time and its load is within 10
        ''' percent of the reference. For example, with a reference of 200, a load of 185 gives |1 −
        ''' 0.925| = 0.075 and is flagged, while 175 gives 0.125 and is not.
        ''' </summary>
        Private Sub CalculateAtReferenceLoad(ByVal dpaLoads As DPANumeric(Of TermiteDecimal), _
                                             ByVal dpaTimes As DPANumeric(Of TermiteDecimal), ByVal dpaAtLoad As DPA(Of Boolean), _
                                             ByVal decReference As Decimal?)
            Dim decCheckLoad As TermiteDecimal
            Dim decToCheckOpTime As TermiteDecimal

            For inxElement As Integer = 0 To dpaAtLoad.Count - 1
                decCheckLoad = dpaLoads.GetValue(inxElement)
                decToCheckOpTime = dpaTimes.GetValue(inxElement)
                ' The second condition flags any hour whose load equals the reference, with or
                ' without operating time. Because missing values count as zero, an hour with zero
                ' load and a missing or zero reference is also flagged.
                If (decToCheckOpTime.GetValueOrDefault <> 0 AndAlso decReference.GetValueOrDefault <> 0 AndAlso Math.Abs(1 - (decCheckLoad.GetValueOrDefault / decReference.GetValueOrDefault)) <= 0.1D) OrElse _
                   decReference.GetValueOrDefault = decCheckLoad.GetValueOrDefault Then
                    dpaAtLoad.SetValue(inxElement, True)
                Else
                    dpaAtLoad.SetValue(inxElement, False)
                End If
            Next inxElement
        End Sub

        ''' <summary>
        ''' Flags an hour as ramping when its load differs by more than 15 percent from an adjacent
        ''' non-zero load, or is zero beside a non-zero load. The first and last hours have only one
        ''' neighbour, and the series must hold at least two hours.
        ''' </summary>
        Private Sub CalculateRamping(ByVal dpaLoads As DPANumeric(Of TermiteDecimal), ByVal dpaRamping As DPA(Of Boolean))
            Dim decThisLoad As TermiteDecimal
            Dim decPreviousLoad As TermiteDecimal
            Dim decNextLoad As TermiteDecimal

            ' Hour 0 is set only to True here, so it keeps the series' existing value when it is
            ' not ramping. For example, 100 next to 120 gives |1 − 100/120| ≈ 0.167, which is
            ' above 0.15 and so ramping.
            decThisLoad = dpaLoads.GetValue(0)
            decNextLoad = dpaLoads.GetValue(1)
            If decNextLoad.GetValueOrDefault <> 0 AndAlso (Math.Abs(1 - (decThisLoad.GetValueOrDefault / decNextLoad.GetValueOrDefault)) > 0.15D OrElse _
                                                           decThisLoad.GetValueOrDefault = 0) Then
                dpaRamping.SetValue(0, True)
            End If

            ' For middle hours, both neighbours are tested, and either one alone is enough to flag
            ' the hour. A zero neighbour is ignored because the ratio would divide by it.
            For inxElement As Integer = 1 To dpaRamping.Count - 2
                decThisLoad = dpaLoads.GetValue(inxElement)
                decPreviousLoad = dpaLoads.GetValue(inxElement - 1)
                decNextLoad = dpaLoads.GetValue(inxElement + 1)
                Dim blnRamping As Boolean = False
                If decPreviousLoad.GetValueOrDefault <> 0 AndAlso (Math.Abs(1 - (decThisLoad.GetValueOrDefault / decPreviousLoad.GetValueOrDefault)) > 0.15D OrElse _
                                                                   decThisLoad.GetValueOrDefault = 0) Then
                    blnRamping = True
                End If
                If decNextLoad.GetValueOrDefault <> 0 AndAlso (Math.Abs(1 - (decThisLoad.GetValueOrDefault / decNextLoad.GetValueOrDefault)) > 0.15D OrElse _
                                                               decThisLoad.GetValueOrDefault = 0) Then
                    blnRamping = True
                End If
                dpaRamping.SetValue(inxElement, blnRamping)
            Next inxElement

            ' Like hour 0, the last hour is only ever set to True and is compared only with its
            ' previous hour.
            decThisLoad = dpaLoads.GetValue(dpaRamping.Count - 1)
            decPreviousLoad = dpaLoads.GetValue(dpaRamping.Count - 2)
            If decPreviousLoad.GetValueOrDefault <> 0 AndAlso (Math.Abs(1 - (decThisLoad.GetValueOrDefault / decPreviousLoad.GetValueOrDefault)) > 0.15D OrElse _
                                                               decThisLoad.GetValueOrDefault = 0) Then
                dpaRamping.SetValue(dpaRamping.Count - 1, True)
            End If

        End Sub

        ''' <summary>
        ''' Flags each hour whose timestamp is strictly before the reference test end time. The hour
        ''' at exactly that time is not pre-RATA, and a missing time clears every flag.
        ''' </summary>
        Private Sub CalculatePreRATA(ByVal dpaPreRata As DPA(Of Boolean), ByVal dtmRATATime As Date?)
            If dtmRATATime.HasValue Then
                For inxElement As Integer = 0 To dpaPreRata.Count - 1
                    If dpaPreRata.TimestampForIndex(inxElement) < dtmRATATime.Value Then
                        dpaPreRata.SetValue(inxElement, True)
                    Else
                        dpaPreRata.SetValue(inxElement, False)
                    End If
                Next inxElement
            Else
                dpaPreRata.SetAllValues(False, False)
            End If
        End Sub

        ''' <summary>
        ''' Returns the USPID of the first location, in plan order, that lists the system under one
        ''' of its units or stacks. Units are searched before stacks at each location, and the
        ''' result is empty when no location has it.
        ''' </summary>
        Private Function FindUnitStackIDForFlowSystem(ByVal mpMonPlan As MonitoringPlan, ByVal msFlowSystem As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData) As String

            For Each mlData As MonitoringLocationData In mpMonPlan.MonitoringLocationData
                For Each udData As UnitData In mlData.UnitData
                    For Each msData As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData In udData.MonitoringSystemData
                        If msData.MonitoringSystemID = msFlowSystem.MonitoringSystemID Then
                            Return mlData.USPID
                        End If
                    Next msData
                Next udData
                For Each spData As StackPipeData In mlData.StackPipeData
                    For Each msData As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData In spData.MonitoringSystemData
                        If msData.MonitoringSystemID = msFlowSystem.MonitoringSystemID Then
                            Return mlData.USPID
                        End If
                    Next msData
                Next spData
            Next mlData

            Return ""

        End Function

        ''' <summary>
        ''' Collects every unit-stack configuration that names the location as either its unit or
        ''' its stack, in plan order. An empty list marks a location that is evaluated on its own.
        ''' </summary>
        Private Function FindUnitStackConfigurations(ByVal mpMonPlan As MonitoringPlan, ByVal strUSPID As String) As List(Of UnitStackConfigurationData)
            Dim usLocCon As New List(Of UnitStackConfigurationData)

            For Each uscThis As UnitStackConfigurationData In mpMonPlan.UnitStackConfigurationData
                If strUSPID = uscThis.UnitID OrElse strUSPID = uscThis.StackPipeID Then
                    usLocCon.Add(uscThis)
                End If
            Next uscThis

            Return usLocCon

        End Function

        ''' <summary>
        ''' Returns the first load record, among the units of the matching location, whose begin and
        ''' end hours both include the given time. It returns Nothing when the location has no units
        ''' or no record covers that time.
        ''' </summary>
        Private Function FindMonitoringLoadData(ByVal mpMonPlan As MonitoringPlan, ByVal strUSPID As String, ByVal dtmDate As Date) As MonitoringLoadData

            For Each mlData As MonitoringLocationData In mpMonPlan.MonitoringLocationData
                If mlData.USPID = strUSPID Then
                    For Each udData As UnitData In mlData.UnitData
                        For Each mtData As MonitoringLoadData In udData.MonitoringLoadData
                            If dtmDate >= mtData.BeginDateHour_ AndAlso dtmDate <= mtData.EndDateHour_ Then
                                Return mtData
                            End If
                        Next mtData
                    Next udData
                    For Each udData As UnitData In mlData.UnitData
                        For Each mtData As MonitoringLoadData In udData.MonitoringLoadData
                            If dtmDate >= mtData.BeginDateHour_ AndAlso dtmDate <= mtData.EndDateHour_ Then
                                Return mtData
                            End If
                        Next mtData
                    Next udData
                End If
            Next mlData

            Return Nothing

        End Function

        ''' <summary>
        ''' Returns the distinct unit IDs whose configuration points at the flow location and is
        ''' active at the time. A configuration is active from its begin date up to, but not
        ''' including, its end date.
        ''' </summary>
        Private Function FindLoadUnitIDs(ByVal mpMonPlan As MonitoringPlan, ByVal uscConfigs As List(Of UnitStackConfigurationData), _
                                         ByVal strFlowUSPID As String, ByVal dtmTime As Date) As List(Of String)

            Dim strlUnits As New List(Of String)

            For Each uscThis As UnitStackConfigurationData In uscConfigs
                Dim dtmEnd As Date
                If Not Date.TryParse(uscThis.EndDate, dtmEnd) Then
                    dtmEnd = Date.MaxValue
                End If
                If dtmTime >= uscThis.BeginDate AndAlso dtmTime < dtmEnd AndAlso _
                   uscThis.StackPipeID = strFlowUSPID AndAlso _
                   strlUnits.IndexOf(uscThis.UnitID) < 0 Then
                    strlUnits.Add(uscThis.UnitID)
                End If
            Next uscThis

            Return strlUnits

        End Function

        ''' <summary>
        ''' For each active configuration whose unit is in the list, adds the unit's own location ID
        ''' once if any unit at that location has a FLOW system. The result follows configuration
        ''' order.
        ''' </summary>
        Private Function FindFlowStackIDs(ByVal mpMonPlan As MonitoringPlan, ByVal uscConfigs As List(Of UnitStackConfigurationData), _
                                          ByVal strUnitIDs As List(Of String), ByVal dtmTime As Date) As List(Of String)

            Dim strlStacks As New List(Of String)

            For Each uscThis As UnitStackConfigurationData In uscConfigs
                Dim dtmEnd As Date
                If Not Date.TryParse(uscThis.EndDate, dtmEnd) Then
                    dtmEnd = Date.MaxValue
                End If
                If dtmTime >= uscThis.BeginDate AndAlso dtmTime < dtmEnd AndAlso _
                   strUnitIDs.IndexOf(uscThis.UnitID) >= 0 Then
                    For Each mlData As MonitoringLocationData In mpMonPlan.MonitoringLocationData
                        If mlData.USPID = uscThis.UnitID Then
                            For Each udData As UnitData In mlData.UnitData
                                For Each msData As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData In udData.MonitoringSystemData
                                    If msData.SystemTypeCode = SystemTypeCodeType.FLOW AndAlso _
                                       strlStacks.IndexOf(mlData.USPID) < 0 Then
                                        strlStacks.Add(mlData.USPID)
                                    End If
                                Next msData
                            Next udData
                        End If
                    Next mlData
                End If
            Next uscThis

            Return strlStacks

        End Function
#End Region

#Region " Support Classes "

        ''' <summary>
        ''' Holds the report series keys for one stretch of hours. Instances are shared across
        ''' hours, and FindStackFlowToLoadData detects a change by object identity, so instances
        ''' must not be altered after they are stored.
        ''' </summary>
        Private Class ReportKeysAndLoadData
            Public UnadjFlowValueKeys As List(Of String)
            Public FlowMODCKeys As List(Of String)
            Public LoadKeys As List(Of String)
            Public LoadData As MonitoringLoadData
            Public AdjFlowValueKeys As List(Of String)
            Public BiasKeys As List(Of String)
            Public HeatRateKeys As List(Of String)
            Public OpTimeKey As String
            Public StackOpTimeKeys As List(Of String)

            ''' <summary>
            ''' The private constructor means every instance is built with all of its key lists
            ''' given.
            ''' </summary>
            Private Sub New()
                ' INTENDED as PRIVATE for no default
            End Sub

            Public Sub New(ByVal strlUnAdjFlowKey As List(Of String), ByVal strlMODC As List(Of String), ByVal strlLoadKey As List(Of String), _
                           ByVal ldLoadData As MonitoringLoadData, ByVal strlAdjFlowKey As List(Of String), ByVal strlBiasKey As List(Of String), _
                           ByVal strlHeatRateKey As List(Of String), ByVal strOpTimeKey As String, ByVal strlStackOpTimeKeys As List(Of String))
                UnadjFlowValueKeys = strlUnAdjFlowKey
                FlowMODCKeys = strlMODC
                LoadKeys = strlLoadKey
                LoadData = ldLoadData
                AdjFlowValueKeys = strlAdjFlowKey
                BiasKeys = strlBiasKey
                HeatRateKeys = strlHeatRateKey
                OpTimeKey = strOpTimeKey
                StackOpTimeKeys = strlStackOpTimeKeys
            End Sub
        End Class

        ''' <summary>
        ''' One summary cell. It counts the hours whose error was used and the hours excluded for
        ''' each reason. AvgError first holds a running sum and becomes an average rounded to one
        ''' decimal once the constructor finishes.
        ''' </summary>
        Private Class SFTLSummaryData
            Public AvgError As Decimal? = Nothing
            Public IsBiased As Boolean = False
            Public HoursUsed As Integer = 0
            Public FuelExcCount As Integer = 0
            Public RampExcCount As Integer = 0
            Public BypassExcCount As Integer = 0
            Public PreRATAExcCount As Integer = 0
            Public MaintenanceExcCount As Integer = 0
            Public MainBypassExcCount As Integer = 0
        End Class

        Private Class SFTLSummaries

#Region " Constants "
            ''' <summary>
            ''' These are percent limits on the average error. Unadjusted errors are allowed 5
            ''' points more than adjusted ones, and small units get the higher pair.
            ''' </summary>
            Private Const MCONST_UNADJUSTEDLIMIT_LARGE As Decimal = 15
            Private Const MCONST_UNADJUSTEDLIMIT_SMALL As Decimal = 20
            Private Const MCONST_ADJUSTEDLIMIT_LARGE As Decimal = 10
            Private Const MCONST_ADJUSTEDLIMIT_SMALL As Decimal = 15
#End Region

            ''' <summary>
            ''' Seven dimensions of two give 128 cells. The first index selects unadjusted errors
            ''' (0) or adjusted errors (1). Each other index is 0 or 1 for one exclusion option.
            ''' </summary>
            Private msftlDataSummaries(1, 1, 1, 1, 1, 1, 1) As SFTLSummaryData

            Private Sub New()
                ' INTENDED as PRIVATE for no default
            End Sub

            ''' <summary>
            ''' Fills every cell and then tallies each at-reference hour into all 64 combinations
            ''' for both error kinds. If a derived series cannot be found, it stops after a message,
            ''' leaving every cell with zero hours and no average.
            ''' </summary>
            Public Sub New(ByVal mpMonPlan As MonitoringPlan, ByVal msFlowSystem As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData, _
                           ByVal dpadSFTLData As DPADictionary)

                Dim strUSPID As String
                ' Set summaries
                For inxBias As Integer = 0 To 1
                    ' Cells with a bias index of 1 are marked as bias-adjusted, and that mark
                    ' later sets the check's bias indicator.
                    Dim blnNeedToBias As Boolean = (inxBias = 1)
                    For inxRefLoad As Integer = 0 To 1
                        For inxHOFuel As Integer = 0 To 1
                            For inxRamp As Integer = 0 To 1
                                For inxBypass As Integer = 0 To 1
                                    For inxPreRata As Integer = 0 To 1
                                        For inxMainBypass As Integer = 0 To 1
                                            msftlDataSummaries(inxBias, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass) = New SFTLSummaryData
                                            msftlDataSummaries(inxBias, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).IsBiased = blnNeedToBias
                                        Next inxMainBypass
                                    Next inxPreRata
                                Next inxBypass
                            Next inxRamp
                        Next inxHOFuel
                    Next inxRefLoad
                Next inxBias

                strUSPID = DataPrep_SFTL.FindUnitStackIDForFlowSystem(mpMonPlan, msFlowSystem)

                ' The series are read by the same keys FindStackFlowToLoadData stored them under.
                ' The location ID comes from the same lookup so the keys match.
                Dim dpaAtLoad As DPA(Of Boolean) = TryCast(dpadSFTLData.ItemOrNothing(AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.IsAtReferenceLoad)), DPA(Of Boolean))
                Dim decAdjError As DPANumeric(Of TermiteDecimal) = TryCast(dpadSFTLData.ItemOrNothing(AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.AdjustedError)), DPANumeric(Of TermiteDecimal))
                Dim decUnadjError As DPANumeric(Of TermiteDecimal) = TryCast(dpadSFTLData.ItemOrNothing(AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.UnadjustedError)), DPANumeric(Of TermiteDecimal))
                Dim dpaRamping As DPA(Of Boolean) = TryCast(dpadSFTLData.ItemOrNothing(AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.IsRamping)), DPA(Of Boolean))
                Dim dpaPreRata As DPA(Of Boolean) = TryCast(dpadSFTLData.ItemOrNothing(AssembleSFTLDataKey(mpMonPlan.ORISCode_, strUSPID, StackFlowToLoadParamEnum.IsPreRata)), DPA(Of Boolean))

                If dpaAtLoad Is Nothing OrElse decAdjError Is Nothing OrElse decUnadjError Is Nothing OrElse _
                   dpaRamping Is Nothing OrElse dpaPreRata Is Nothing Then
                    ' Error - bad set
                    MessageRaising.RaiseMessage(SeverityLevel.ProgrammingError, "BQAM-0110", "Error in initializing SFTLSummaries, data dictionary not set correctly.")
                    Return
                End If

                For inxSFTL As Integer = 0 To dpaAtLoad.Count - 1
                    ' Only at-reference hours are tallied. All other hours add neither used nor
                    ' excluded counts to any cell.
                    If dpaAtLoad.GetValue(inxSFTL) Then
                        ' At reference ...
                        Dim decAdjErrorValue As TermiteDecimal = decAdjError.GetValue(inxSFTL)
                        Dim decUnadjErrorValue As TermiteDecimal = decUnadjError.GetValue(inxSFTL)
                        Dim blnRamping As Boolean = dpaRamping.GetValue(inxSFTL)
                        Dim blnPreRata As Boolean = dpaPreRata.GetValue(inxSFTL)
                        For inxRefLoad As Integer = 0 To 1
                            For inxHOFuel As Integer = 0 To 1
                                For inxRamp As Integer = 0 To 1
                                    For inxBypass As Integer = 0 To 1
                                        For inxPreRata As Integer = 0 To 1
                                            For inxMainBypass As Integer = 0 To 1
                                                ' A ramping hour is counted as a ramp exclusion in
                                                ' every cell whose HOFuel index is 1. Failing that,
                                                ' a pre-RATA hour is counted as a pre-RATA exclusion
                                                ' in every cell whose Bypass index is 1. Every other
                                                ' cell uses the hour. Cells that differ only in
                                                ' their other indices receive the same counts.
                                                If blnRamping AndAlso inxHOFuel = 1 Then
                                                    ' Stop the clock for this hour ...
                                                    ' No hours are used.
                                                    msftlDataSummaries(0, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).RampExcCount += 1
                                                    msftlDataSummaries(1, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).RampExcCount += 1
                                                ElseIf blnPreRata AndAlso inxBypass = 1 Then
                                                    ' Stop the clock for this hour if it is pre-Rata
                                                    ' No hours are used.
                                                    msftlDataSummaries(0, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).PreRATAExcCount += 1
                                                    msftlDataSummaries(1, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).PreRATAExcCount += 1
                                                Else ' all other summary combinations must capture the hour in their result set ...
                                                    ' An hour adds to the unadjusted cell only if it has
                                                    ' an unadjusted error. The adjusted cell is tallied
                                                    ' separately, so the two halves can end up with
                                                    ' different hour counts.
                                                    If decUnadjErrorValue.HasValue Then
                                                        If msftlDataSummaries(0, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).AvgError.HasValue Then
                                                            msftlDataSummaries(0, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).AvgError = msftlDataSummaries(0, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).AvgError.GetValueOrDefault + decUnadjErrorValue.GetValueOrDefault
                                                        Else
                                                            msftlDataSummaries(0, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).AvgError = decUnadjErrorValue.GetValueOrDefault
                                                        End If
                                                        msftlDataSummaries(0, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).HoursUsed += 1
                                                    End If
                                                    If decAdjErrorValue.HasValue Then
                                                        If msftlDataSummaries(1, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).AvgError.HasValue Then
                                                            msftlDataSummaries(1, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).AvgError = msftlDataSummaries(1, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).AvgError.GetValueOrDefault + decAdjErrorValue.GetValueOrDefault
                                                        Else
                                                            msftlDataSummaries(1, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).AvgError = decAdjErrorValue.GetValueOrDefault
                                                        End If
                                                        msftlDataSummaries(1, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).HoursUsed += 1
                                                    End If
                                                End If
                                            Next inxMainBypass
                                        Next inxPreRata
                                    Next inxBypass
                                Next inxRamp
                            Next inxHOFuel
                        Next inxRefLoad
                    End If
                Next inxSFTL

                ' Average Summaries
                For inxBias As Integer = 0 To 1
                    For inxRefLoad As Integer = 0 To 1
                        For inxHOFuel As Integer = 0 To 1
                            For inxRamp As Integer = 0 To 1
                                For inxBypass As Integer = 0 To 1
                                    For inxPreRata As Integer = 0 To 1
                                        For inxMainBypass As Integer = 0 To 1
                                            ' The sum is divided by the used hours and rounded to
                                            ' one decimal; for example, errors of 8.0, 9.5 and
                                            ' 10.0 sum to 27.5, and 27.5 / 3 ≈ 9.17 rounds to 9.2.
                                            ' Cells with no used hours keep AvgError as Nothing.
                                            If msftlDataSummaries(inxBias, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).HoursUsed > 0 Then
                                                msftlDataSummaries(inxBias, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).AvgError = _
                                                    Math.Round(msftlDataSummaries(inxBias, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).AvgError.GetValueOrDefault / _
                                                               msftlDataSummaries(inxBias, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass).HoursUsed, 1)
                                            End If
                                        Next inxMainBypass
                                    Next inxPreRata
                                Next inxBypass
                            Next inxRamp
                        Next inxHOFuel
                    Next inxRefLoad
                Next inxBias

            End Sub

            ''' <summary>
            ''' Returns the first cell, in index order, that is under its limit or has fewer than
            ''' 168 used hours. It returns Nothing when the reference or units are missing or every
            ''' cell has 168 or more hours at or over the limit.
            ''' </summary>
            Public Function PassingSummaryData(ByVal decReference As Decimal?, ByVal loadType As MaximumLoadUnitsOfMeasureCodeType) As SFTLSummaryData

                Dim decLimitUnadj As Decimal
                Dim decLimitAdj As Decimal

                ' A missing reference load or load units give Nothing, which the caller reports as
                ' NA.
                If Not decReference.HasValue OrElse loadType = MaximumLoadUnitsOfMeasureCodeType.novalue Then
                    Return Nothing
                End If

                ' AndAlso binds tighter than OrElse, so this reads as (klb/hr and below 500) or
                ' (MW and below 60), as DataCheck_SFTL checks it. For example, a reference of
                ' 450 klb/hr gets the small limits of 20 and 15, while 500 klb/hr gets 15 and 10.
                If loadType = MaximumLoadUnitsOfMeasureCodeType.KLBHR AndAlso decReference.GetValueOrDefault < 500 OrElse _
                   loadType = MaximumLoadUnitsOfMeasureCodeType.MW AndAlso decReference.GetValueOrDefault < 60 Then
                    ' use "small limits"
                    decLimitUnadj = MCONST_UNADJUSTEDLIMIT_SMALL
                    decLimitAdj = MCONST_ADJUSTEDLIMIT_SMALL
                Else
                    decLimitUnadj = MCONST_UNADJUSTEDLIMIT_LARGE
                    decLimitAdj = MCONST_ADJUSTEDLIMIT_LARGE
                End If

                ' The search starts at the all-zero indices and checks the unadjusted cell before
                ' the adjusted cell at each combination. An unadjusted result is therefore
                ' preferred whenever it qualifies at the same or an earlier combination.
                For inxRefLoad As Integer = 0 To 1
                    For inxHOFuel As Integer = 0 To 1
                        For inxRamp As Integer = 0 To 1
                            For inxBypass As Integer = 0 To 1
                                For inxPreRata As Integer = 0 To 1
                                    For inxMainBypass As Integer = 0 To 1
                                        With msftlDataSummaries(0, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass)
                                            ' A cell with fewer than 168 hours is returned
                                            ' regardless of its average. GetSFTLEvaluation then
                                            ' compares its hour totals against 168 to decide
                                            ' between PASSED, FAILED and ABORT.
                                            If (.AvgError.HasValue AndAlso .AvgError.Value < decLimitUnadj) OrElse _
                                               .HoursUsed < 168 Then
                                                Return msftlDataSummaries(0, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass)
                                            End If
                                        End With

                                        With msftlDataSummaries(1, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass)
                                            If (.AvgError.HasValue AndAlso .AvgError.Value < decLimitAdj) OrElse _
                                               .HoursUsed < 168 Then
                                                Return msftlDataSummaries(1, inxRefLoad, inxHOFuel, inxRamp, inxBypass, inxPreRata, inxMainBypass)
                                            End If
                                        End With

                                    Next inxMainBypass
                                Next inxPreRata
                            Next inxBypass
                        Next inxRamp
                    Next inxHOFuel
                Next inxRefLoad

                Return Nothing

            End Function

            ''' <summary>
            ''' The cell with every index 1 is the adjusted-error summary with all exclusion options
            ''' applied. GetSFTLEvaluation uses it when no passing cell was chosen.
            ''' </summary>
            Public ReadOnly Property DefaultSummaryData() As SFTLSummaryData
                Get
                    Return msftlDataSummaries(1, 1, 1, 1, 1, 1, 1)
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Only the member names matter to the shown code, because AssembleSFTLDataKey upper-cases
        ''' them into the key suffix. Renaming a member changes the keys, while changing a number
        ''' does not.
        ''' </summary>
        Public Enum StackFlowToLoadParamEnum As Integer
            UnadjustedValue = 0
            AdjustedValue = 1
            MODC = 2
            UnadjustedError = 3
            AdjustedError = 4
            LoadValue = 5
            IsAtReferenceLoad = 6
            IsRamping = 7
            IsPreRata = 8
        End Enum

#End Region

    End Module

End Namespace
