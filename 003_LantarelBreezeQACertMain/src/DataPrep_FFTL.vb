Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports IndicatorType = Lantarel.Breeze.XmlQACert.IndicatorType
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MessageRaising

Namespace Lantarel.Breeze.QACertMain

    ''' <summary>
    ''' Builds fuel flow-to-load baselines from history and report data and rates quarters against
    ''' them. Validation failures are reported through RaiseMessage and answered with Nothing.
    ''' </summary>
    Public Module DataPrep_FFTL
        ''' <summary>Enumeration of the components of the Fuel Flow-to-Load Ratio Data.</summary>
        Public Enum FuelFlowToLoadParamEnum
            ''' <summary>
            ''' Member names, upper-cased, become the key suffix, so renaming a member changes every
            ''' stored key.
            ''' </summary>
            FlowValue
            FlowMODC
            FFTLError
            LoadValue
            IsCoFire
            IsLowLoad
            IsRamping
        End Enum
        ''' <summary>Enumeration of the components of the Fuel Flow Baseline Data.</summary>
        Public Enum FuelFlowBaselineParamEnum
            ''' <summary>
            ''' Member names, upper-cased, become the key suffix, so renaming a member changes every
            ''' stored key.
            ''' </summary>
            FlowValue
            HeatRateValue
            FlowMODC
            LoadValue
            IsCoFire
            IsLowLoad
            IsRamping
        End Enum
        ''' <summary>Define what paramters a baseline is trying to capture.</summary>
        Public Enum BaselineRatioType
            FuelFlowToLoad
            GrossHeatRateRatio
        End Enum

        ''' <summary>Structure to store the relevant summary of important values that will be transferred to a Fuel Flow-to-Load Ratio.</summary>
        Public Structure FuelFlowToLoadDataSummary
            ''' <summary>
            ''' This is the mean hourly percent error over the used hours. It is Nothing when no
            ''' hour was used.
            ''' </summary>
            Dim AverageDifference As Nullable(Of Decimal)
            ''' <summary>
            ''' Hours counted into the averages. Excluded hours are counted only in the three
            ''' tallies below.
            ''' </summary>
            Dim HoursUsed As Integer
            Dim CoFireExclusionCount As Integer
            Dim RampingExclusionCount As Integer
            Dim LowLoadExclusionCount As Integer
            ''' <summary>
            ''' This is the mean load of the used hours, and it selects the error limit.
            ''' </summary>
            Dim AverageUsedLoad As Nullable(Of Decimal)
        End Structure

        ''' <summary>Structure to store the relevant summary data for generation of a Fuel Flow Baseline.</summary>
        Public Structure FuelFlowBaselineDataSummary
            Dim AverageLoad As Nullable(Of Decimal)
            Dim AverageFuelFlow As Nullable(Of Decimal)
            Dim AverageHeatRate As Nullable(Of Decimal)
            Dim HoursUsed As Integer
            Dim CoFireExclusionCount As Integer
            Dim RampingExclusionCount As Integer
            Dim LowLoadExclusionCount As Integer
            ''' <summary>
            ''' The hour at which the baseline closed. It is set only when 168 or more hours were
            ''' used.
            ''' </summary>
            Dim EndDateHour As Nullable(Of Date)
        End Structure

        ''' <summary>Assembles the data key for the requested parameter for a data dictionary holding Fuel Flow-to-Load Ratio data.</summary>
        ''' <param name="oris">The ORIS code.</param>
        ''' <param name="uspID">The USPID.</param>
        ''' <param name="fuel">The fuel identifier.</param>
        ''' <param name="param">Enumeration of requested Fuel Flow-to-Load Ratio parameter.</param>
        ''' <returns>String key with data for the monitor location and hourly parameter.</returns>
        Public Function AssembleFFTLDataKey(ByVal oris As Integer, ByVal uspID As String, ByVal fuel As SystemFuelCodeType, _
                                            ByVal param As FuelFlowToLoadParamEnum) As String
            ' Both overloads build the same "FFTL:<oris>.<uspID>.<FUEL>.<PARAM>" string, so
            ' same-named members of the two enums, such as FlowValue, give the same key. Ratio
            ' data and baseline data must therefore stay in separate dictionaries.
            Return "FFTL:" & oris.ToString & "." & uspID & "." & fuel.ToString.ToUpper & "." & param.ToString.ToUpper
        End Function

        ''' <summary>Assembles the data key for the requested parameter for a data dictionary holding Fuel Flow Baseline data.</summary>
        ''' <param name="oris">The ORIS code.</param>
        ''' <param name="uspID">The USPID.</param>
        ''' <param name="fuel">The fuel identifier.</param>
        ''' <param name="param">Enumeration of requested Fuel Flow Baseline parameter.</param>
        ''' <returns>String key with data for the monitor location and hourly parameter.</returns>
        Public Function AssembleFFTLDataKey(ByVal oris As Integer, ByVal uspID As String, ByVal fuel As SystemFuelCodeType, _
                                            ByVal param As FuelFlowBaselineParamEnum) As String
            Return "FFTL:" & oris.ToString & "." & uspID & "." & fuel.ToString.ToUpper & "." & param.ToString.ToUpper
        End Function

        ''' <summary>Gets the Fuel Flow-to-Load evaluation for a passed baseline.</summary>
        ''' <param name="mpMonPlan">Current Monitoring Plan.</param>
        ''' <param name="uspUnitPipe">Unit/Pipe of interest.</param>
        ''' <param name="MID">Monitoring System used for Fuel Flow-to-Load.</param>
        ''' <param name="baseSummary">Passed Baseline TestSummaryData structure with data to verify.</param>
        ''' <param name="dpaReportData">DPA Dictionary of report data with data to use in analysis.</param>
        ''' <param name="dpadFFTLData">Output DPA Dictionary with source data for the Fuel Flow Baseline.</param>
        ''' <param name="excludeCoFire">True (default) to ignore co-fire hours in the Fuel Flow-to-Load Ratio. Only object if this Fuel Flow-to-Load Ratio does not co-fire with this fuel.</param>
        ''' <param name="excludeRamping">True (default) to ignore ramping hours in the Fuel Flow-to-Load Ratio. Does not affect the analysis until the first ramp is over.</param>
        ''' <param name="excludeLowLoad">True (default if monitor result HostLoadRefLimits is defined) to ignore low-load hours in the Fuel Flow-to-Load Ratio.</param>
        ''' <returns>TestSummaryData with the result of the baseline verification.</returns>
        ''' <remarks>BQA-1126: Switched return type from DPADictionary to TestSummaryData. Now dpadFFTLData is an output parameter. invalidRecordDictionary
        ''' removed from argument list, as it was not used. Handling of other input arguments changed to correspond to TestSummaryData return.
        ''' BQA-2263: Provide better error guidance and throw more warnings. Also ducking out when data will not return a valid FFTL evaluation.</remarks>
        Public Function GetFFTLEvaluation(ByVal mpMonPlan As MonitoringPlan, _
                                          ByVal uspUnitPipe As IUnitStackPipe, _
                                          ByVal MID As String, _
                                          ByVal baseSummary As TestSummaryData, _
                                          ByVal dpaReportData As DPADictionary, _
                                          ByRef dpadFFTLData As DPADictionary, _
                                          Optional ByVal excludeCoFire As Boolean = True, _
                                          Optional ByVal excludeRamping As Boolean = True, _
                                          Optional ByVal excludeLowLoad As Boolean = True) As TestSummaryData

            'Validate the arguments
            If mpMonPlan Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0191", "Unable to evaluate Fuel Flow-to-Load data without a monitoring plan.")
                Return Nothing
            ElseIf uspUnitPipe Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0263", "Unable to evaluate Fuel Flow-to-Load data without unit/pipe data.")
                Return Nothing
            End If

            'Check if the MonitoringSystem is a fuel system
            Dim msFuelSystem As MonitoringSystemData = uspUnitPipe.FindMonSystem_(MID)
            If msFuelSystem Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0192", "Unable to evaluate Fuel Flow-to-Load data without a monitoring system.")
                Return Nothing
            Else
                'Make sure this is a fuel flow system
                If Not (msFuelSystem.IsGasFlowSystem_ OrElse msFuelSystem.IsOilFlowSystem_) Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0193", "Attempting to evaluate Fuel Flow-to-Load data with a non-fuel '" & msFuelSystem.SystemTypeCode.ToString & "' monitoring system.")
                    Return Nothing
                End If
            End If

            'Make sure we were given a baseline summary
            If baseSummary Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0195", "Unable to evaluate Fuel Flow-to-Load data without baseline data.")
                Return Nothing
            ElseIf baseSummary.TestTypeCode <> TestTypeCodeType.FuelFlowmeterBaseline Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0196", "Attempting to evaluate Fuel Flow-to-Load data with non-baseline '" & FirstEnumName(baseSummary.TestTypeCode) & "' test.")
                Return Nothing
            ElseIf baseSummary.MonitoringSystemID <> msFuelSystem.MonitoringSystemID Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0197", "Attempting to evaluate Fuel Flow-to-Load data for monitoring system '" & _
                             msFuelSystem.MonitoringSystemID & "' with baseline data from another system '" & baseSummary.MonitoringSystemID & "'.")
                Return Nothing
            ElseIf baseSummary.Items.Count = 0 Then
                RaiseMessage(SeverityLevel.Error, "BQAM-0198", "No baseline data is provided in test '" & baseSummary.TestNumber & "' for monitoring system '" & baseSummary.MonitoringSystemID & "'.")
                Return Nothing
            ElseIf baseSummary.Items.Count > 1 Then
                RaiseMessage(SeverityLevel.Information, "BQAM-0199", "Baseline data provided in test '" & baseSummary.TestNumber & "' for monitoring system '" & _
                             baseSummary.MonitoringSystemID & "' has " & baseSummary.Items.Count & " baselines, only the first baseline will be used.")
            End If

            Dim baseData As FuelFlowToLoadBaselineData = TryCast(baseSummary.Items(0), FuelFlowToLoadBaselineData)
            If baseData Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "BQAM-0200", "Invalid type casting for baseline data in test '" & _
                             baseSummary.TestNumber & "' for monitoring system '" & baseSummary.MonitoringSystemID & "'.")
                Return Nothing
            End If

            'Make sure we were provided a report
            If dpaReportData Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0201", "Unable to evaluate Fuel Flow-to-Load data without report data.")
                Return Nothing
            End If

            'Get the data needed for evaluation, and check to make sure it is valid
            '------------------------------------------------------------------------------
            dpadFFTLData = FindFuelFlowToLoadData(mpMonPlan, uspUnitPipe, MID, baseSummary, dpaReportData)

            If dpadFFTLData Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0202", "Unable to evaluate Fuel Flow-to-Load data, error in correlating report data.")
                Return Nothing
            End If

            Dim calcStartTime As Date
            ' Hours up to the baseline's end hour belong to the baseline and are not rated. A
            ' baseline without an end hour starts rating at the first data hour.
            If baseSummary.EndDateHour_.HasValue AndAlso baseSummary.EndDateHour_.Value > dpadFFTLData.FirstItem.BeginDate Then
                calcStartTime = baseSummary.EndDateHour_.Value
            Else
                calcStartTime = dpadFFTLData.FirstItem.BeginDate
            End If
            ' The keys are rebuilt from msFuelSystem.FuelCode, the same property
            ' FindFuelFlowToLoadData used when it built them. A different fuel property here would
            ' miss every lookup.
            Dim dxFFTLSum As Nullable(Of FuelFlowToLoadDataSummary) = FuelFlowToLoadFromData(
                dpadFFTLData, mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, excludeCoFire, excludeRamping, excludeLowLoad, calcStartTime)

            If Not dxFFTLSum.HasValue Then
                RaiseMessage(SeverityLevel.Warning, "BQAM-0203", "Unable to evaluate Fuel Flow-to-Load data, error in calculating summary data.")
                Return Nothing
            End If

            'Get the error limit if we use error rates
            Dim uspLoadData As MonitoringLoadData = Nothing
            Dim dblErrLimit As Nullable(Of Decimal) = Nothing
            Dim uomUSPLoad As MaximumLoadUnitsOfMeasureCodeType

            ' The load units come from the monitor load record at the last hour of the data.
            uspLoadData = uspUnitPipe.FindMonitorLoad_(dpadFFTLData.FirstItem.EndDate)
            If uspLoadData IsNot Nothing AndAlso uspLoadData.MaximumLoadUnitsOfMeasureCode <> MaximumLoadUnitsOfMeasureCodeType.novalue Then
                uomUSPLoad = uspLoadData.MaximumLoadUnitsOfMeasureCode
                dblErrLimit = FuelFlowToLoadLimit(dxFFTLSum.Value.AverageUsedLoad, uomUSPLoad)
            End If

            ' This returns only when hours were used. With none, the limit is never read, because
            ' the result falls into the under-168 branch.
            If Not dblErrLimit.HasValue AndAlso dxFFTLSum.Value.HoursUsed > 0 Then
                RaiseMessage(SeverityLevel.Warning, "BQAM-0204", "Unable to determine Fuel Flow-to-Load error limit.")
                Return Nothing
            End If

            'Prepare the Test Summary
            '------------------------------------------------------------------------------
            Dim sumDataResult As New TestSummaryData
            sumDataResult.USPID = uspUnitPipe.ID_
            sumDataResult.TestTypeCode = TestTypeCodeType.FuelFlowToLoadRatio
            sumDataResult.MonitoringSystemID = msFuelSystem.MonitoringSystemID
            sumDataResult.FirstDateInQuarter_ = dpaReportData.FirstItem.BeginDate
            ' This is built after FirstDateInQuarter_ is assigned, and Year and Quarter are not
            ' set anywhere else in this function.
            sumDataResult.TestNumber = msFuelSystem.MonitoringSystemID & "-FFL" & msFuelSystem.FuelCode_.ToString & sumDataResult.Year & "Q" & sumDataResult.Quarter

            'Check whether we have 168 valid hours.
            '------------------------------------------------------------------------------
            If dxFFTLSum.Value.HoursUsed < 168 Then
                ' GetFFTLBaseline leaves EndDateHour_ empty when it has fewer than 168 hours, so a
                ' baseline without an end hour keeps the quarter pending.
                If Not baseSummary.EndDateHour_.HasValue Then
                    sumDataResult.TestResultCode = TestSummaryTestResultCodeType.Pending
                ElseIf dxFFTLSum.Value.HoursUsed + dxFFTLSum.Value.CoFireExclusionCount + dxFFTLSum.Value.RampingExclusionCount + _
                       dxFFTLSum.Value.LowLoadExclusionCount >= 168 Then
                    ' Excluded hours would have made up 168. Example: 150 used hours plus 20
                    ' ramping hours reach 170, so the quarter waits for more qualifying hours
                    ' rather than having no result.
                    sumDataResult.TestResultCode = TestSummaryTestResultCodeType.WaitingForAdditionalQualifiedHours
                Else
                    sumDataResult.TestResultCode = TestSummaryTestResultCodeType.NoTestResultAvailable
                End If
            Else
                'The state is 168 or more hours, so ensure we are within the error limit.
                '------------------------------------------------------------------------------
                If dxFFTLSum.Value.AverageDifference.GetValueOrDefault <= dblErrLimit.GetValueOrDefault Then
                    ' With 168 or more used hours AverageDifference has a value, and the limit
                    ' check above already returned when the limit was missing, so neither default
                    ' stands in for a missing value here.
                    sumDataResult.TestResultCode = TestSummaryTestResultCodeType.PassWithBaseline
                Else
                    sumDataResult.TestResultCode = TestSummaryTestResultCodeType.Failed
                End If
            End If
            sumDataResult.TestReasonCode = TestReasonCodeType.NoCodeApplies
            sumDataResult.TestComment = ""
            'Additional parameters for a QA test.
            sumDataResult.ComponentID = ""
            sumDataResult.SpanScaleCode = SpanScaleCodeType.NoCodeApplies
            sumDataResult.TestDescription = ""
            sumDataResult.BeginDate = ""
            sumDataResult.BeginHour = ""
            sumDataResult.BeginMinute = ""
            sumDataResult.EndDate = ""
            sumDataResult.EndHour = ""
            sumDataResult.EndMinute = ""
            sumDataResult.GracePeriodIndicator = IndicatorType.NoCodeApplies

            'Prepare the Test Data itself
            '------------------------------------------------------------------------------
            Dim tstdataFFTL As New FuelFlowToLoadTestData

            Select Case sumDataResult.TestResultCode
                Case TestSummaryTestResultCodeType.WaitingForAdditionalQualifiedHours, TestSummaryTestResultCodeType.NoTestResultAvailable
                    tstdataFFTL.TestBasisCode = TestBasisCodeType.FirstOperatingQuarterOnly
                    tstdataFFTL.AverageDifference_ = Nothing
                    tstdataFFTL.NumberOfHoursUsed_ = Nothing
                    ' Only a waiting result reports the exclusion counts. A no-result quarter
                    ' reports none.
                    If sumDataResult.TestResultCode = TestSummaryTestResultCodeType.WaitingForAdditionalQualifiedHours Then
                        If dxFFTLSum.Value.CoFireExclusionCount > 0 Then
                            tstdataFFTL.NumberOfHoursExcludedCofiring_ = dxFFTLSum.Value.CoFireExclusionCount
                        Else
                            tstdataFFTL.NumberOfHoursExcludedCofiring_ = Nothing
                        End If
                        If dxFFTLSum.Value.RampingExclusionCount > 0 Then
                            tstdataFFTL.NumberOfHoursExcludedRamping_ = dxFFTLSum.Value.RampingExclusionCount
                        Else
                            tstdataFFTL.NumberOfHoursExcludedRamping_ = Nothing
                        End If
                        If dxFFTLSum.Value.LowLoadExclusionCount > 0 Then
                            tstdataFFTL.NumberOfHoursExcludedLowRange_ = dxFFTLSum.Value.LowLoadExclusionCount
                        Else
                            tstdataFFTL.NumberOfHoursExcludedLowRange_ = Nothing
                        End If
                    Else
                        tstdataFFTL.NumberOfHoursExcludedCofiring_ = Nothing
                        tstdataFFTL.NumberOfHoursExcludedRamping_ = Nothing
                        tstdataFFTL.NumberOfHoursExcludedLowRange_ = Nothing
                    End If
                Case TestSummaryTestResultCodeType.Failed, TestSummaryTestResultCodeType.PassWithBaseline
                    ' The basis follows whether the baseline holds a gross heat rate value.
                    If baseData.BaselineGHR_.HasValue Then
                        tstdataFFTL.TestBasisCode = TestBasisCodeType.GrossHeatRateRatio
                    Else
                        tstdataFFTL.TestBasisCode = TestBasisCodeType.FuelFlowToLoad
                    End If
                    tstdataFFTL.AverageDifference_ = dxFFTLSum.Value.AverageDifference
                    tstdataFFTL.NumberOfHoursUsed_ = dxFFTLSum.Value.HoursUsed
                    If dxFFTLSum.Value.CoFireExclusionCount > 0 Then
                        tstdataFFTL.NumberOfHoursExcludedCofiring_ = dxFFTLSum.Value.CoFireExclusionCount
                    Else
                        tstdataFFTL.NumberOfHoursExcludedCofiring_ = Nothing
                    End If
                    If dxFFTLSum.Value.RampingExclusionCount > 0 Then
                        tstdataFFTL.NumberOfHoursExcludedRamping_ = dxFFTLSum.Value.RampingExclusionCount
                    Else
                        tstdataFFTL.NumberOfHoursExcludedRamping_ = Nothing
                    End If
                    If dxFFTLSum.Value.LowLoadExclusionCount > 0 Then
                        tstdataFFTL.NumberOfHoursExcludedLowRange_ = dxFFTLSum.Value.LowLoadExclusionCount
                    Else
                        tstdataFFTL.NumberOfHoursExcludedLowRange_ = Nothing
                    End If
            End Select

            ' A pending result carries no test data item.
            If sumDataResult.TestResultCode <> TestSummaryTestResultCodeType.Pending Then
                sumDataResult.Items.Add(tstdataFFTL)
            End If

            Return sumDataResult

        End Function

        ''' <summary>Prepares an internal dictionary with the data needed for calculation of Fuel Flow-to-Load ratio.</summary>
        ''' <param name="mpMonPlan">Current Monitoring Plan.</param>
        ''' <param name="uspUnitPipe">Unit/Pipe of interest.</param>
        ''' <param name="MID">Monitoring System used for Fuel Flow-to-Load.</param>
        ''' <param name="baseSummary">Passed TestSummaryData structure with baseline to check against.</param>
        ''' <param name="dpaReportData">Main set of Report data to select FFTL data from.</param>
        ''' <returns>DPADictionary with data needed to calculate the fuel flow-to-load ratio.</returns>
        ''' <remarks>BQA-1126: Added check to specifically exclude boiler/turbine op systems as flow systems. Added check for null report DPADictionary reference.
        ''' Exchanged invalidRecordDictionary argument for baseSummary check argument, as that is all this function used it for.
        ''' Also fixed cast of data to series DPAs. DPAs were loosely typed (0-based) instead of properly associated with
        ''' their MODC/Period key.
        ''' BQA-2263: Provide better error guidance and throw more warnings.</remarks>
        Private Function FindFuelFlowToLoadData(ByVal mpMonPlan As MonitoringPlan, ByVal uspUnitPipe As IUnitStackPipe, ByVal MID As String, _
                                                ByVal baseSummary As TestSummaryData, ByVal dpaReportData As DPADictionary) As DPADictionary
            'Validate arguments
            If mpMonPlan Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0205", "Unable to evaluate Fuel Flow-to-Load data without a monitoring plan.")
                Return Nothing
            ElseIf uspUnitPipe Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0264", "Unable to evaluate Fuel Flow-to-Load data without a unit/pipe.")
                Return Nothing
            End If

            'Check if the MonitoringSystem is a fuel system
            Dim msFuelSystem As MonitoringSystemData = uspUnitPipe.FindMonSystem_(MID)
            If msFuelSystem Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0206", "Unable to evaluate Fuel Flow-to-Load data without a monitoring system.")
                Return Nothing
            Else
                'Make sure this is a fuel flow system
                If Not (msFuelSystem.IsGasFlowSystem_ OrElse msFuelSystem.IsOilFlowSystem_) Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0207", "Attempting to evaluate Fuel Flow-to-Load data with a non-fuel '" & msFuelSystem.SystemTypeCode.ToString & "' monitoring system.")
                    Return Nothing
                End If
            End If

            'Check if the test was sent in
            If baseSummary Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0209", "Unable to evaluate Fuel Flow-to-Load data without baseline data.")
                Return Nothing
            End If
            If baseSummary.TestTypeCode <> TestTypeCodeType.FuelFlowmeterBaseline Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0210", "Attempting to evaluate Fuel Flow-to-Load data with non-baseline '" & FirstEnumName(baseSummary.TestTypeCode) & "' test.")
                Return Nothing
            End If
            If baseSummary.MonitoringSystemID <> msFuelSystem.MonitoringSystemID Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0211", "Attempting to evaluate Fuel Flow-to-Load data for monitoring system '" & _
                             msFuelSystem.MonitoringSystemID & "' with baseline data from another system '" & baseSummary.MonitoringSystemID & "'.")
                Return Nothing
            End If
            If baseSummary.Items.Count = 0 Then
                RaiseMessage(SeverityLevel.Error, "BQAM-0212", "No baseline data is provided in test '" & baseSummary.TestNumber & "' for monitoring system '" & baseSummary.MonitoringSystemID & "'.")
                Return Nothing
            End If
            If baseSummary.Items.Count > 1 Then
                RaiseMessage(SeverityLevel.Information, "BQAM-0213", "Baseline data provided in test '" & baseSummary.TestNumber & "' for monitoring system '" & _
                             baseSummary.MonitoringSystemID & "' has " & baseSummary.Items.Count & " baselines, only the first baseline will be used.")
            End If
            Dim baseData As FuelFlowToLoadBaselineData = TryCast(baseSummary.Items(0), FuelFlowToLoadBaselineData)
            If baseData Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "BQAM-0214", "Invalid type casting for baseline data in test '" & _
                             baseSummary.TestNumber & "' for monitoring system '" & baseSummary.MonitoringSystemID & "'.")
                Return Nothing
            End If

            'Check to ensure that we got a good DPADictionary
            If dpaReportData Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0215", "Unable to evaluate Fuel Flow-to-Load data without report data.")
                Return Nothing
            End If

            'Determine whether this is a Gross Heat Rate baseline
            '-------------------------------------------------------------------------------------------------
            Dim blnIsGrossHeatRate As Boolean = False

            Dim decFFTLRatio As Nullable(Of Decimal) = Nothing

            'Gather all the relevant data to calculate this from the report that was passed
            '-------------------------------------------------------------------------------------------------
            Dim dxDataAndKeys As New ReportDPAsAndLoadData

            If Not dxDataAndKeys.Setup(mpMonPlan, uspUnitPipe, MID, dpaReportData) Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0265", "Error in setting up report data.")
                Return Nothing
            End If

            ' The GHR units code, not whether BaselineGHR_ has a value, selects heat-rate mode. If
            ' the chosen ratio is Nothing, every hourly error is left empty.
            If baseData.GHRUnitsOfMeasureCode <> GHRUnitsOfMeasureCodeType.NoCodeApplies Then
                blnIsGrossHeatRate = True
                decFFTLRatio = baseData.BaselineGHR_
            Else
                blnIsGrossHeatRate = False
                decFFTLRatio = baseData.BaselineFuelFlowToLoadRatio_
            End If

            'Create a DPA for recording the values
            '-------------------------------------------------------------------------------------------------
            Dim dpaFFTLData As New DPADictionary
            ' Every output series copies the begin date, count and interval of the first report
            ' item, so their indexes line up with the key series built by Setup.
            Dim dpaReportGroup As IDPA = dpaReportData.FirstItem

            Dim calcFuelFlowDPA As New DPANumeric(Of TermiteDecimal)("Fuel Flow/Heat Values", _
                                         dpaReportGroup.BeginDate, _
                                         dpaReportGroup.Count, _
                                         dpaReportGroup.Interval, _
                                         AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowToLoadParamEnum.FlowValue))

            Dim calcMODCDPA As New DPANumeric(Of TermiteDecimal)("Flow/Heat MODCs", _
                                         dpaReportGroup.BeginDate, _
                                         dpaReportGroup.Count, _
                                         dpaReportGroup.Interval, _
                                         AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowToLoadParamEnum.FlowMODC))

            Dim calcLoadDPA As New DPANumeric(Of TermiteDecimal)("Load Values", _
                                         dpaReportGroup.BeginDate, _
                                         dpaReportGroup.Count, _
                                         dpaReportGroup.Interval, _
                                         AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowToLoadParamEnum.LoadValue))

            For intIndex As Integer = 0 To dpaReportGroup.Count - 1
                Dim decTotalFacility As New TermiteDecimal(0)
                Dim decCurMODC As TermiteDecimal
                Dim decLoad As New TermiteDecimal(0)
                Dim dblFuelTime As Decimal = 0

                ' The largest usage time among this fuel's keys decides whether the hour counts as
                ' operating.
                For Each strDataKey As String In dxDataAndKeys.sameFuelTimeKeys.GetValue(intIndex)
                    decCurMODC = dxDataAndKeys.FuelUsageTimeDPAs(strDataKey).GetValue_Decimal(intIndex)
                    If decCurMODC.GetValueOrDefault > dblFuelTime Then
                        dblFuelTime = decCurMODC.GetValueOrDefault
                    End If
                Next

                ' Hours with no usage time for this fuel get an empty flow and MODC and a load of
                ' 0. The summaries skip them because the MODC is empty.
                If dblFuelTime > 0 Then
                    Dim decHourMODC As TermiteDecimal = Nothing
                    ' The first present code is kept, even 0, and is then replaced only by a
                    ' larger positive code. Example: codes 0 then 3 give 3, and a lone 0 stays 0.
                    For Each strDataKey As String In dxDataAndKeys.sameMODCKeys.GetValue(intIndex)
                        decCurMODC = dxDataAndKeys.FuelMODCDPAs(strDataKey).GetValue_Decimal(intIndex)
                        If Not decHourMODC.HasValue Then
                            If decCurMODC.HasValue Then decHourMODC = decCurMODC.ValueOrZero
                        Else
                            If decCurMODC.HasValue AndAlso decCurMODC.GetValueOrDefault > 0 AndAlso decCurMODC.GetValueOrDefault > decHourMODC.GetValueOrDefault Then decHourMODC = decCurMODC.GetValueOrDefault
                        End If
                    Next

                    Dim lsRateKeys As IList(Of String)
                    If Not blnIsGrossHeatRate Then
                        lsRateKeys = dxDataAndKeys.sameFuelRateKeys.GetValue(intIndex)
                    Else
                        lsRateKeys = dxDataAndKeys.sameHeatRateKeys.GetValue(intIndex)
                    End If

                    For Each strDataKey As String In lsRateKeys
                        If Not blnIsGrossHeatRate Then
                            decCurMODC = dxDataAndKeys.FuelRateDPAs(strDataKey).GetValue_Decimal(intIndex)
                        Else
                            decCurMODC = dxDataAndKeys.HeatRateDPAs(strDataKey).GetValue_Decimal(intIndex)
                        End If
                        ' A missing value in any contributing series adds 0 to the hour's total.
                        decTotalFacility = decTotalFacility.GetValueOrDefault + decCurMODC.GetValueOrDefault
                    Next

                    Dim decCurLoad As TermiteDecimal = dxDataAndKeys.LoadDPA.GetValue_Decimal(intIndex)
                    decLoad = decCurLoad.GetValueOrDefault

                    calcMODCDPA.SetValue(intIndex, decHourMODC)
                    calcFuelFlowDPA.SetValue(intIndex, decTotalFacility)
                    calcLoadDPA.SetValue(intIndex, decLoad)
                Else
                    calcMODCDPA.SetValue(intIndex, New TermiteDecimal)
                    calcFuelFlowDPA.SetValue(intIndex, New TermiteDecimal)
                    ' Load is set to 0, not left empty, so the ramping and low-load checks still
                    ' see a value for the hour.
                    calcLoadDPA.SetValue(intIndex, New TermiteDecimal(0))
                End If
            Next

            Dim decErrDPA As New DPANumeric(Of TermiteDecimal)("Error Values", _
                                         dpaReportGroup.BeginDate, _
                                         dpaReportGroup.Count, _
                                         dpaReportGroup.Interval, _
                                         AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowToLoadParamEnum.FFTLError))
            Dim blnIsLowLoadDPA As New DPA(Of Boolean)("Low Load", _
                                         dpaReportGroup.BeginDate, _
                                         dpaReportGroup.Count, _
                                         dpaReportGroup.Interval, _
                                         AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowToLoadParamEnum.IsLowLoad))
            Dim blnIsCoFireDPA As New DPA(Of Boolean)("Cofire", _
                                         dpaReportGroup.BeginDate, _
                                         dpaReportGroup.Count, _
                                         dpaReportGroup.Interval, _
                                         AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowToLoadParamEnum.IsCoFire))
            Dim blnIsRampingDPA As New DPA(Of Boolean)("Ramping", _
                                         dpaReportGroup.BeginDate, _
                                         dpaReportGroup.Count, _
                                         dpaReportGroup.Interval, _
                                         AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowToLoadParamEnum.IsRamping))

            ' The error values need the filled flow and load series, so these calls must stay
            ' after the fill loop.
            CalculateErrorValues(calcFuelFlowDPA, calcLoadDPA, decErrDPA, decFFTLRatio, blnIsGrossHeatRate)
            CalculateLowLoad(calcLoadDPA, dxDataAndKeys, blnIsLowLoadDPA)
            CalculateRamping(calcLoadDPA, blnIsRampingDPA)
            CalculateCoFire(dxDataAndKeys, blnIsCoFireDPA)

            dpaFFTLData.Add(calcFuelFlowDPA.Key, calcFuelFlowDPA)
            dpaFFTLData.Add(calcMODCDPA.Key, calcMODCDPA)
            dpaFFTLData.Add(calcLoadDPA.Key, calcLoadDPA)
            dpaFFTLData.Add(decErrDPA.Key, decErrDPA)
            dpaFFTLData.Add(blnIsCoFireDPA.Key, blnIsCoFireDPA)
            dpaFFTLData.Add(blnIsLowLoadDPA.Key, blnIsLowLoadDPA)
            dpaFFTLData.Add(blnIsRampingDPA.Key, blnIsRampingDPA)
            Return dpaFFTLData
        End Function

        ''' <summary>Prepares an internal dictionary with the data needed for calculation of Fuel Flow Baseline from QA behavior.</summary>
        ''' <param name="mpMonPlan">Current Monitoring Plan.</param>
        ''' <param name="uspUnitPipe">Unit/Pipa of interest.</param>
        ''' <param name="MID">Monitoring System used for Fuel Flow-to-Load baseline.</param>
        ''' <param name="latestQATestTime">Sample Acquisition time of last completed QA test.</param>
        ''' <param name="report">Main set of Report data to select FFTL data from.</param>
        ''' <param name="history">Historic data to get the preceding data from.</param>
        ''' <returns>DPADictionary with data needed to calculate the fuel flow-to-load ratio.</returns>
        Private Function FindFuelFlowToLoadData(ByVal mpMonPlan As MonitoringPlan, _
                                                ByVal uspUnitPipe As IUnitStackPipe, _
                                                ByVal MID As String, _
                                                ByVal latestQATestTime As Date?, _
                                                ByVal report As DPADictionary, _
                                                ByVal history As HistoryData) As DPADictionary
            'Validate arguments
            If mpMonPlan Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0267", "Unable to evaluate Fuel Flow-to-Load data without a monitoring plan.")
                Return Nothing
            ElseIf uspUnitPipe Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0268", "Unable to evaluate Fuel Flow-to-Load data without a unit/pipe.")
                Return Nothing
            End If

            'Check if the MonitoringSystem is a fuel system
            Dim msFuelSystem As MonitoringSystemData = uspUnitPipe.FindMonSystem_(MID)
            If msFuelSystem Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0269", "Unable to evaluate Fuel Flow-to-Load data without a monitoring system.")
                Return Nothing
            Else
                'Make sure this is a fuel flow system
                If Not (msFuelSystem.IsGasFlowSystem_ OrElse msFuelSystem.IsOilFlowSystem_) Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0270", "Attempting to evaluate Fuel Flow-to-Load data with a non-fuel '" & msFuelSystem.SystemTypeCode.ToString & "' monitoring system.")
                    Return Nothing
                End If
            End If

            'Check if the test was sent in
            If Not latestQATestTime.HasValue Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0271", "Unable to evaluate Fuel Flow-to-Load data without fuel system testing time.")
                Return Nothing
            ElseIf report Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0299", "Unable to evaluate Fuel Flow-to-Load data without report data.")
                Return Nothing
            ElseIf history Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0300", "Unable to evaluate Fuel Flow-to-Load data without history data.")
                Return Nothing
            End If

            'Create the data dictionary for this
            Dim dpadOutput As New DPADictionary

            Dim dxDataKeys As New ReportDPAsAndLoadData

            If Not dxDataKeys.Setup(mpMonPlan, uspUnitPipe, MID, latestQATestTime.Value, history, report) Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0301", "Error in setting up history data.")
                Return Nothing
            End If

            'Set up the DPAs to hold our handling of the data
            Dim calcFuelFlowDPA As New DPANumeric(Of TermiteDecimal)("Fuel Flow Values", _
                                                  dxDataKeys.LoadDPA.BeginDate, _
                                                  dxDataKeys.LoadDPA.Count, _
                                                  dxDataKeys.LoadDPA.Interval, _
                                                  AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.FlowValue))
            Dim calcHeatRateDPA As New DPANumeric(Of TermiteDecimal)("Heat Rates", _
                                                  dxDataKeys.LoadDPA.BeginDate, _
                                                  dxDataKeys.LoadDPA.Count, _
                                                  dxDataKeys.LoadDPA.Interval, _
                                                  AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.HeatRateValue))
            calcHeatRateDPA.RoundingDigits = 1
            Dim calcMODCDPA As New DPANumeric(Of TermiteDecimal)("Flow MODCs", _
                                              dxDataKeys.LoadDPA.BeginDate, _
                                              dxDataKeys.LoadDPA.Count, _
                                              dxDataKeys.LoadDPA.Interval, _
                                              AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.FlowMODC))
            Dim calcLoadDPA As New DPANumeric(Of TermiteDecimal)("Loads", _
                                              dxDataKeys.LoadDPA.BeginDate, _
                                              dxDataKeys.LoadDPA.Count, _
                                              dxDataKeys.LoadDPA.Interval, _
                                              AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.LoadValue))

            'Insert all the values needed
            For intIndex As Integer = 0 To dxDataKeys.LoadDPA.Count - 1
                Dim decTotalFacility As New TermiteDecimal(0)
                Dim decTotalOS As New TermiteDecimal(0)
                Dim decCurMODC As TermiteDecimal
                Dim decLoad As New TermiteDecimal(0)
                Dim dblFuelTime As Decimal = 0

                'Find the largest fuel usage time during this hour
                For Each strDataKey As String In dxDataKeys.sameFuelTimeKeys.GetValue(intIndex)
                    decCurMODC = dxDataKeys.FuelUsageTimeDPAs(strDataKey).GetValue_Decimal(intIndex)
                    If decCurMODC.GetValueOrDefault > dblFuelTime Then
                        dblFuelTime = decCurMODC.GetValueOrDefault
                    End If
                Next

                'Add up data if we have time for it
                If dblFuelTime > 0 Then
                    Dim decHourMODC As TermiteDecimal = Nothing
                    For Each strDataKey As String In dxDataKeys.sameMODCKeys.GetValue(intIndex)
                        decCurMODC = dxDataKeys.FuelMODCDPAs(strDataKey).GetValue_Decimal(intIndex)
                        If Not decHourMODC.HasValue Then
                            If decCurMODC.HasValue Then decHourMODC = decCurMODC.ValueOrZero
                        Else
                            ' This follows the same rule as the ratio path: keep the first present
                            ' code, then only take larger positive codes.
                            If decCurMODC.HasValue AndAlso decCurMODC.GetValueOrDefault > 0 AndAlso decCurMODC.GetValueOrDefault > decHourMODC.GetValueOrDefault Then decHourMODC = decCurMODC.GetValueOrDefault
                        End If
                    Next

                    'Add up the fuel flows and Heat inputs
                    For Each strDataKey As String In dxDataKeys.sameFuelRateKeys.GetValue(intIndex)
                        decCurMODC = dxDataKeys.FuelRateDPAs(strDataKey).GetValue_Decimal(intIndex)
                        decTotalFacility = decTotalFacility.GetValueOrDefault + decCurMODC.GetValueOrDefault
                    Next

                    For Each strDataKey As String In dxDataKeys.sameHeatRateKeys.GetValue(intIndex)
                        decCurMODC = dxDataKeys.HeatRateDPAs(strDataKey).GetValue_Decimal(intIndex)
                        decTotalOS = decTotalOS.GetValueOrDefault + decCurMODC.GetValueOrDefault
                    Next

                    'Add up the load
                    Dim decCurLoad As TermiteDecimal = dxDataKeys.LoadDPA.GetValue_Decimal(intIndex)
                    decLoad = decCurLoad.GetValueOrDefault

                    'Assign all the values
                    calcMODCDPA.SetValue(intIndex, decHourMODC)
                    calcFuelFlowDPA.SetValue(intIndex, decTotalFacility)
                    calcHeatRateDPA.SetValue(intIndex, decTotalOS)
                    calcLoadDPA.SetValue(intIndex, decLoad)
                Else
                    'Assign default values
                    calcMODCDPA.SetValue(intIndex, New TermiteDecimal)
                    calcFuelFlowDPA.SetValue(intIndex, New TermiteDecimal)
                    calcHeatRateDPA.SetValue(intIndex, New TermiteDecimal)
                    ' Load is set to 0, not left empty, matching the ratio path, so the exclusion
                    ' checks see the same values in both.
                    calcLoadDPA.SetValue(intIndex, New TermiteDecimal(0))
                End If
            Next

            'Let's insert a rounding error on the heat rate so that it aligns with reports in the worksheet
            calcHeatRateDPA.RoundAllValues()

            Dim blnIsLowLoadDPA As New DPA(Of Boolean)("Low Load", _
                                                       dxDataKeys.LoadDPA.BeginDate, _
                                                       dxDataKeys.LoadDPA.Count, _
                                                       dxDataKeys.LoadDPA.Interval, _
                                                       AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.IsLowLoad))
            Dim blnIsCoFireDPA As New DPA(Of Boolean)("Cofire", _
                                                       dxDataKeys.LoadDPA.BeginDate, _
                                                       dxDataKeys.LoadDPA.Count, _
                                                       dxDataKeys.LoadDPA.Interval, _
                                                       AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.IsCoFire))
            Dim blnIsRampingDPA As New DPA(Of Boolean)("Ramping", _
                                                       dxDataKeys.LoadDPA.BeginDate, _
                                                       dxDataKeys.LoadDPA.Count, _
                                                       dxDataKeys.LoadDPA.Interval, _
                                                       AssembleFFTLDataKey(mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.IsRamping))

            'Evaluate for exclusions
            CalculateLowLoad(calcLoadDPA, dxDataKeys, blnIsLowLoadDPA)
            CalculateRamping(calcLoadDPA, blnIsRampingDPA)
            CalculateCoFire(dxDataKeys, blnIsCoFireDPA)

            'Add the DPAs to the main Dictionary
            dpadOutput.Add(calcFuelFlowDPA.Key, calcFuelFlowDPA)
            dpadOutput.Add(calcHeatRateDPA.Key, calcHeatRateDPA)
            dpadOutput.Add(calcMODCDPA.Key, calcMODCDPA)
            dpadOutput.Add(calcLoadDPA.Key, calcLoadDPA)
            dpadOutput.Add(blnIsCoFireDPA.Key, blnIsCoFireDPA)
            dpadOutput.Add(blnIsLowLoadDPA.Key, blnIsLowLoadDPA)
            dpadOutput.Add(blnIsRampingDPA.Key, blnIsRampingDPA)

            Return dpadOutput
        End Function

        ''' <summary>Determines the fuel flow baseline using QA test behavior.</summary>
        ''' <param name="mpMonPlan">Current MonitoringPlan.</param>
        ''' <param name="uspUnitPipe">USP to determine the baseline for.</param>
        ''' <param name="MID">Monitoring System used for Fuel Flow-to-Load baseline.</param>
        ''' <param name="latestAccuracyTest">Most recent fuel flow meter Accuracy TSD.</param>
        ''' <param name="latestPEITest">Most recent PEI TSD.</param>
        ''' <param name="dpaReportData">Main set of Report data to select FFTL data from.</param>
        ''' <param name="historicData">Historic data to get the preceeding data from.</param>
        ''' <param name="dpadFFTLData">Output DPA Dictionary with source data for the Fuel Flow Baseline.</param>
        ''' <param name="excludeCoFire">True (default) to ignore co-fire hours in the Fuel Flow-to-Load Ratio. Only object if this Fuel Flow-to-Load Ratio does not co-fire with this fuel.</param>
        ''' <param name="excludeRamping">True (default) to ignore ramping hours in the Fuel Flow-to-Load Ratio. Does not affect the analysis until the first ramp is over.</param>
        ''' <param name="excludeLowLoad">True (default if monitor result HostLoadRefLimits is defined) to ignore low-load hours in the Fuel Flow-to-Load Ratio.</param>
        ''' <param name="baselineType">Enumeration of types of baseline to create; options are Fuel Flow-to-Load Ratio or Gross Heat Rate.</param>
        ''' <param name="baselineFinishTime">Date/Time to finish the baseline off by.</param>
        ''' <param name="leaveUnfinished">False (default) to return a baseline even if the finish condition has not been satified. True to
        ''' allow testing of baselines that cannot be evaluated until more data is available -it still must occur before the finish time (if defined).</param>
        ''' <returns>TestSummaryData with the result of the baseline verification.</returns>
        ''' <remarks>BQA-2565: Now populating the Fuel Flow-to-Load Basis on a report. Also using a dummy PEI Test Number if a PEI is not available.</remarks>
        Public Function GetFFTLBaseline(ByVal mpMonPlan As MonitoringPlan, _
                                        ByVal uspUnitPipe As IUnitStackPipe, _
                                        ByVal MID As String, _
                                        ByVal latestAccuracyTest As TestSummaryData, _
                                        ByVal latestPEITest As TestSummaryData, _
                                        ByVal dpaReportData As DPADictionary, _
                                        ByVal historicData As HistoryData, _
                                        ByRef dpadFFTLData As DPADictionary, _
                                        Optional ByVal excludeCoFire As Boolean = True, _
                                        Optional ByVal excludeRamping As Boolean = True, _
                                        Optional ByVal excludeLowLoad As Boolean = True, _
                                        Optional ByVal baselineType As BaselineRatioType = BaselineRatioType.FuelFlowToLoad, _
                                        Optional ByVal baselineFinishTime As Date = Nothing, _
                                        Optional ByVal leaveUnfinished As Boolean = False) As TestSummaryData

            If mpMonPlan Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0302", "Unable to evaluate Fuel Flow-to-Load data without a monitoring plan.")
                Return Nothing
            ElseIf uspUnitPipe Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0303", "Unable to evaluate Fuel Flow-to-Load data without unit/pipe data.")
                Return Nothing
            End If

            'Check if the MonitoringSystem is a fuel system
            Dim msFuelSystem As MonitoringSystemData = uspUnitPipe.FindMonSystem_(MID)
            If msFuelSystem Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0304", "Unable to evaluate Fuel Flow-to-Load data without a monitoring system.")
                Return Nothing
            Else
                'Make sure this is a fuel flow system
                If Not (msFuelSystem.IsGasFlowSystem_ OrElse msFuelSystem.IsOilFlowSystem_) Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0305", "Attempting to evaluate Fuel Flow-to-Load data with a non-fuel '" & msFuelSystem.SystemTypeCode.ToString & "' monitoring system.")
                    Return Nothing
                End If
            End If

            'Get the earliest possible date that the baseline can occur on
            '----------------------------------------------------------------------------------------
            'Check if we got the latest QA test to qualify with
            If latestAccuracyTest Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0306", "Unable to evaluate Fuel Flow-to-Load data without flow meter QA data.")
                Return Nothing
            ElseIf latestAccuracyTest.TestTypeCode <> TestTypeCodeType.FuelFlowmeterAccuracy And latestAccuracyTest.TestTypeCode <> TestTypeCodeType.FuelFlowmeteronCenterlinePEIAccuracy Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0307", "Attempting to evaluate Fuel Flow-to-Load data with a non-flowmeter '" & FirstEnumName(latestAccuracyTest.TestTypeCode) & "' QA test.")
                Return Nothing
            End If

            'Check that the accuracy test is actually a component
            Dim blnFoundInMS As Boolean = False

            ' The loop does not stop at the first match. Any matching component sets the flag.
            For Each msCompData As MonitoringSystemComponentData In msFuelSystem.MonitoringSystemComponentData
                If msCompData.ComponentID = latestAccuracyTest.ComponentID Then
                    blnFoundInMS = True
                End If
            Next

            If Not blnFoundInMS Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0308", "Unable to evaluate Fuel Flow-to-Load data, the QA test '" & latestAccuracyTest.TestNumber & "' is not a defined component for system '" & msFuelSystem.MonitoringSystemID & ".'")
                Return Nothing
            End If

            If Not latestAccuracyTest.EndDateTime_.HasValue Then
                RaiseMessage(SeverityLevel.Warning, "BQAM-0309", "Unable to evaluate Fuel Flow-to-Load data, the QA test '" & latestAccuracyTest.TestNumber & "' does not have a completion time.")
                Return Nothing
            End If

            ' The search starts at the latest of the accuracy test end, a reinstallation time and
            ' the component start, rounded up to a whole hour.
            Dim currentSearchStart As Date = GetEarliestPossibleDateOfBaseline(latestAccuracyTest, msFuelSystem)

            If dpaReportData Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0319", "Unable to evaluate Fuel Flow-to-Load data without report data.")
                Return Nothing
            End If

            'Get the report dates and make sure we should be in this reporting quarter
            Dim blnPeiApplies As Boolean = False
            ' This holds the report's last hour. The components active at that hour decide whether
            ' PEI data is required.
            Dim dteReportStart As Date = dpaReportData.FirstItem.EndDate

            'Get the latest possible start for the baseline if PEI QA data is available
            For Each curCompData As MonitoringSystemComponentData In msFuelSystem.MonitoringSystemComponentData
                If curCompData.BeginDateHour_ <= dteReportStart AndAlso curCompData.EndDateHour_ >= dteReportStart Then
                    For Each compData As ComponentData In uspUnitPipe.ComponentData
                        If compData.ComponentID = curCompData.ComponentID Then
                            ' PEI data is required if any component active at that hour uses PEI,
                            ' ADAHS or DAHS acquisition.
                            If compData.SampleAcquisitionMethodCode = AcquisitionMethodCodeType.PEI OrElse compData.SampleAcquisitionMethodCode = AcquisitionMethodCodeType.AutomatedDataAcquisitionandHandlingSystem _
                                    OrElse compData.SampleAcquisitionMethodCode = AcquisitionMethodCodeType.DAHS Then
                                blnPeiApplies = True
                            End If
                        End If
                    Next
                End If
            Next

            'Check if PEI test data is needed, and get the earliest start time allowable if needed
            If blnPeiApplies Then
                If latestPEITest Is Nothing Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0315", "Unable to evaluate Fuel Flow-to-Load data without PEI QA data.")
                    Return Nothing
                ElseIf latestPEITest.TestTypeCode <> TestTypeCodeType.PeiMatsTest Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0316", "Attempting to evaluate Fuel Flow-to-Load data with a non PEI '" & FirstEnumName(latestPEITest.TestTypeCode) & "' test.")
                    Return Nothing
                Else
                    Dim blnPeiFoundInMS As Boolean = False

                    For Each msCompData As MonitoringSystemComponentData In msFuelSystem.MonitoringSystemComponentData
                        If msCompData.ComponentID = latestPEITest.ComponentID Then
                            blnPeiFoundInMS = True
                        End If
                    Next
                    If Not blnPeiFoundInMS Then
                        RaiseMessage(SeverityLevel.Severe, "BQAM-0317", "Unable to evaluate Fuel Flow-to-Load data, the PEI test '" & latestPEITest.TestNumber & "' is not a defined component for system '" & msFuelSystem.MonitoringSystemID & "'.")
                        Return Nothing
                    End If
                    If Not latestPEITest.EndDateTime_.HasValue Then
                        RaiseMessage(SeverityLevel.Warning, "BQAM-0318", "Unable to evaluate Fuel Flow-to-Load data, the PEI test '" & latestPEITest.TestNumber & "' does not have a compeletion time.")
                        Return Nothing
                    Else
                        ' The PEI end is not rounded here. Setup later starts from the first whole
                        ' hour after it.
                        If latestPEITest.EndDateTime_.Value > currentSearchStart Then currentSearchStart = latestPEITest.EndDateTime_.Value
                    End If
                End If
            End If

            If historicData Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0320", "Unable to evaluate Fuel Flow-to-Load data without history data.")
                Return Nothing
            End If

            'Gather the historic and report data necessary to verify this baseline
            '----------------------------------------------------------------------------------------
            dpadFFTLData = FindFuelFlowToLoadData(mpMonPlan, uspUnitPipe, MID, currentSearchStart, dpaReportData, historicData)

            If dpadFFTLData Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0321", "Unable to evaluate Fuel Flow-to-Load data, error in collecting report/history data.")
                Return Nothing
            End If

            'Create the summary data for the fuel flow baseline
            '----------------------------------------------------------------------------------------
            Dim dteNullBaselineTime As Nullable(Of Date)

            ' An unset optional Date compares equal to Nothing in Visual Basic, so it means there
            ' is no finish time.
            If baselineFinishTime = Nothing Then
                dteNullBaselineTime = Nothing
            Else
                dteNullBaselineTime = baselineFinishTime
            End If

            Dim dxFFTLSum As Nullable(Of FuelFlowBaselineDataSummary) = FuelFlowBaselineFromData(dpadFFTLData, mpMonPlan.ORISCode_, uspUnitPipe.ID_, msFuelSystem.FuelCode, excludeCoFire, excludeRamping, _
                                                                                                 excludeLowLoad, baselineType, dteNullBaselineTime)
            If Not dxFFTLSum.HasValue Then
                RaiseMessage(SeverityLevel.Warning, "BQAM-0322", "Unable to evaluate Fuel Flow-to-Load data, error in calculating summary data.")
                Return Nothing
            End If

            'Prepare the Test Summary
            '----------------------------------------------------------------------------------
            Dim sumDataResult As New TestSummaryData
            sumDataResult.USPID = uspUnitPipe.ID_
            sumDataResult.TestTypeCode = TestTypeCodeType.FuelFlowmeterBaseline
            sumDataResult.MonitoringSystemID = msFuelSystem.MonitoringSystemID
            ' The number ends with the two-digit year, month and day of the search start.
            sumDataResult.TestNumber = msFuelSystem.MonitoringSystemID & "-FFB" & msFuelSystem.FuelCode_.ToString & Format(currentSearchStart.Year Mod 100, "00") & Format(currentSearchStart.Month, "00") & Format(currentSearchStart.Day, "00")

            sumDataResult.BeginDateHour_ = dpadFFTLData.FirstItem.BeginDate
            ' Only a baseline with 168 hours gets an end hour. GetFFTLEvaluation treats a missing
            ' end hour as pending.
            If dxFFTLSum.Value.HoursUsed >= 168 Then
                sumDataResult.EndDateHour_ = dxFFTLSum.Value.EndDateHour
            Else
                'If we are going to leave an unfinished baseline (and thus not a valid one), don't put an end date, otherwise we are able to apply datelimits
                'when checking if proper baselines exist
                sumDataResult.EndDateHour_ = Nothing
            End If

            sumDataResult.ComponentID = ""
            sumDataResult.SpanScaleCode = SpanScaleCodeType.NoCodeApplies
            sumDataResult.TestReasonCode = TestReasonCodeType.NoCodeApplies
            sumDataResult.TestDescription = ""
            sumDataResult.TestResultCode = TestSummaryTestResultCodeType.NoCodeApplies
            sumDataResult.GracePeriodIndicator = IndicatorType.NoCodeApplies
            sumDataResult.Year = ""
            sumDataResult.Quarter = ""
            sumDataResult.TestComment = ""

            'Prepare the Test Data itself
            '-----------------------------------------------------------------------------------------
            Dim tstdataFFTL As New FuelFlowToLoadBaselineData

            tstdataFFTL.AccuracyTestNumber = latestAccuracyTest.TestNumber

            If Not latestPEITest Is Nothing Then
                tstdataFFTL.PEITestNumber = latestPEITest.TestNumber
            Else
                tstdataFFTL.PEITestNumber = ""
            End If

            'If we have 168 hours set the data, otherwise leave the baseline values empty
            '-----------------------------------------------------------------------------------------
            If dxFFTLSum.Value.HoursUsed >= 168 Then
                Dim uomUSPLoad As MaximumLoadUnitsOfMeasureCodeType = MaximumLoadUnitsOfMeasureCodeType.novalue
                Dim uspLoadData As MonitoringLoadData = Nothing

                'Get the load units of measure for this unit/pipe
                uspLoadData = uspUnitPipe.FindMonitorLoad_(dpadFFTLData.FirstItem.EndDate)
                ' The load units come from the monitor load record at the last hour of the data.
                ' If none is found, novalue stops the baseline below.
                If uspLoadData IsNot Nothing AndAlso uspLoadData.MaximumLoadUnitsOfMeasureCode <> MaximumLoadUnitsOfMeasureCodeType.novalue Then uomUSPLoad = uspLoadData.MaximumLoadUnitsOfMeasureCode

                tstdataFFTL.AverageLoad_ = dxFFTLSum.Value.AverageLoad

                Select Case baselineType
                    Case BaselineRatioType.FuelFlowToLoad
                        tstdataFFTL.AverageFuelFlowRate_ = dxFFTLSum.Value.AverageFuelFlow

                        'Baseline FFTL Ratio = average fuel flow rate / average load - zero load is unaacceptable
                        If tstdataFFTL.AverageLoad_.GetValueOrDefault <> 0 Then
                            ' Example: an average flow of 1000 over an average load of 500 gives
                            ' 2.
                            tstdataFFTL.BaselineFuelFlowToLoadRatio_ = tstdataFFTL.AverageFuelFlowRate_.GetValueOrDefault / tstdataFFTL.AverageLoad_.GetValueOrDefault
                        Else
                            tstdataFFTL.BaselineFuelFlowToLoadRatio_ = Nothing
                        End If

                        Select Case uomUSPLoad
                            Case MaximumLoadUnitsOfMeasureCodeType.MW
                                Select Case msFuelSystem.SystemTypeCode
                                    Case SystemTypeCodeType.GAS
                                        tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item1
                                    Case SystemTypeCodeType.OILM
                                        tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item2
                                    Case SystemTypeCodeType.OILV
                                        ' Under Acid Rain a volumetric oil system takes the mass
                                        ' oil system's units.
                                        If mpMonPlan.ReportsAcidRainProgram_ Then
                                            tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item2
                                        Else
                                            tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item3
                                        End If
                                    Case Else
                                        RaiseMessage(SeverityLevel.Warning, "BQAM-0323", "Invalid system used in determining fuel flow-to-load baseline, system '" _
                                        & msFuelSystem.MonitoringSystemID & "' is a '" & msFuelSystem.SystemTypeCode.ToString & "' system, and not a fuel system.")
                                        Return Nothing
                                End Select
                            Case MaximumLoadUnitsOfMeasureCodeType.KLBHR
                                Select Case msFuelSystem.SystemTypeCode
                                    Case SystemTypeCodeType.GAS
                                        tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item4
                                    Case SystemTypeCodeType.OILM
                                        tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item5
                                    Case SystemTypeCodeType.OILV
                                        If mpMonPlan.ReportsAcidRainProgram_ Then
                                            tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item5
                                        Else
                                            tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item6
                                        End If
                                    Case Else
                                        RaiseMessage(SeverityLevel.Warning, "BQAM-0324", "Invalid system used in determining fuel flow-to-load baseline, system '" _
                                        & msFuelSystem.MonitoringSystemID & "' is a '" & msFuelSystem.SystemTypeCode.ToString & "' system, and not a fuel system.")
                                        Return Nothing
                                End Select
                            Case MaximumLoadUnitsOfMeasureCodeType.MMBTUHR
                                Select Case msFuelSystem.SystemTypeCode
                                    Case SystemTypeCodeType.GAS
                                        tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item7
                                    Case SystemTypeCodeType.OILM
                                        tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item8
                                    Case SystemTypeCodeType.OILV
                                        If mpMonPlan.ReportsAcidRainProgram_ Then
                                            tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item8
                                        Else
                                            tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item9
                                        End If
                                    Case Else
                                        RaiseMessage(SeverityLevel.Warning, "BQAM-0325", "Invalid system used in determining fuel flow-to-load baseline, system '" _
                                        & msFuelSystem.MonitoringSystemID & "' is a '" & msFuelSystem.SystemTypeCode.ToString & "' system, and not a fuel system.")
                                        Return Nothing
                                End Select
                            Case MaximumLoadUnitsOfMeasureCodeType.novalue
                                RaiseMessage(SeverityLevel.Warning, "BQAM-0326", "Unable to determine load units of measurement for USP '" & uspUnitPipe.ID_ & "'.")
                                Return Nothing
                        End Select

                        tstdataFFTL.AverageHourlyHeatInputRate_ = Nothing
                        tstdataFFTL.BaselineGHR_ = Nothing
                        tstdataFFTL.GHRUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.NoCodeApplies
                    Case BaselineRatioType.GrossHeatRateRatio
                        tstdataFFTL.AverageHourlyHeatInputRate_ = dxFFTLSum.Value.AverageHeatRate

                        'The baseline gross heat rate ratio = 1000 * average heat rate / average load - zero load is unacceptable
                        If tstdataFFTL.AverageLoad_.GetValueOrDefault <> 0 Then
                            ' Example: an average heat input of 50 and an average load of 5 give
                            ' 10000.
                            tstdataFFTL.BaselineGHR_ = tstdataFFTL.AverageHourlyHeatInputRate_.GetValueOrDefault * 1000 / tstdataFFTL.AverageLoad_.GetValueOrDefault
                        Else
                            tstdataFFTL.BaselineGHR_ = Nothing
                        End If

                        Select Case uomUSPLoad
                            Case MaximumLoadUnitsOfMeasureCodeType.MW
                                tstdataFFTL.GHRUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.BTUKWH
                            Case MaximumLoadUnitsOfMeasureCodeType.KLBHR
                                tstdataFFTL.GHRUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.BTULB
                            Case MaximumLoadUnitsOfMeasureCodeType.MMBTUHR
                                tstdataFFTL.GHRUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.BTUKBTU
                            Case Else
                                RaiseMessage(SeverityLevel.Warning, "BQAM-0327", "Unable to determine load units of measurement for USP '" & uspUnitPipe.ID_ & "'.")
                                Return Nothing
                        End Select

                        tstdataFFTL.AverageFuelFlowRate_ = Nothing
                        tstdataFFTL.BaselineFuelFlowToLoadRatio_ = Nothing
                        tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NoCodeApplies
                End Select

                If dxFFTLSum.Value.CoFireExclusionCount > 0 Then
                    tstdataFFTL.NumberOfHoursExcludedCofiring_ = dxFFTLSum.Value.CoFireExclusionCount
                Else
                    tstdataFFTL.NumberOfHoursExcludedCofiring_ = Nothing
                End If
                If dxFFTLSum.Value.RampingExclusionCount > 0 Then
                    tstdataFFTL.NumberOfHoursExcludedRamping_ = dxFFTLSum.Value.RampingExclusionCount
                Else
                    tstdataFFTL.NumberOfHoursExcludedRamping_ = Nothing
                End If
                If dxFFTLSum.Value.LowLoadExclusionCount > 0 Then
                    tstdataFFTL.NumberOfHoursExcludedLowRange_ = dxFFTLSum.Value.LowLoadExclusionCount
                Else
                    tstdataFFTL.NumberOfHoursExcludedLowRange_ = Nothing
                End If
            Else
                ' An unfinished baseline keeps only its exclusion counts. Every baseline value is
                ' empty.
                tstdataFFTL.AverageFuelFlowRate_ = Nothing
                tstdataFFTL.AverageLoad_ = Nothing
                tstdataFFTL.BaselineFuelFlowToLoadRatio_ = Nothing
                tstdataFFTL.FuelFlowToLoadUOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.NoCodeApplies
                tstdataFFTL.AverageHourlyHeatInputRate_ = Nothing
                tstdataFFTL.BaselineGHR_ = Nothing
                tstdataFFTL.GHRUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.NoCodeApplies

                If dxFFTLSum.Value.CoFireExclusionCount > 0 Then
                    tstdataFFTL.NumberOfHoursExcludedCofiring_ = dxFFTLSum.Value.CoFireExclusionCount
                Else
                    tstdataFFTL.NumberOfHoursExcludedCofiring_ = Nothing
                End If
                If dxFFTLSum.Value.LowLoadExclusionCount > 0 Then
                    tstdataFFTL.NumberOfHoursExcludedLowRange_ = dxFFTLSum.Value.LowLoadExclusionCount
                Else
                    tstdataFFTL.NumberOfHoursExcludedLowRange_ = Nothing
                End If
                If dxFFTLSum.Value.RampingExclusionCount > 0 Then
                    tstdataFFTL.NumberOfHoursExcludedRamping_ = dxFFTLSum.Value.RampingExclusionCount
                Else
                    tstdataFFTL.NumberOfHoursExcludedRamping_ = Nothing
                End If
            End If

            sumDataResult.Items.Add(tstdataFFTL)
            Return sumDataResult
        End Function

        ''' <summary>Gets the earliest time at which a baseline can start.</summary>
        ''' <param name="latestAccuracyTest">Last test used to start this baseline.</param>
        ''' <param name="msFuelSystem">Fuel System to evaluate.</param>
        ''' <returns>A start time for searching for the next baseline.</returns>
        Private Function GetEarliestPossibleDateOfBaseline(ByVal latestAccuracyTest As TestSummaryData, _
                                                           ByVal msFuelSystem As MonitoringSystemData) As Date
            Dim dteTestEnd As Date = latestAccuracyTest.EndDateTime_.Value
            Dim dteReinstallTime As Nullable(Of Date) = Nothing

            dteReinstallTime = GetReinstallationTime(latestAccuracyTest)

            If dteReinstallTime.HasValue AndAlso dteReinstallTime.Value > dteTestEnd Then dteTestEnd = dteReinstallTime.Value

            'Get the earliest past the accuracy test that is associated with the flow meter of interest
            'If, for some reason, we do not have a component-event match (which may be needed to allow for
            '90-day grace periods), we just take the next event or so
            '------------------------------------------------------------------------------------------------
            Dim dteCompStart As Nullable(Of Date) = Nothing

            For Each curCompData As MonitoringSystemComponentData In msFuelSystem.MonitoringSystemComponentData
                ' Only records of the tested component that are still open at or after the test
                ' end count, and the earliest begin among them is taken.
                If curCompData.ComponentID = latestAccuracyTest.ComponentID AndAlso curCompData.EndDateHour_ >= dteTestEnd Then
                    If Not dteCompStart.HasValue OrElse curCompData.BeginDateHour_() < dteCompStart Then
                        dteCompStart = curCompData.BeginDateHour_()
                    End If
                End If
            Next

            Dim dteBaseEarlyTime As Date = dteTestEnd

            ' An unfound start defaults to Date.MinValue and never wins. A component start is used
            ' only when it is later than the test end.
            If dteCompStart.GetValueOrDefault > dteTestEnd Then dteBaseEarlyTime = dteCompStart.GetValueOrDefault

            'Find the first integer hour for the calculation of the baseline
            '----------------------------------------------------------------------------------------------------
            If dteBaseEarlyTime.Minute <> 0 Then
                ' A time with minutes moves to the next whole hour, for example 10:30 to 11:00. A
                ' time already on the hour is kept.
                dteBaseEarlyTime = CalendarRoutines.CurrentIntegralTime(dteBaseEarlyTime, 3600, False)
                dteBaseEarlyTime = dteBaseEarlyTime.AddHours(1)
            End If

            Return dteBaseEarlyTime
        End Function

        ''' <summary>Returns reinstallation time of a flowmeter.</summary>
        ''' <param name="latestAccuracyTest">Flowmeter accuracy test to analyze.</param>
        ''' <returns>A Nullable Date with a reinstallation Date time.</returns>
        ''' <remarks>BQA-2590: Validate that both date and fractional hour are defined, then combine them.</remarks>
        Private Function GetReinstallationTime(ByVal latestAccuracyTest As TestSummaryData) As Nullable(Of Date)
            ' Only plain accuracy tests carry reinstallation data. Centerline PEI accuracy tests
            ' return Nothing, so the test end stands.
            If latestAccuracyTest.TestTypeCode = TestTypeCodeType.FuelFlowmeterAccuracy Then
                Dim fsAccData As FuelFlowmeterAccuracyData = Nothing

                If latestAccuracyTest.Items.Count = 0 Then
                    RaiseMessage(SeverityLevel.Warning, "BQAM-0310", "No fuel meter accuracy test data is provided in test '" & latestAccuracyTest.TestNumber & "'.")
                    Return Nothing
                ElseIf latestAccuracyTest.Items.Count > 1 Then
                    RaiseMessage(SeverityLevel.Information, "BQAM-0311", "Fuel Meter accuracy test '" & latestAccuracyTest.TestNumber & "' has " & latestAccuracyTest.Items.Count & " entries, only the first entry will be used.")
                End If

                fsAccData = TryCast(latestAccuracyTest.Items(0), FuelFlowmeterAccuracyData)
                If fsAccData Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BQAM-0312", "Invalid type casting for flow meter accuracy test data in test '" & _
                                 latestAccuracyTest.TestNumber & "'.")
                    Return Nothing
                End If

                ' Exactly one of the date and hour being filled is an error. Both empty means
                ' there was no reinstallation.
                If String.IsNullOrEmpty(fsAccData.ReinstallationDate) Xor String.IsNullOrEmpty(fsAccData.ReinstallationHour) Then
                    RaiseMessage(SeverityLevel.Error, "BQAM-1313", "Cannot determine reinstallation time for fuel meter accuracy test '" & latestAccuracyTest.TestNumber & "'.")
                    Return Nothing
                ElseIf Not String.IsNullOrEmpty(fsAccData.ReinstallationDate) Then
                    Dim dteReinstallDate As Date = Nothing
                    Dim intReinstallHour As Integer = Nothing

                    If Date.TryParse(fsAccData.ReinstallationDate, dteReinstallDate) AndAlso Integer.TryParse(fsAccData.ReinstallationHour, intReinstallHour) Then
                        ' The hour is added to the parsed date, so an hour of 14 gives 14:00 that
                        ' day. Date.TryParse uses the current culture.
                        Return dteReinstallDate.AddHours(intReinstallHour)
                    Else
                        RaiseMessage(SeverityLevel.Error, "BQAM-0314", "Error in parsing reinstallation time for fuel meter accuracy test '" & _
                                     latestAccuracyTest.TestNumber & "'.")
                        ' On any error Nothing is returned, and the caller falls back on the test
                        ' end.
                        Return Nothing
                    End If
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>Provides a Fuel Flow-to-Load analysis using the report data in an Ascending DPADictionary.</summary>
        ''' <param name="dataDictionary">DPA Ascending Dictionary holding the needed data.</param>
        ''' <param name="oris">The ORIS code.</param>
        ''' <param name="uspID">The USPID to summarize the Fuel Flow-to-Load data for.</param>
        ''' <param name="systemFuel">The fuel system of interest.</param>
        ''' <param name="excludeCoFire">True to ignore co-fire hours in the Fuel Flow-to-Load Ratio. Only object if this Fuel Flow-to-Load Ratio does not co-fire with this fuel.</param>
        ''' <param name="excludeRamping">True to ignore hours in Ramping periods in the Fuel Flow-to-Load Ratio.</param>
        ''' <param name="excludeLowLoad">True to ignore low-load hours in the Fuel Flow-to-Load Ratio</param>
        ''' <param name="startTime">Start of the effective date to start reporting average difference.</param>
        ''' <returns>FuelFlowToLoadDataSummary nullable with data extracted from the Dictionary.</returns>
        ''' <remarks>BRS 1.9 Rev 1, CD-1, CR-27; BRS 1.4.4.1.3.5</remarks>
        Public Function FuelFlowToLoadFromData(ByVal dataDictionary As DPADictionary, ByVal oris As Integer, ByVal uspID As String, _
                                               ByVal systemFuel As SystemFuelCodeType, _
                                               ByVal excludeCoFire As Boolean, _
                                               ByVal excludeRamping As Boolean, _
                                               ByVal excludeLowLoad As Boolean, _
                                               ByVal startTime As Date) As Nullable(Of FuelFlowToLoadDataSummary)
            If dataDictionary Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0216", "Data dictionary is not supplied to evaluate Fuel Flow-to-Load summary.")
                Return Nothing
            End If

            Dim strErrKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.FFTLError)
            Dim strLoadKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.LoadValue)
            Dim strMODCKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.FlowMODC)
            Dim strCoFireKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.IsCoFire)
            Dim strRampKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.IsRamping)
            Dim strLowLoadKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.IsLowLoad)

            If Not (dataDictionary.ContainsKey(strErrKey) AndAlso dataDictionary.ContainsKey(strLoadKey) AndAlso _
                    dataDictionary.ContainsKey(strMODCKey) AndAlso dataDictionary.ContainsKey(strCoFireKey) AndAlso _
                    dataDictionary.ContainsKey(strRampKey) AndAlso dataDictionary.ContainsKey(strLowLoadKey)) Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0217", "Key not found in supplied data to evaluate Fuel Flow-to-Load summary for ORIS " & _
                                                    oris & ", USPID '" & uspID & _
                                                    "', Fuel '" & systemFuel.ToString & "'.")
                Return Nothing
            End If

            'Make sure we are working with a NumericSeriesDPA
            Dim dxDPAFuelError As DPANumeric(Of TermiteDecimal) = TryCast(dataDictionary.Item(strErrKey), DPANumeric(Of TermiteDecimal))
            Dim dxDPALoadData As DPANumeric(Of TermiteDecimal) = TryCast(dataDictionary.Item(strLoadKey), DPANumeric(Of TermiteDecimal))
            Dim dxDPAMODC As DPANumeric(Of TermiteDecimal) = TryCast(dataDictionary.Item(strMODCKey), DPANumeric(Of TermiteDecimal))
            Dim dxDPACoFire As DPA(Of Boolean) = TryCast(dataDictionary.Item(strCoFireKey), DPA(Of Boolean))
            Dim dxDPARamping As DPA(Of Boolean) = TryCast(dataDictionary.Item(strRampKey), DPA(Of Boolean))
            Dim dxDPALowLoad As DPA(Of Boolean) = TryCast(dataDictionary.Item(strLowLoadKey), DPA(Of Boolean))

            If dxDPAFuelError Is Nothing OrElse dxDPALoadData Is Nothing OrElse dxDPAMODC Is Nothing OrElse _
               dxDPACoFire Is Nothing OrElse dxDPARamping Is Nothing OrElse dxDPALowLoad Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0218", "Error in typecasting data supplied to evaluate Fuel Flow-to-Load summary data for ORIS " & _
                                                    oris & ", USPID '" & uspID & _
                                                    "', Fuel '" & systemFuel.ToString & "'.")
                Return Nothing
            End If

            'Start assembling data for output.
            Dim couCoFireCount As Integer = 0
            Dim couRampCount As Integer = 0
            Dim couLowLoadCount As Integer = 0
            Dim couNumberofValues As Integer = 0
            Dim dblDiffSum As Decimal = 0
            Dim dblLoadSum As Decimal = 0

            Dim intStartIndex As Integer
            ' A start before the data evaluates every hour. A start after the last hour leaves the
            ' loop empty, so all counts stay 0 and both averages are Nothing.
            If startTime < dataDictionary.FirstItem.BeginDate Then
                intStartIndex = 0
            ElseIf startTime > dataDictionary.FirstItem.EndDate Then
                intStartIndex = dataDictionary.FirstItem.Count
            Else
                intStartIndex = dataDictionary.FirstItem.IndexForTimestamp(startTime)
            End If

            For intCount As Integer = intStartIndex To dataDictionary.FirstItem.Count - 1
                If dxDPAMODC.GetValue(intCount).HasValue Then
                    ' Only hours whose MODC value is exactly 0 feed the ratio. An hour with any
                    ' other code is skipped and enters no exclusion tally.
                    If dxDPAMODC.GetValue(intCount).GetValueOrDefault = 0 Then
                        ' Exclusions are tested in a fixed order, so an hour that is both co-fire
                        ' and ramping is tallied only as co-fire, and the three counts never
                        ' overlap.
                        If excludeCoFire AndAlso dxDPACoFire.GetValue(intCount) Then
                            couCoFireCount += 1
                        ElseIf excludeRamping AndAlso dxDPARamping.GetValue(intCount) Then
                            couRampCount += 1
                        ElseIf (excludeLowLoad AndAlso dxDPALowLoad.GetValue(intCount)) OrElse dxDPALoadData.GetValue(intCount).GetValueOrDefault = 0 Then
                            couLowLoadCount += 1
                        ElseIf dxDPAFuelError.GetValue(intCount).HasValue Then
                            couNumberofValues += 1
                            dblDiffSum += dxDPAFuelError.GetValue(intCount).GetValueOrDefault
                            dblLoadSum += dxDPALoadData.GetValue(intCount).GetValueOrDefault
                        End If
                    End If
                End If
            Next

            'Save the output, if we have data.
            Dim dxOutParams As New FuelFlowToLoadDataSummary

            dxOutParams.HoursUsed = couNumberofValues
            dxOutParams.CoFireExclusionCount = couCoFireCount
            dxOutParams.RampingExclusionCount = couRampCount
            dxOutParams.LowLoadExclusionCount = couLowLoadCount

            If couNumberofValues > 0 Then
                ' Example: 170 used hours with an error sum of 850.0 give an AverageDifference of
                ' 5.0.
                dxOutParams.AverageDifference = dblDiffSum / couNumberofValues
                dxOutParams.AverageUsedLoad = dblLoadSum / couNumberofValues
            Else
                dxOutParams.AverageDifference = Nothing
                dxOutParams.AverageUsedLoad = Nothing
            End If
            Return dxOutParams
        End Function

        ''' <summary>Provides a Fuel Flow-to-Load analysis using the report data in an Ascending DPADictionary.</summary>
        ''' <param name="dataDictionary">DPA Ascending Dictionary holding the needed data.</param>
        ''' <param name="oris">The ORIS code.</param>
        ''' <param name="uspID">The USPID to summarize the Fuel Flow-to-Load data for.</param>
        ''' <param name="systemFuel">The fuel system of interest.</param>
        ''' <param name="excludeCoFire">True to ignore co-fire hours in the Fuel Flow-to-Load Ratio. Only object if this Fuel Flow-to-Load Ratio does not co-fire with this fuel.</param>
        ''' <param name="excludeRamping">True to ignore hours in Ramping periods in the Fuel Flow-to-Load Ratio.</param>
        ''' <param name="excludeLowLoad">True to ignore low-load hours in the Fuel Flow-to-Load Ratio</param>
        ''' <returns>FuelFlowToLoadDataSummary nullable with data extracted from the Dictionary.</returns>
        ''' <remarks>BRS 1.9 Rev 1, CD-1, CR-27; BRS 1.4.4.1.3.5</remarks>
        Public Function FuelFlowToLoadFromData(ByVal dataDictionary As DPADictionary, ByVal oris As Integer, ByVal uspID As String, _
                                               ByVal systemFuel As SystemFuelCodeType, _
                                               ByVal excludeCoFire As Boolean, _
                                               ByVal excludeRamping As Boolean, _
                                               ByVal excludeLowLoad As Boolean) As Nullable(Of FuelFlowToLoadDataSummary)

            ' Date.MinValue lies before any data, so every hour is evaluated.
            Return FuelFlowToLoadFromData(dataDictionary, oris, uspID, systemFuel, excludeCoFire, excludeRamping, excludeLowLoad, Date.MinValue)
        End Function

        ''' <summary>Provides a Fuel Flow Baseline analysis using the processed data in an Ascending DPADictionary.</summary>
        ''' <param name="dataDictionary">DPA Ascending Dictionary holding the needed data.</param>
        ''' <param name="oris">The ORIS code.</param>
        ''' <param name="uspID">The USPID to summarize the Fuel Flow-to-Load data for.</param>
        ''' <param name="systemFuel">The fuel system of interest.</param>
        ''' <param name="excludeCoFire">True to ignore co-fire hours in the Fuel Flow-to-Load Baseline. Only object if the only co-firing fuel is the fuel of interest.</param>
        ''' <param name="excludeRamping">True (Default) to ignore ramping hours in the Fuel Flow-to-Load Baseline.</param>
        ''' <param name="excludeLowLoad">True to ignore low-load hours in the Fuel Flow-to-Load Baseline.</param>
        ''' <param name="baselineType">Type of Baseline to create (Fuel Flow-to-Load Ratio, Gross Heat Rate Ratio).</param>
        ''' <param name="baselineFinish">Date/Time to end the fuel flow baseline at, must be at least 1 hour after the end of the QA test. Leave as nothing for all processed data.</param>
        ''' <returns>FuelFlowBaselineDataSummary nullable with data extracted from the Dictionary.</returns>
        ''' <remarks>BRS 1.9 Rev 1, CD-1, CR-27; BRS 1.4.4.1.3.6; BQA-2882: Handle failures to end baseline by a certain date, and won't the record what is needed.</remarks>
        Public Function FuelFlowBaselineFromData(ByVal dataDictionary As DPADictionary, ByVal oris As Integer, ByVal uspID As String, _
                                                 ByVal systemFuel As SystemFuelCodeType, _
                                                 ByVal excludeCoFire As Boolean, _
                                                 ByVal excludeRamping As Boolean, _
                                                 ByVal excludeLowLoad As Boolean, _
                                                 ByVal baselineType As BaselineRatioType, _
                                                 ByVal baselineFinish As Nullable(Of Date)) As Nullable(Of FuelFlowBaselineDataSummary)
            If dataDictionary Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0328", "Data dictionary is not supplied to evaluate Fuel Flow-to-Load baseline.")
                Return Nothing
            End If

            Dim strFuelFlowKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.FlowValue)
            Dim strHeatRateKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.HeatRateValue)
            Dim strMODCKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.FlowMODC)
            Dim strLoadKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.LoadValue)
            Dim strCoFireKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.IsCoFire)
            Dim strRampKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.IsRamping)
            Dim strLowLoadKey As String = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.IsLowLoad)

            If Not (dataDictionary.ContainsKey(strFuelFlowKey) AndAlso dataDictionary.ContainsKey(strHeatRateKey) _
                    AndAlso dataDictionary.ContainsKey(strMODCKey) AndAlso dataDictionary.ContainsKey(strLoadKey) _
                    AndAlso dataDictionary.ContainsKey(strCoFireKey) AndAlso dataDictionary.ContainsKey(strRampKey) _
                    AndAlso dataDictionary.ContainsKey(strLowLoadKey)) Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0329", "Key not found in supplied data to evaluate Fuel Flow-to-Load summary for ORIS " & _
                                                    oris & ", USPID '" & uspID & _
                                                    "', Fuel '" & systemFuel.ToString & "'.")
                Return Nothing
            End If

            'Make sure we are working with a NumericSeriesDPA
            Dim dpaFuelFlow As DPANumeric(Of TermiteDecimal) = TryCast(dataDictionary.Item(strFuelFlowKey), DPANumeric(Of TermiteDecimal))
            Dim dpaHeatRate As DPANumeric(Of TermiteDecimal) = TryCast(dataDictionary.Item(strHeatRateKey), DPANumeric(Of TermiteDecimal))
            Dim dpaMODC As DPANumeric(Of TermiteDecimal) = TryCast(dataDictionary.Item(strMODCKey), DPANumeric(Of TermiteDecimal))
            Dim dpaLoadData As DPANumeric(Of TermiteDecimal) = TryCast(dataDictionary.Item(strLoadKey), DPANumeric(Of TermiteDecimal))
            Dim dpaCoFire As DPA(Of Boolean) = TryCast(dataDictionary.Item(strCoFireKey), DPA(Of Boolean))
            Dim dpaRamping As DPA(Of Boolean) = TryCast(dataDictionary.Item(strRampKey), DPA(Of Boolean))
            Dim dpaLowLoadDPA As DPA(Of Boolean) = TryCast(dataDictionary.Item(strLowLoadKey), DPA(Of Boolean))

            If dpaFuelFlow Is Nothing OrElse dpaHeatRate Is Nothing OrElse dpaMODC Is Nothing OrElse dpaLoadData Is Nothing OrElse dpaCoFire Is Nothing OrElse dpaRamping Is Nothing OrElse _
                dpaLowLoadDPA Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, "BQAM-0330", "Error in typecasting data supplied to evaluate Fuel Flow-to-Load baseline data for ORIS " & _
                                                    oris & ", USPID '" & uspID & _
                                                    "', Fuel '" & systemFuel.ToString & "'.")
                Return Nothing
            End If

            'Start assembling data for output.
            '-------------------------------------------------------------------------------------
            Dim couCoFireCount As Integer = 0
            Dim couRampCount As Integer = 0
            Dim couLowLoadCount As Integer = 0
            Dim couNumberofValues As Integer = 0
            Dim dblFuelSum As Decimal = 0
            Dim dblHeatSum As Decimal = 0
            Dim dblLoadSum As Decimal = 0
            Dim datCurrentTest As Date = Date.MinValue

            ' Every hour is scanned from the first one. The series already begins at the first
            ' whole hour after the qualifying test.
            For intCount As Integer = 0 To dataDictionary.FirstItem.Count - 1
                'If we find mass emissions, take the relevant time and data
                If dpaMODC.GetValue(intCount).HasValue Then
                    'Handle the exclusions and tabulate data if needed
                    If dpaMODC.GetValue(intCount).GetValueOrDefault = 0 Then
                        If excludeCoFire AndAlso dpaCoFire.GetValue(intCount) Then
                            couCoFireCount += 1
                        ElseIf excludeRamping AndAlso dpaRamping.GetValue(intCount) Then
                            couRampCount += 1
                        ElseIf excludeLowLoad AndAlso dpaLowLoadDPA.GetValue(intCount) Then
                            couLowLoadCount += 1
                        ElseIf dpaFuelFlow.GetValue(intCount).HasValue Then
                            couNumberofValues += 1
                            dblFuelSum = dblFuelSum + dpaFuelFlow.GetValue(intCount).GetValueOrDefault
                            ' Heat and load are summed for every hour with a fuel flow value. A
                            ' missing heat value adds 0.
                            dblHeatSum = dblHeatSum + dpaHeatRate.GetValue(intCount).GetValueOrDefault
                            dblLoadSum = dblLoadSum + dpaLoadData.GetValue(intCount).GetValueOrDefault
                        End If
                    End If
                End If

                'See if we have reached the end of the baseline period
                datCurrentTest = dataDictionary.FirstItem.TimestampForIndex(intCount)
                ' With a finish time, accumulation runs past 168 hours until the first hour at or
                ' after the finish, so the averages cover every qualifying hour up to then.
                ' Without one, the loop stops on the hour the 168th qualifying hour is counted.
                If baselineFinish.HasValue AndAlso datCurrentTest >= baselineFinish.Value Then
                    If couNumberofValues >= 168 Then Exit For
                ElseIf Not baselineFinish.HasValue Then
                    If couNumberofValues >= 168 Then Exit For
                End If
            Next

            'Save the output, even if there is not enough data.
            '-----------------------------------------------------------------------------------
            Dim dxOutParams As New FuelFlowBaselineDataSummary

            dxOutParams.HoursUsed = couNumberofValues
            dxOutParams.CoFireExclusionCount = couCoFireCount
            dxOutParams.RampingExclusionCount = couRampCount
            dxOutParams.LowLoadExclusionCount = couLowLoadCount

            If couNumberofValues >= 168 Then
                dxOutParams.AverageFuelFlow = dblFuelSum / couNumberofValues
                dxOutParams.AverageHeatRate = dblHeatSum / couNumberofValues
                dxOutParams.AverageLoad = dblLoadSum / couNumberofValues
                ' This is the hour where the loop stopped, or the last hour when the data ran out
                ' first. GetFFTLEvaluation begins rating at this hour.
                dxOutParams.EndDateHour = datCurrentTest
            Else
                ' This message is at Debug level only. The caller still receives the hour and
                ' exclusion counts.
                RaiseMessage(SeverityLevel.Debug, "BQAM-0594", "Not enough op hours to create Fuel Flow-to-Load Baseline. Need 168 hours; only " & couNumberofValues & _
                                                  " hours available; excluded " & couRampCount & " ramping hours; excluded " & couLowLoadCount & _
                                                  " low load hours; excluded " & couCoFireCount & " cofire hours")
                dxOutParams.AverageFuelFlow = Nothing
                dxOutParams.AverageHeatRate = Nothing
                dxOutParams.AverageLoad = Nothing
                dxOutParams.EndDateHour = Nothing
            End If
            Return dxOutParams
        End Function


        ''' <summary>Determines the percent error limit for Fuel Flow-to-Load Ratio based on load and load units of measure.</summary>
        ''' <param name="avgLoad">Average Load during the baseline.</param>
        ''' <param name="unitsLoad">Maximum load units of measurement for the monitoring system.</param>
        ''' <returns>A nullable decimal limit for the percent error or Nothing if uable to determine a limit.</returns>
        ''' <remarks>BRS 1.9, CD-1, CR-28; 1.4.4.1.3.8</remarks>
        Public Function FuelFlowToLoadLimit(ByVal avgLoad As Nullable(Of Decimal), ByVal unitsLoad As Nullable(Of MaximumLoadUnitsOfMeasureCodeType)) As Nullable(Of Decimal)
            'Check to make sure the load is valid
            If Not avgLoad.HasValue OrElse Not unitsLoad.HasValue OrElse unitsLoad = MaximumLoadUnitsOfMeasureCodeType.novalue Then Return Nothing

            'Do the check for the limit only if valid data is supplied
            If (avgLoad > 50 AndAlso unitsLoad = MaximumLoadUnitsOfMeasureCodeType.MW) OrElse _
                (avgLoad > 500 AndAlso unitsLoad = MaximumLoadUnitsOfMeasureCodeType.KLBHR) Then
                ' Example: an average of 60 MW, or 600 klb/hr, gives 10. An average of 40 MW, or
                ' 400 klb/hr, gives 15.
                Return 10
            ElseIf unitsLoad = MaximumLoadUnitsOfMeasureCodeType.MMBTUHR Then
                ' A thermal load (mmBtu/hr) gets no limit, which makes GetFFTLEvaluation return
                ' Nothing whenever hours were used.
                RaiseMessage(SeverityLevel.Warning, "BQAM-0219", "Cannot determine error limit for specified load measurement '" & unitsLoad.Value.ToString & "'.")
                Return Nothing
            Else
                ' Any other units get 15, as do MW loads at or below 50 and klb/hr loads at or
                ' below 500.
                Return 15
            End If
        End Function

        ''' <summary>Calculates Percent error values given created error and load rate ratio.</summary>
        ''' <param name="dpaNumerator">DPANumeric with fuel flow or heat rate values to use.</param>
        ''' <param name="dpaLoad">DPANumeric dataset containing load data.</param>
        ''' <param name="dpaError">DPANumeric with calculated error values.</param>
        ''' <param name="decRatio">Fuel Flow-to-load ratio to check error against.</param>
        ''' <param name="blnUseHeatRate">False to calculate errors using Fuel Flow rate and Load. True to use Heat Rate and load.</param>
        Private Sub CalculateErrorValues(ByVal dpaNumerator As DPANumeric(Of TermiteDecimal), _
                                         ByVal dpaLoad As DPANumeric(Of TermiteDecimal), _
                                         ByVal dpaError As DPANumeric(Of TermiteDecimal), _
                                         ByVal decRatio As Nullable(Of Decimal), _
                                         ByVal blnUseHeatRate As Boolean)
            If decRatio.HasValue Then
                'Cache the data to speed up processing
                Dim decData As TermiteDecimal
                Dim decLoad As TermiteDecimal
                Dim decRateResult As TermiteDecimal

                If Not blnUseHeatRate Then
                    For intIndex As Integer = 0 To dpaError.Count - 1
                        decData = dpaNumerator.GetValue(intIndex)
                        decLoad = dpaLoad.GetValue(intIndex)
                        ' Hours with no value or with zero load get an empty error, so they cannot
                        ' enter the average.
                        If decData.HasValue AndAlso decLoad.HasValue AndAlso decLoad.Value <> 0 Then
                            ' The hourly ratio is rounded to 2 decimals before the comparison.
                            ' Example: a baseline of 2.00 with flow 1100 and load 500 gives 2.20,
                            ' an error of 10.0 percent.
                            decRateResult = New TermiteDecimal(Math.Round(decData.Value / decLoad.Value, 2))
                            dpaError.SetValue(intIndex, New TermiteDecimal(Math.Round(Math.Abs(100 * (decRatio.Value - decRateResult.Value) / decRatio.Value), 1)))
                        Else
                            dpaError.SetValue(intIndex, New TermiteDecimal)
                        End If
                    Next
                Else
                    For intIndex As Integer = 0 To dpaError.Count - 1
                        decData = dpaNumerator.GetValue(intIndex)
                        decLoad = dpaLoad.GetValue(intIndex)
                        If decData.HasValue AndAlso decLoad.HasValue AndAlso decLoad.Value <> 0 Then
                            ' The hourly heat rate is 1000 × heat input / load, rounded to a whole
                            ' number. Example: heat 48.5 and load 5.0 give 9700, which against a
                            ' baseline of 10000 is an error of 3.0 percent.
                            decRateResult = New TermiteDecimal(Math.Round(1000 * decData.Value / decLoad.Value, 0))
                            dpaError.SetValue(intIndex, New TermiteDecimal(Math.Round(Math.Abs(100 * (decRatio.Value - decRateResult.Value) / decRatio.Value), 1)))
                        Else
                            dpaError.SetValue(intIndex, New TermiteDecimal)
                        End If
                    Next
                End If
            Else
                ' Without a baseline ratio, every hour's error is empty.
                dpaError.SetAllValues(New TermiteDecimal, False)
            End If
        End Sub

        ''' <summary>Populates a series DPA keeping track of Ramping in a normalized DPA load data taking into account
        ''' the first and last ramping hour.</summary>
        ''' <param name="dpaLoads">Data Prepared DPAAverageWeight holidng the normalized load data.</param>
        ''' <param name="dpaRamping">DPA that will contain the Ramp Status data.</param>
        Private Sub CalculateRamping(ByVal dpaLoads As DPANumeric(Of TermiteDecimal), ByVal dpaRamping As DPA(Of Boolean))
            ' At least two hours are needed, because index 1 is read before the loop.
            Dim decLoad As TermiteDecimal = dpaLoads.GetValue(0)
            Dim decPrevLoad As TermiteDecimal
            Dim decNextLoad As TermiteDecimal = dpaLoads.GetValue(1)
            If decNextLoad.GetValueOrDefault <> 0 Then
                ' The first hour is compared only with the next one, and the last only with the
                ' previous one. Example: loads 100 then 120 give |1 - 100/120| ≈ 0.167 > 0.15, so
                ' hour 0 is ramping.
                If Math.Abs(1 - (decLoad.GetValueOrDefault / decNextLoad.GetValueOrDefault)) > 0.15D OrElse decLoad.GetValueOrDefault = 0 Then
                    dpaRamping.SetValue(0, True)
                End If
            End If
            For intIndex As Integer = 1 To dpaRamping.Count - 2
                decLoad = dpaLoads.GetValue(intIndex)
                decPrevLoad = dpaLoads.GetValue(intIndex - 1)
                decNextLoad = dpaLoads.GetValue(intIndex + 1)
                ' An hour is ramping if the change against either neighbour passes 15 percent, so
                ' both sides of a step are flagged. Example: loads 100, 100, 130, 130 flag hours 1
                ' and 2.
                Dim blnIsRamping As Boolean = False

                'Check for the ramping of the prior hour
                If decPrevLoad.GetValueOrDefault <> 0 Then
                    ' A zero-load hour beside a nonzero neighbour is itself ramping. The
                    ' comparison against a zero-load neighbour is skipped, so that neighbour alone
                    ' never flags an operating hour.
                    If Math.Abs(1 - (decLoad.GetValueOrDefault / decPrevLoad.GetValueOrDefault)) > 0.15D OrElse decLoad.GetValueOrDefault = 0 Then
                        blnIsRamping = True
                    End If
                End If

                'Check for the ramping of the subsequent hour
                If decNextLoad.GetValueOrDefault <> 0 Then
                    If Math.Abs(1 - (decLoad.GetValueOrDefault / decNextLoad.GetValueOrDefault)) > 0.15D OrElse decLoad.GetValueOrDefault = 0 Then
                        blnIsRamping = True
                    End If
                End If

                dpaRamping.SetValue(intIndex, blnIsRamping)
            Next
            decLoad = dpaLoads.GetValue(dpaRamping.Count - 1)
            decPrevLoad = dpaLoads.GetValue(dpaRamping.Count - 2)
            If decPrevLoad.GetValueOrDefault <> 0 Then
                If Math.Abs(1 - (decLoad.GetValueOrDefault / decPrevLoad.GetValueOrDefault)) > 0.15D OrElse decLoad.GetValueOrDefault = 0 Then
                    dpaRamping.SetValue(dpaRamping.Count - 1, True)
                End If
            End If
        End Sub

        ''' <summary>Populates a series DPA keeping track of CoFire in a DPA.</summary>
        ''' <param name="dataAndKeys">ReportDPAsAndLoadData structure with key DPAs.</param>
        ''' <param name="dpaCoFire">DPA that will contain the CoFire data.</param>
        Private Sub CalculateCoFire(ByVal dataAndKeys As ReportDPAsAndLoadData, _
                                    ByVal dpaCoFire As DPA(Of Boolean))
            For intIndex As Integer = 0 To dpaCoFire.Count - 1
                Dim isCoFire As Boolean = False

                For Each strDataKey As String In dataAndKeys.otherFuelTimeKeys.GetValue(intIndex)
                    ' Any nonzero usage time on another fuel's key marks the hour as co-fire.
                    If dataAndKeys.FuelUsageTimeDPAs.Item(strDataKey).GetValue_Decimal(intIndex).GetValueOrDefault <> 0 Then
                        isCoFire = True
                    End If
                Next
                dpaCoFire.SetValue(intIndex, isCoFire)
            Next
        End Sub

        ''' <summary>Populates a series DPA keeping track of low load in a DPA.</summary>
        ''' <param name="dpaLoads">Data Prepared DPAAverageWeight holidng the normalized load data.</param>
        ''' <param name="dataAndKeys">ReportDPAsAndLoadData structure with Load DPA.</param>
        ''' <param name="dpaLowLoad">DPA that will contain the low load status data.</param>
        Private Sub CalculateLowLoad(ByVal dpaLoads As DPANumeric(Of TermiteDecimal), _
                                     ByVal dataAndKeys As ReportDPAsAndLoadData, _
                                     ByVal dpaLowLoad As DPA(Of Boolean))
            For intIndex As Integer = 0 To dpaLowLoad.Count - 1
                Dim isLowLoad As Boolean = False
                Dim dxMonCurLoad As MonitoringLoadData = dataAndKeys.MonitorLoadData.GetValue(intIndex)

                If dxMonCurLoad IsNot Nothing Then
                    ' Both boundaries are required. Without a monitor load record, the hour is
                    ' never low load.
                    If dxMonCurLoad.UpperOperationBoundary_.HasValue AndAlso dxMonCurLoad.LowerOperationBoundary_.HasValue Then
                        ' Low load is the bottom quarter of the operating range. Example: a lower
                        ' bound of 100 and an upper bound of 500 give a cut-off of 200, so 199 is
                        ' low and 200 is not.
                        If dpaLoads.GetValue(intIndex).HasValue AndAlso dpaLoads.GetValue(intIndex).GetValueOrDefault < dxMonCurLoad.LowerOperationBoundary_.GetValueOrDefault + ((dxMonCurLoad.UpperOperationBoundary_.GetValueOrDefault - dxMonCurLoad.LowerOperationBoundary_.GetValueOrDefault) / 4) Then
                            isLowLoad = True
                        End If
                    End If
                End If
                dpaLowLoad.SetValue(intIndex, isLowLoad)
            Next
        End Sub

        ''' <summary>Structure to store component report data and report DPA keys in the main report for the purposes of the fuel flow-to-load ratio analysis.</summary>
        Private Class ReportDPAsAndLoadData

            Public thisMP As MonitoringPlan
            Public thisUSP As IUnitStackPipe
            Public thisFuelSys As MonitoringSystemData

            Public FuelRateDPAs As Dictionary(Of String, IDPANumeric)
            Public HeatRateDPAs As Dictionary(Of String, IDPANumeric)
            Public FuelUsageTimeDPAs As Dictionary(Of String, IDPANumeric)
            Public FuelMODCDPAs As Dictionary(Of String, IDPANumeric)
            Public LoadDPA As IDPANumeric = Nothing
            Public MonitorLoadData As DPA(Of MonitoringLoadData)

            Public sameFuelRateKeys As DPA(Of List(Of String))
            Public sameHeatRateKeys As DPA(Of List(Of String))
            Public sameMODCKeys As DPA(Of List(Of String))
            Public sameFuelTimeKeys As DPA(Of List(Of String))
            Public otherFuelTimeKeys As DPA(Of List(Of String))

            ''' <summary>Sets up key DPAs in the Report DPADictionary.</summary>
            ''' <param name="mp">Monitoring Plan to evaluate.</param>
            ''' <param name="usp">Unit/Stack/Pipe to evaluate.</param>
            ''' <param name="MID">ID of the Fuel monitoring system to search on.</param>
            ''' <param name="reportData">DPA Dictionary with report data.</param>
            ''' <returns>True if a successful setup, False if an error occurred and nothing was set up.</returns>
            Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal MID As String, _
                                  ByVal reportData As DPADictionary) As Boolean
                Dim blnSuccess As Boolean = True
                Dim datQtrStart As Date = reportData.FirstItem.BeginDate
                Dim datQtrEnd As Date = reportData.FirstItem.EndDate

                If mp Is Nothing Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0255", "Cannot setup Fuel Flow-to-Load data without a monitoring plan.")
                    Return False
                ElseIf usp Is Nothing Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0256", "Cannot setup Fuel Flow-to-Load data without a Unit/Pipe definition.")
                    Return False
                ElseIf reportData Is Nothing OrElse reportData.Count = 0 Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0274", "Cannot setup Fuel Flow-to-Load data without report data.")
                    Return False
                Else
                    datQtrStart = reportData.FirstItem.BeginDate
                    datQtrEnd = reportData.FirstItem.EndDate
                End If

                'Get the fuel system data
                'Make sure we are working with a fuel flow or oil flow system, otherwise exit
                thisMP = mp
                thisUSP = usp
                thisFuelSys = usp.FindMonSystem_(MID)
                ' Only gas or oil flow systems can be set up. The plan and unit references are
                ' cleared on failure.
                If thisFuelSys Is Nothing OrElse (Not thisFuelSys.IsGasFlowSystem_ AndAlso Not thisFuelSys.IsOilFlowSystem_) Then
                    thisMP = Nothing
                    thisUSP = Nothing
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0257", "Cannot find fuel system '" & MID & "' for Fuel Flow-to-Load Data.")
                    Return False
                Else
                    Dim blnIsSimplex As Boolean = mp.IsSimplex_
                    Dim blnIsUnit As Boolean = usp.IsUnit_
                    Dim blnIsCommonStack As Boolean = UnitStackPipeIDFunctions.IsCommonPipeID(usp.ID_)

                    'DPAs/collections to help store needed data in the report DPADictionary
                    '------------------------------------------------------------------------------------
                    FuelRateDPAs = New Dictionary(Of String, IDPANumeric)
                    FuelMODCDPAs = New Dictionary(Of String, IDPANumeric)
                    HeatRateDPAs = New Dictionary(Of String, IDPANumeric)
                    FuelUsageTimeDPAs = New Dictionary(Of String, IDPANumeric)

                    Dim strCurKey As String = ""
                    Dim dpaCurDPA As IDPANumeric = Nothing

                    'For identifying the process dictionaries corresponding to the monitoring system of interest
                    '------------------------------------------------------------------------------------
                    Dim diFuelRateMS As New Dictionary(Of MonitoringSystemData, String)
                    Dim diFuelMODCMS As New Dictionary(Of MonitoringSystemData, String)
                    Dim diHeatRateMS As New Dictionary(Of MonitoringSystemData, String)
                    Dim diFuelTimeMS As New Dictionary(Of MonitoringSystemData, String)

                    'Search through the mp to get a bunch of mon systems
                    '------------------------------------------------------------------------------------
                    For Each uspTarget As IUnitStackPipe In mp.UnitsStacksPipes_
                        For Each msData As MonitoringSystemData In uspTarget.MonitoringSystemData()
                            ' Every active fuel system in the plan is registered, not only the one
                            ' of interest, so the co-fire check can find other fuels' usage time.
                            If msData.IsGasFlowSystem_ AndAlso msData.IsSystemActive(datQtrStart, datQtrEnd) Then
                                'Add the fuel flow

                                strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Gas_FlowRate, msData.FuelCode_)
                                dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                If dpaCurDPA IsNot Nothing Then
                                    ' A key that is already registered is skipped. When two
                                    ' systems map to one key, only the first appears in the
                                    ' system-to-key map.
                                    If Not FuelRateDPAs.ContainsKey(strCurKey) Then
                                        FuelRateDPAs.Add(strCurKey, dpaCurDPA)
                                        diFuelRateMS.Add(msData, strCurKey)
                                    End If
                                End If

                                strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Gas_FlowRateCode, msData.FuelCode_)
                                dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                If dpaCurDPA IsNot Nothing Then
                                    If Not FuelMODCDPAs.ContainsKey(strCurKey) Then
                                        FuelMODCDPAs.Add(strCurKey, dpaCurDPA)
                                        diFuelMODCMS.Add(msData, strCurKey)
                                    End If
                                End If

                                'Add the Heat Rate
                                strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Gas_HIRate, msData.FuelCode_)
                                dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                If dpaCurDPA IsNot Nothing Then
                                    If Not HeatRateDPAs.ContainsKey(strCurKey) Then
                                        HeatRateDPAs.Add(strCurKey, dpaCurDPA)
                                        diHeatRateMS.Add(msData, strCurKey)
                                    End If
                                End If

                                'Add the fuel usage time
                                strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Gas_Time, msData.FuelCode_)
                                dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                If dpaCurDPA IsNot Nothing Then
                                    If Not FuelUsageTimeDPAs.ContainsKey(strCurKey) Then
                                        FuelUsageTimeDPAs.Add(strCurKey, dpaCurDPA)
                                        diFuelTimeMS.Add(msData, strCurKey)
                                    End If
                                End If
                            ElseIf msData.IsOilFlowSystem_ AndAlso msData.IsSystemActive(datQtrStart, datQtrEnd) Then
                                'Add the fuel flow and then also the total heat input
                                If msData.SystemTypeCode = SystemTypeCodeType.OILM Then
                                    'For oil systems, always sum the cofire and oil system for the output
                                    strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRate, msData.FuelCode_)
                                    dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                    If dpaCurDPA IsNot Nothing Then
                                        If Not FuelRateDPAs.ContainsKey(strCurKey) Then
                                            FuelRateDPAs.Add(strCurKey, dpaCurDPA)
                                            diFuelRateMS.Add(msData, strCurKey)
                                        End If
                                    End If
                                    'BQA-25987 -Aggregated MODC used for cofire and oil system summary needs to be collected as well
                                    strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRateCode, msData.FuelCode_)
                                    dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                    If dpaCurDPA IsNot Nothing Then
                                        If Not FuelMODCDPAs.ContainsKey(strCurKey) Then
                                            FuelMODCDPAs.Add(strCurKey, dpaCurDPA)
                                            diFuelMODCMS.Add(msData, strCurKey)
                                        End If
                                    End If
                                Else
                                    'Otherwise, add in the true oil fuel flow rate if the plan is an Acid Rain plan
                                    If thisMP.ReportsAcidRainProgram_ Then
                                        strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRate, msData.FuelCode_)
                                    Else
                                        'Use the cofired oil instead of the total oil
                                        strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRate, msData.FuelCode_)
                                    End If

                                    dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                    If dpaCurDPA IsNot Nothing Then
                                        If Not FuelRateDPAs.ContainsKey(strCurKey) Then
                                            FuelRateDPAs.Add(strCurKey, dpaCurDPA)
                                            diFuelRateMS.Add(msData, strCurKey)
                                        End If
                                    End If

                                    'In this case, the Fuel Source code is different
                                    strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRateCode, msData.FuelCode_)
                                    dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                    If dpaCurDPA IsNot Nothing Then
                                        If Not FuelMODCDPAs.ContainsKey(strCurKey) Then
                                            FuelMODCDPAs.Add(strCurKey, dpaCurDPA)
                                            diFuelMODCMS.Add(msData, strCurKey)
                                        End If
                                    End If
                                End If

                                'Add the Heat Rate
                                strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_HIRate, msData.FuelCode_)
                                dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                If dpaCurDPA IsNot Nothing Then
                                    If Not HeatRateDPAs.ContainsKey(strCurKey) Then
                                        HeatRateDPAs.Add(strCurKey, dpaCurDPA)
                                        diHeatRateMS.Add(msData, strCurKey)
                                    End If
                                End If

                                'Add the fuel usage time
                                strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_Time, msData.FuelCode_)
                                dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                If dpaCurDPA IsNot Nothing Then
                                    If Not FuelUsageTimeDPAs.ContainsKey(strCurKey) Then
                                        FuelUsageTimeDPAs.Add(strCurKey, dpaCurDPA)
                                        diFuelTimeMS.Add(msData, strCurKey)
                                    End If
                                End If
                            End If
                        Next
                    Next

                    'Get the load
                    '------------------------------------------------------------------------------------
                    strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Load, Nothing)
                    dpaCurDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                    ' If no load series is found, LoadDPA stays Nothing.
                    If dpaCurDPA IsNot Nothing Then LoadDPA = dpaCurDPA

                    'Get the monitor loads
                    '------------------------------------------------------------------------------------
                    MonitorLoadData = usp.GetMonitoringLoadDPAForQuarter_(reportData.FirstItem.BeginDate())

                    'Set up some way of tabulating what fuel systems are uesd and what fuel flow-to-load data is related to what system
                    sameFuelRateKeys = New DPA(Of List(Of String))("Fuel Flow Keys", datQtrStart, "BQAM-0258")
                    sameHeatRateKeys = New DPA(Of List(Of String))("Heat Rate Keys", datQtrStart, "BQAM-0259")
                    sameMODCKeys = New DPA(Of List(Of String))("Fuel MODC Keys", datQtrStart, "BQAM-0260")
                    sameFuelTimeKeys = New DPA(Of List(Of String))("Fuel Time Keys", datQtrStart, "BQAM-0261")
                    otherFuelTimeKeys = New DPA(Of List(Of String))("Cofire Time Keys", datQtrStart, "BQAM-0262")

                    ' Every hour starts with no key list. The lists below are then shared by all
                    ' hours when the system of interest has a key.
                    sameFuelRateKeys.SetAllValues(Nothing, False)
                    sameHeatRateKeys.SetAllValues(Nothing, False)
                    sameMODCKeys.SetAllValues(Nothing, False)
                    sameFuelTimeKeys.SetAllValues(Nothing, False)
                    otherFuelTimeKeys.SetAllValues(Nothing, False)

                    'Create the lists
                    Dim lsSameFuelRate As New List(Of String)
                    Dim lsSameHeatRate As New List(Of String)
                    Dim lsSameMODC As New List(Of String)
                    Dim lsSameFuelTime As New List(Of String)

                    ' Each "same" list holds at most one key, the one registered for thisFuelSys.
                    If diFuelRateMS.ContainsKey(thisFuelSys) Then
                        lsSameFuelRate.Add(diFuelRateMS.Item(thisFuelSys))
                        sameFuelRateKeys.SetAllValues(lsSameFuelRate, False)
                    End If
                    If diFuelMODCMS.ContainsKey(thisFuelSys) Then
                        lsSameMODC.Add(diFuelMODCMS.Item(thisFuelSys))
                        sameMODCKeys.SetAllValues(lsSameMODC, False)
                    End If
                    If diHeatRateMS.ContainsKey(thisFuelSys) Then
                        lsSameHeatRate.Add(diHeatRateMS.Item(thisFuelSys))
                        sameHeatRateKeys.SetAllValues(lsSameHeatRate, False)
                    End If
                    If diFuelTimeMS.ContainsKey(thisFuelSys) Then
                        lsSameFuelTime.Add(diFuelTimeMS.Item(thisFuelSys))
                        sameFuelTimeKeys.SetAllValues(lsSameFuelTime, False)
                    End If

                    Dim lsOtherFuelTime As New List(Of String)

                    'For common pipes with simplex, just pick out the time of the other fuels for simplex strings involving the common pipe. For other configurations, go across
                    'the quarter as this would result in more data being evaluated
                    '-----------------------------------------------------------------------------------------------
                    If blnIsSimplex Then
                        For Each msData As MonitoringSystemData In usp.MonitoringSystemData
                            If msData.IsGasFlowSystem_ OrElse msData.IsOilFlowSystem_ Then
                                If msData.IsSystemActive(datQtrStart, datQtrEnd) Then
                                    If msData.FuelCode_() <> thisFuelSys.FuelCode_ Then
                                        If diFuelTimeMS.ContainsKey(msData) Then
                                            lsOtherFuelTime.Add(diFuelTimeMS.Item(msData))
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ' In a simplex plan, one list from this unit/pipe's own systems serves
                        ' every hour.
                        otherFuelTimeKeys.SetAllValues(lsOtherFuelTime, False)
                    Else
                        ' The unit/pipe links are read at each hour. A unit adds its pipes, and a
                        ' common stack adds its units and their pipes.
                        For intIndex As Integer = 0 To reportData.FirstItem.Count - 1
                            Dim datCurrentRead As Date = reportData.FirstItem.TimestampForIndex(intIndex)
                            Dim lsOilUSPs As New List(Of IUnitStackPipe)
                            Dim lsIdentifiedPipeKeys As New List(Of String)
                            Dim lsIdentifiedUnitKeys As New List(Of String)

                            lsOilUSPs.Add(usp)

                            If blnIsUnit Then
                                lsIdentifiedPipeKeys = mp.PipeIDsForUnit_(usp.ID_, datCurrentRead)
                                For Each strID As String In lsIdentifiedPipeKeys
                                    If mp.FindUnitStackPipe_(strID) IsNot Nothing Then
                                        lsOilUSPs.Add(mp.FindUnitStackPipe_(strID))
                                    End If
                                Next
                            ElseIf blnIsCommonStack Then
                                lsIdentifiedUnitKeys = mp.UnitIDsForStackPipe_(usp.ID_, datCurrentRead)
                                For Each strID As String In lsIdentifiedUnitKeys
                                    If mp.FindUnitStackPipe_(strID) IsNot Nothing Then
                                        lsOilUSPs.Add(mp.FindUnitStackPipe_(strID))
                                        lsIdentifiedPipeKeys = mp.PipeIDsForUnit_(strID, datCurrentRead)
                                        For Each pipeID As String In lsIdentifiedPipeKeys
                                            If mp.FindUnitStackPipe_(pipeID) IsNot Nothing Then
                                                If Not lsOilUSPs.Contains(mp.FindUnitStackPipe_(pipeID)) Then
                                                    lsOilUSPs.Add(mp.FindUnitStackPipe_(pipeID))
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If

                            'Once the applicabe unit/pipes are known, identify all other fuel times
                            lsOtherFuelTime = New List(Of String)
                            For Each oilUSP As IUnitStackPipe In lsOilUSPs
                                For Each msData As MonitoringSystemData In oilUSP.MonitoringSystemData
                                    If msData.IsGasFlowSystem_ OrElse msData.IsOilFlowSystem_ Then
                                        If msData.IsSystemActive(datQtrStart, datQtrEnd) Then
                                            If msData.FuelCode_ <> thisFuelSys.FuelCode_ Then
                                                If diFuelTimeMS.ContainsKey(msData) Then
                                                    lsOtherFuelTime.Add(diFuelTimeMS.Item(msData))
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                            ' The value is stored by timestamp, not by index.
                            otherFuelTimeKeys.SetValue(datCurrentRead, lsOtherFuelTime)
                        Next
                    End If
                End If
                ' blnSuccess stays True here, because every failure returns early.
                Return blnSuccess
            End Function

            ''' <summary>Sets up key DPAs for the report DPADictionary that are loaded from history.</summary>
            ''' <param name="mp">Monitoring Plan to evaluate.</param>
            ''' <param name="usp">Unit/Stack/Pipe to evaluate.</param>
            ''' <param name="MID">ID of the Fuel monitoring system to search on.</param>
            ''' <param name="qaTestEnd">Latest possible date of consulted QA test.</param>
            ''' <param name="historicData">Historic data to load the preceding data from.</param>
            ''' <param name="reportData">DPA Dictionary with report data.</param>
            ''' <returns>True if a successful setup, False if an error occurred and nothing was set up.</returns>
            Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal MID As String, _
                                  ByVal qaTestEnd As Date, ByVal historicData As HistoryData, ByVal reportData As DPADictionary) As Boolean
                Dim blnSuccess As Boolean = True

                If mp Is Nothing Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0275", "Cannot setup Fuel Flow-to-Load data without a monitoring plan.")
                    Return False
                ElseIf usp Is Nothing Then
                    RaiseMessage(SeverityLevel.Severe, "BQAM-0276", "Cannot setup Fuel Flow-to-Load data with a Unit/Pipe definition.")
                    Return False
                Else
                    'Get the fuel system data
                    'Make sure we are working with a fuel flow or oil flow system, otherwise exit
                    thisMP = mp
                    thisUSP = usp
                    thisFuelSys = usp.FindMonSystem_(MID)
                    If thisFuelSys Is Nothing OrElse (Not thisFuelSys.IsGasFlowSystem_ AndAlso Not thisFuelSys.IsOilFlowSystem_) Then
                        thisMP = Nothing
                        thisUSP = Nothing
                        RaiseMessage(SeverityLevel.Severe, "BQAM-0277", "Cannot find fuel system '" & MID & "' for Fuel Flow-to-Load data.")
                        Return False
                    ElseIf reportData Is Nothing OrElse reportData.Count = 0 Then
                        RaiseMessage(SeverityLevel.Severe, "BQAM-0278", "Cannot setup Fuel Flow-to-Load data without report data.")
                        Return False
                    End If

                    'Keep track of the end of the baseline period so we know when to get our last value and the start of the
                    'first full hour for historical data
                    Dim baselineendDate As Date = CalendarRoutines.GetLastDateTimeInQuarter(qaTestEnd).AddYears(1)
                    ' The baseline window runs from the first whole hour after the test end to one
                    ' year after the end of the test's quarter. Example: a test end of 11:00 gives
                    ' a start of 12:00.
                    Dim baselinestartDate As Date = CalendarRoutines.CurrentIntegralTime(qaTestEnd.AddHours(1), 3600, False)

                    'Determine how many hours the backseries goes out
                    Dim intHourCount As Integer = 0

                    If baselineendDate > reportData.FirstItem.EndDate Then
                        ' Hours are counted inclusively up to the earlier of the report end and
                        ' the baseline end. Example: 01:00 to 23:00 gives 22 + 1 = 23 hours.
                        intHourCount = CInt(Math.Floor(reportData.FirstItem.EndDate.Subtract(baselinestartDate).TotalHours)) + 1 'To date, that includes the start and end of the period
                    Else
                        intHourCount = CInt(Math.Floor(baselineendDate.Subtract(baselinestartDate).TotalHours)) + 1 'To date, that includes the start and end of the period
                    End If

                    'If our report starts before the baseline ends, then consult QA data for the first few hours, otherwise don't bother.
                    Dim blnLoadQACertHistory As Boolean = (reportData.FirstItem.BeginDate >= baselinestartDate AndAlso reportData.FirstItem.BeginDate <= baselineendDate) _
                                                        OrElse (reportData.FirstItem.EndDate >= baselinestartDate AndAlso reportData.FirstItem.EndDate <= baselineendDate)

                    'Determine the unit type and relationship and fuel system type.
                    Dim blnIsSimplex As Boolean = mp.IsSimplex_
                    Dim blnIsUnit As Boolean = usp.IsUnit_
                    Dim blnIsCommonStack As Boolean = UnitStackPipeIDFunctions.IsCommonPipeID(usp.ID_)

                    'DPAs/collections to help store needed data from the history database and report data
                    '------------------------------------------------------------------------------------
                    FuelRateDPAs = New Dictionary(Of String, IDPANumeric)
                    FuelMODCDPAs = New Dictionary(Of String, IDPANumeric)
                    HeatRateDPAs = New Dictionary(Of String, IDPANumeric)
                    FuelUsageTimeDPAs = New Dictionary(Of String, IDPANumeric)

                    Dim strCurKey As String = ""
                    Dim dpaCurDPA As IDPANumeric = Nothing
                    Dim dpaReportDPA As IDPANumeric = Nothing

                    'For identifying the process dictionaries corresponding to the monitoring system of interest
                    '------------------------------------------------------------------------------------
                    Dim diUnit As New Dictionary(Of MonitoringSystemData, IUnitStackPipe)
                    Dim diFuelRateMS As New Dictionary(Of MonitoringSystemData, String)
                    Dim diFuelMODCMS As New Dictionary(Of MonitoringSystemData, String)
                    Dim diHeatRateMS As New Dictionary(Of MonitoringSystemData, String)
                    Dim diFuelTimeMS As New Dictionary(Of MonitoringSystemData, String)

                    'Search through the mp to get a bunch of mon systems
                    '------------------------------------------------------------------------------------
                    For Each uspTarget As IUnitStackPipe In mp.UnitsStacksPipes_
                        For Each msData As MonitoringSystemData In uspTarget.MonitoringSystemData()
                            ' Only systems on the same fuel get flow, MODC and heat series. Every
                            ' active system gets a usage-time series so that co-fire can be
                            ' checked.
                            Dim blnIsFuel As Boolean = (thisFuelSys.FuelCode_ = msData.FuelCode_)

                            If msData.IsGasFlowSystem_ AndAlso msData.IsSystemActive(qaTestEnd, baselineendDate) Then
                                'Add the fuel flow
                                diUnit.Add(msData, uspTarget)

                                If blnIsFuel Then
                                    strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Gas_FlowRate, msData.FuelCode_)
                                    dpaCurDPA = New DPANumeric(Of TermiteDecimal)("BQAM-0279 Fuel Flow Data", baselinestartDate, intHourCount, TimeInterval.OneHour, strCurKey)
                                    dpaCurDPA.SetAllValues(Nothing, False)
                                    ' A second system on the same fuel at this location yields the
                                    ' same key and shares the series.
                                    FuelRateDPAs(strCurKey) = dpaCurDPA
                                    diFuelRateMS.Add(msData, strCurKey)
                                    ' Report values are copied only when the report begins or ends
                                    ' inside the baseline window.
                                    If blnLoadQACertHistory Then
                                        'Get the actual fuel flow rate codes when available
                                        strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Gas_FlowRate, msData.FuelCode_)
                                        dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                        If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaCurDPA)
                                    End If

                                    strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Gas_FlowRateCode, msData.FuelCode_)
                                    dpaCurDPA = New DPANumeric(Of TermiteDecimal)("BQAM-0280 Fuel Source Data", baselinestartDate, intHourCount, TimeInterval.OneHour, strCurKey)
                                    dpaCurDPA.SetAllValues(Nothing, False)
                                    FuelMODCDPAs(strCurKey) = dpaCurDPA
                                    diFuelMODCMS.Add(msData, strCurKey)
                                    If blnLoadQACertHistory Then
                                        'Get the actual fuel flow rate codes when available
                                        strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Gas_FlowRateCode, msData.FuelCode_)
                                        dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                        If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaCurDPA)
                                    End If

                                    'Add the Heat Rate
                                    strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Gas_HIRate, msData.FuelCode_)
                                    dpaCurDPA = New DPANumeric(Of TermiteDecimal)("BQAM-0281 Heat Rate Data", baselinestartDate, intHourCount, TimeInterval.OneHour, strCurKey)
                                    dpaCurDPA.SetAllValues(Nothing, False)
                                    HeatRateDPAs(strCurKey) = dpaCurDPA
                                    diHeatRateMS.Add(msData, strCurKey)
                                    If blnLoadQACertHistory Then
                                        'Get the actual fuel flow rate codes when available
                                        strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Gas_HIRate, msData.FuelCode_)
                                        dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                        If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaCurDPA)
                                    End If
                                End If

                                'Add the fuel usage time - this is sort of a control array that only comes from
                                'records involving this stack.
                                '------------------------------------------------------------------------------------
                                'Get the total operating time set up
                                strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Gas_Time, msData.FuelCode_)
                                dpaCurDPA = New DPANumeric(Of TermiteDecimal)("BQAM-0282 Fuel Time Data", baselinestartDate, intHourCount, TimeInterval.OneHour, strCurKey)
                                ' Usage time starts at 0, not empty, so hours without any record
                                ' read as no usage and not as co-fire.
                                dpaCurDPA.SetAllValues(0, False)
                                FuelUsageTimeDPAs(strCurKey) = dpaCurDPA
                                diFuelTimeMS.Add(msData, strCurKey)
                                If blnLoadQACertHistory Then
                                    'Get the actual fuel hours when available
                                    strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Gas_Time, msData.FuelCode_)
                                    dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                    If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaCurDPA)
                                End If
                            ElseIf msData.IsOilFlowSystem_ AndAlso msData.IsSystemActive(qaTestEnd, baselineendDate) Then
                                'Add the fuel flow and then also the total heat input
                                diUnit.Add(msData, uspTarget)

                                If blnIsFuel Then
                                    If msData.SystemTypeCode = SystemTypeCodeType.OILM Then
                                        'For oil systems, always sum the cofire and oil system for the output
                                        strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Oil_MassFlowRate, Nothing)
                                        dpaCurDPA = New DPANumeric(Of TermiteDecimal)("BQAM-0283 Fuel Flow Data", baselinestartDate, intHourCount, TimeInterval.OneHour, strCurKey)
                                        dpaCurDPA.SetAllValues(Nothing, False)
                                        FuelRateDPAs(strCurKey) = dpaCurDPA
                                        diFuelRateMS.Add(msData, strCurKey)
                                        If blnLoadQACertHistory Then
                                            'Get the actual fuel flow rate codes when available
                                            strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRate, msData.FuelCode_)
                                            dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                            If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaCurDPA)
                                        End If

                                        'In this case, the Fuel Source code is different
                                        strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Oil_MassFlowRateCode, msData.FuelCode_)
                                        dpaCurDPA = New DPANumeric(Of TermiteDecimal)("BQAM-0284 Fuel Source Data", baselinestartDate, intHourCount, TimeInterval.OneHour, strCurKey)
                                        dpaCurDPA.SetAllValues(Nothing, False)
                                        FuelMODCDPAs(strCurKey) = dpaCurDPA
                                        diFuelMODCMS.Add(msData, strCurKey)
                                        If blnLoadQACertHistory Then
                                            'Get the actual fuel flow rate codes when available
                                            strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRateCode, msData.FuelCode_)
                                            dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                            If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaCurDPA)
                                        End If
                                    Else
                                        'Otherwise, add in the true oil fuel flow rate if the plan is an Acid Rain plan
                                        If thisMP.ReportsAcidRainProgram_ Then
                                            strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Oil_MassFlowRate, msData.FuelCode_)
                                        Else
                                            'Use the cofired oil instead of the total oil
                                            strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Oil_MassFlowRate, msData.FuelCode_)
                                        End If

                                        dpaCurDPA = New DPANumeric(Of TermiteDecimal)("BQAM-0285 Fuel Flow Data", baselinestartDate, intHourCount, TimeInterval.OneHour, strCurKey)
                                        dpaCurDPA.SetAllValues(Nothing, False)
                                        FuelRateDPAs(strCurKey) = dpaCurDPA
                                        diFuelRateMS.Add(msData, strCurKey)
                                        If blnLoadQACertHistory Then
                                            'Get the actual fuel flow rate codes when available
                                            If thisMP.ReportsAcidRainProgram_ Then
                                                strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRate, msData.FuelCode_)
                                            Else
                                                strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRate, msData.FuelCode_)
                                            End If
                                            dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                            If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaCurDPA)
                                        End If

                                        'In this case, the Fuel Source code is different
                                        strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Oil_MassFlowRateCode, msData.FuelCode_)
                                        dpaCurDPA = New DPANumeric(Of TermiteDecimal)("BQAM-0286 Fuel Souce Data", baselinestartDate, intHourCount, TimeInterval.OneHour, strCurKey)
                                        dpaCurDPA.SetAllValues(Nothing, False)
                                        FuelMODCDPAs(strCurKey) = dpaCurDPA
                                        diFuelMODCMS.Add(msData, strCurKey)
                                        If blnLoadQACertHistory Then
                                            'Get the actual fuel flow rate codes when available
                                            strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRateCode, msData.FuelCode_)
                                            dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                            If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaCurDPA)
                                        End If
                                    End If

                                    'Add the Heat Rate
                                    strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Oil_HIRate, msData.FuelCode_)
                                    dpaCurDPA = New DPANumeric(Of TermiteDecimal)("BQAM-0287 Heat Rate Data", baselinestartDate, intHourCount, TimeInterval.OneHour, strCurKey)
                                    dpaCurDPA.SetAllValues(Nothing, False)
                                    HeatRateDPAs(strCurKey) = dpaCurDPA
                                    diHeatRateMS.Add(msData, strCurKey)
                                    If blnLoadQACertHistory Then
                                        'Get the actual fuel flow rate codes when available
                                        strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_HIRate, msData.FuelCode_)
                                        dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                        If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaCurDPA)
                                    End If
                                End If

                                'Add the fuel usage time
                                strCurKey = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspTarget.ID_, HistoryLoadableHourlyParameter.Oil_Time, msData.FuelCode_)
                                dpaCurDPA = New DPANumeric(Of TermiteDecimal)("BQAM-0288 Fuel Time Data", baselinestartDate, intHourCount, TimeInterval.OneHour, strCurKey)
                                dpaCurDPA.SetAllValues(0, False)
                                FuelUsageTimeDPAs(strCurKey) = dpaCurDPA
                                diFuelTimeMS.Add(msData, strCurKey)
                                If blnLoadQACertHistory Then
                                    'Get the actual fuel hours when available
                                    strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, uspTarget.ID_, ReportedHourlyDataParameterEnum.Oil_Time, msData.FuelCode_)
                                    dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                                    If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaCurDPA)
                                End If
                            End If
                        Next
                    Next

                    'Get the load
                    '------------------------------------------------------------------------------------
                    'Set up the empty DPA
                    Dim loadKey As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, HistoryLoadableHourlyParameter.Unit_Load, Nothing)
                    Dim dpaLoad As IDPANumeric = New DPANumeric(Of TermiteDecimal)("BQAM-0289 Load Data", baselinestartDate, intHourCount, TimeInterval.OneHour, loadKey)
                    Dim monLoadExample As MonitoringLoadData = Nothing
                    Dim datCurrentTime As Date

                    'Load data from the report if available
                    dpaLoad.SetAllValues(Nothing, False)
                    If blnLoadQACertHistory Then
                        strCurKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Load, Nothing)
                        dpaReportDPA = TryCast(reportData.ItemOrNothing(strCurKey), IDPANumeric)
                        If dpaReportDPA IsNot Nothing Then TransferDataToFFTL(dpaReportDPA, dpaLoad)
                    End If
                    LoadDPA = dpaLoad

                    'Go hour-by-hour and get the monitoring methodology data
                    MonitorLoadData = New DPA(Of MonitoringLoadData)("BQAM-0290 Monitor Load Data", baselinestartDate, intHourCount, TimeInterval.OneHour, "BQAM-0291 Monitor Load Data")
                    For intIndex As Integer = 0 To MonitorLoadData.Count - 1
                        datCurrentTime = MonitorLoadData.TimestampForIndex(intIndex)
                        If monLoadExample Is Nothing OrElse monLoadExample.EndDateHour_ < datCurrentTime Then monLoadExample = usp.FindMonitorLoad_(datCurrentTime)
                        MonitorLoadData.SetValue(intIndex, monLoadExample)
                    Next

                    'Go and get all the historical documents
                    blnSuccess = blnSuccess And LoadDataFromHistory(mp, LoadableType.FuelRate, diFuelRateMS, diUnit, _
                                                                    FuelRateDPAs, historicData, baselinestartDate, baselineendDate, reportData.FirstItem.BeginDate)
                    ' These history transfers run after the report values were copied. Where both
                    ' cover an hour, the history value is the one kept.
                    blnSuccess = blnSuccess And LoadDataFromHistory(mp, LoadableType.RateCode, diFuelMODCMS, diUnit, _
                                                                    FuelMODCDPAs, historicData, baselinestartDate, baselineendDate, reportData.FirstItem.BeginDate)
                    blnSuccess = blnSuccess And LoadDataFromHistory(mp, LoadableType.HeatRate, diHeatRateMS, diUnit, _
                                                                    HeatRateDPAs, historicData, baselinestartDate, baselineendDate, reportData.FirstItem.BeginDate)
                    blnSuccess = blnSuccess And LoadDataFromHistory(mp, LoadableType.FuelTime, diFuelTimeMS, diUnit, _
                                                                    FuelUsageTimeDPAs, historicData, baselinestartDate, baselineendDate, reportData.FirstItem.BeginDate)

                    'Handle the load for this data
                    '------------------------------------------------------------------------------------
                    If historicData.DPAHistoryHourlyData.ContainsKey(loadKey) Then
                        ' The history load overwrites report load hours it also covers.
                        dpaLoad = TryCast(historicData.DPAHistoryHourlyData.Item(loadKey), IDPANumeric)
                        If dpaLoad Is Nothing Then
                            RaiseMessage(SeverityLevel.Warning, "BQAM-0292", "Unable to retrieve IDPANumeric for history key '" & loadKey & "'.")
                            blnSuccess = False
                        Else
                            TransferDataToFFTL(dpaLoad, LoadDPA)
                            ' When history starts after the baseline start, the gap is filled from
                            ' the loader. A loader exception counts as a failure instead of
                            ' propagating.
                            If dpaLoad.BeginDate > baselinestartDate Then
                                'Load from the history loader if QA Certification is missing the start of the required DPA
                                Dim datFRDateStart As Date = baselinestartDate
                                Dim datFRDateEnd As Date = dpaLoad.BeginDate.AddHours(-1)
                                Try
                                    dpaLoad = TryCast(historicData.Loader.LoadHourlyData(mp.ORISCode_, usp.ID_, datFRDateStart, datFRDateEnd, loadKey, False, HistoryLoadableHourlyParameter.Unit_Load, Nothing), IDPANumeric)
                                Catch ex As Exception
                                    dpaLoad = Nothing
                                End Try

                                If dpaLoad IsNot Nothing Then
                                    TransferDataToFFTL(dpaLoad, LoadDPA)
                                Else
                                    blnSuccess = False
                                End If
                            End If
                        End If
                    ElseIf baselinestartDate < reportData.FirstItem.BeginDate Then
                        'Large aggregation mojo -we are trying to figure out the load of a component with no historical records. Backtrack up to quarters ago
                        'to get the load - that should allow us to reconstruct a proper baseline to at least make the time analysis.
                        Dim datFRDateStart As Date = CalendarRoutines.GetFirstDateInQuarter(baselinestartDate)
                        Dim datFRDateEnd As Date = reportData.FirstItem.BeginDate.AddHours(-1) 'Take the hour just before the start of the report data.
                        ' The cap is applied before the end is widened to the quarter end, so the
                        ' loaded range can still run past baselineendDate.
                        If datFRDateEnd > baselineendDate Then datFRDateEnd = baselineendDate
                        datFRDateEnd = CalendarRoutines.GetLastDateTimeInQuarter(datFRDateEnd)
                        Try
                            dpaLoad = TryCast(historicData.Loader.LoadHourlyData(mp.ORISCode_, usp.ID_, datFRDateStart, datFRDateEnd, loadKey, False, HistoryLoadableHourlyParameter.Unit_Load, Nothing), IDPANumeric)
                        Catch ex As Exception
                            dpaLoad = Nothing
                        End Try

                        If dpaLoad IsNot Nothing Then
                            TransferDataToFFTL(dpaLoad, LoadDPA)
                        Else
                            blnSuccess = False
                        End If
                    End If

                    'Set up some way of tabulating what fuel systems are uesd and what fuel flow-to-load data is related to what system
                    sameFuelRateKeys = New DPA(Of List(Of String))("Fuel Flow Keys", baselinestartDate, intHourCount, TimeInterval.OneHour, "BQAM-0293")
                    sameHeatRateKeys = New DPA(Of List(Of String))("Heat Rate Keys", baselinestartDate, intHourCount, TimeInterval.OneHour, "BQAM-0294")
                    sameMODCKeys = New DPA(Of List(Of String))("Fuel MODC Keys", baselinestartDate, intHourCount, TimeInterval.OneHour, "BQAM-0295")
                    sameFuelTimeKeys = New DPA(Of List(Of String))("Fuel Time Keys", baselinestartDate, intHourCount, TimeInterval.OneHour, "BQAM-0296")
                    otherFuelTimeKeys = New DPA(Of List(Of String))("Cofire Time Keys", baselinestartDate, intHourCount, TimeInterval.OneHour, "BQAM-0297")

                    sameFuelRateKeys.SetAllValues(Nothing, False)
                    sameHeatRateKeys.SetAllValues(Nothing, False)
                    sameMODCKeys.SetAllValues(Nothing, False)
                    sameFuelTimeKeys.SetAllValues(Nothing, False)
                    otherFuelTimeKeys.SetAllValues(Nothing, False)

                    'Create the lists
                    Dim lsSameFuelRate As New List(Of String)
                    Dim lsSameHeatRate As New List(Of String)
                    Dim lsSameMODC As New List(Of String)
                    Dim lsSameFuelTime As New List(Of String)

                    If diFuelRateMS.ContainsKey(thisFuelSys) Then
                        lsSameFuelRate.Add(diFuelRateMS.Item(thisFuelSys))
                        sameFuelRateKeys.SetAllValues(lsSameFuelRate, False)
                    End If
                    If diFuelMODCMS.ContainsKey(thisFuelSys) Then
                        lsSameMODC.Add(diFuelMODCMS.Item(thisFuelSys))
                        sameMODCKeys.SetAllValues(lsSameMODC, False)
                    End If
                    If diHeatRateMS.ContainsKey(thisFuelSys) Then
                        lsSameHeatRate.Add(diHeatRateMS.Item(thisFuelSys))
                        sameHeatRateKeys.SetAllValues(lsSameHeatRate, False)
                    End If
                    If diFuelTimeMS.ContainsKey(thisFuelSys) Then
                        lsSameFuelTime.Add(diFuelTimeMS.Item(thisFuelSys))
                        sameFuelTimeKeys.SetAllValues(lsSameFuelTime, False)
                    End If

                    Dim lsOtherFuelTime As New List(Of String)

                    'For common pipes with simplex, just pick out the time of the other fuels for simplex strings involving the common pipe. For other configurations, go across
                    'the quarter as this would result in more data being evaluated
                    '-----------------------------------------------------------------------------------------------
                    If blnIsSimplex Then
                        For Each msData As MonitoringSystemData In usp.MonitoringSystemData
                            If msData.IsGasFlowSystem_ OrElse msData.IsOilFlowSystem_ Then
                                If msData.IsSystemActive(qaTestEnd, baselineendDate) Then
                                    If msData.FuelCode_() <> thisFuelSys.FuelCode_ Then
                                        If diFuelTimeMS.ContainsKey(msData) Then
                                            lsOtherFuelTime.Add(diFuelTimeMS.Item(msData))
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        otherFuelTimeKeys.SetAllValues(lsOtherFuelTime, False)
                    Else
                        For intIndex As Integer = 0 To otherFuelTimeKeys.Count - 1
                            Dim datCurrentRead As Date = otherFuelTimeKeys.TimestampForIndex(intIndex)
                            Dim lsOilUSPs As New List(Of IUnitStackPipe)
                            Dim lsIdentifiedPipeKeys As New List(Of String)
                            Dim lsIdentifiedUnitKeys As New List(Of String)

                            lsOilUSPs.Add(usp)

                            If blnIsUnit Then
                                lsIdentifiedPipeKeys = mp.PipeIDsForUnit_(usp.ID_, datCurrentRead)
                                For Each strID As String In lsIdentifiedPipeKeys
                                    If mp.FindStackPipe_(strID) IsNot Nothing Then
                                        lsOilUSPs.Add(mp.FindStackPipe_(strID))
                                    End If
                                Next
                            ElseIf blnIsCommonStack Then
                                lsIdentifiedUnitKeys = mp.UnitIDsForStackPipe_(usp.ID_, datCurrentRead)
                                For Each strID As String In lsIdentifiedUnitKeys

                                    If mp.FindUnitStackPipe_(strID) IsNot Nothing Then
                                        lsOilUSPs.Add(mp.FindUnitStackPipe_(strID))
                                        lsIdentifiedPipeKeys = mp.PipeIDsForUnit_(strID, datCurrentRead)
                                        For Each pipeID As String In lsIdentifiedPipeKeys

                                            If mp.FindUnitStackPipe_(pipeID) IsNot Nothing Then
                                                If Not lsOilUSPs.Contains(mp.FindUnitStackPipe_(pipeID)) Then
                                                    lsOilUSPs.Add(mp.FindUnitStackPipe_(pipeID))
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If

                            'Once the applicabe unit/pipes are known, identify all other fuel times
                            lsOtherFuelTime = New List(Of String)
                            For Each oilUSP As IUnitStackPipe In lsOilUSPs
                                For Each msData As MonitoringSystemData In oilUSP.MonitoringSystemData
                                    If msData.IsGasFlowSystem_ OrElse msData.IsOilFlowSystem_ Then
                                        If msData.IsSystemActive(datCurrentRead) AndAlso msData.FuelCode_ <> thisFuelSys.FuelCode_ Then
                                            If diFuelTimeMS.ContainsKey(msData) Then
                                                lsOtherFuelTime.Add(diFuelTimeMS.Item(msData))
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                            otherFuelTimeKeys.SetValue(datCurrentRead, lsOtherFuelTime)
                        Next
                    End If
                    ' False means some history load failed, and FindFuelFlowToLoadData then
                    ' discards all of the data.
                    Return blnSuccess
                End If
            End Function

            ''' <summary>Transfers historic data into the main report.</summary>
            ''' <param name="mp">Monitoring Plan to work with.</param>
            ''' <param name="loadType">LoadableType of data to load.</param>
            ''' <param name="systemKeys">Dictionary with keys in the report DPADictionary pointing to data belonging to a specific monitoring system.</param>
            ''' <param name="systemUSPs">Dictionary with Unit/Pipe definitions belonging to the monitoring system.</param>
            ''' <param name="dataDPAs">Dictionary of the data to transfer from the history data to the DPADictionary.</param>
            ''' <param name="historicData">Historic data to load from.</param>
            ''' <param name="baselineStart">Date with the start of the hour of the baseline.</param>
            ''' <param name="finishDeadline">Date that is the last date the baseline data can be evaluated on.</param>
            ''' <param name="reportStart">Date with the first hour the data is actually used for the report.</param>
            ''' <returns>True if all desired data is loaded and False if some data was unable to be loaded.</returns>
            Private Function LoadDataFromHistory(ByVal mp As MonitoringPlan, _
                                                 ByVal loadType As LoadableType, _
                                                 ByVal systemKeys As Dictionary(Of MonitoringSystemData, String), _
                                                 ByVal systemUSPs As Dictionary(Of MonitoringSystemData, IUnitStackPipe), _
                                                 ByVal dataDPAs As Dictionary(Of String, IDPANumeric), _
                                                 ByVal historicData As HistoryData, _
                                                 ByVal baselineStart As Date, _
                                                 ByVal finishDeadline As Date, _
                                                 ByVal reportStart As Date) As Boolean
                Dim blnSuccess As Boolean = True

                'If we need data on the same system as our report analysis, see if the appropriate DPA can be found in the
                'history data, otherwise load it.
                '-----------------------------------------------------------------------------------------------------------
                For Each msSystem As MonitoringSystemData In systemKeys.Keys
                    Dim dataParam As HistoryLoadableHourlyParameter
                    ' The parameter matters only for loader calls. The key comes from systemKeys.
                    Select Case loadType
                        Case LoadableType.FuelRate
                            If msSystem.IsGasFlowSystem_() Then
                                dataParam = HistoryLoadableHourlyParameter.Gas_FlowRate
                            ElseIf msSystem.SystemTypeCode = SystemTypeCodeType.OILM Then
                                dataParam = HistoryLoadableHourlyParameter.Oil_MassFlowRate
                            ElseIf mp.ReportsAcidRainProgram_ Then
                                dataParam = HistoryLoadableHourlyParameter.Oil_MassFlowRate
                            Else
                                dataParam = HistoryLoadableHourlyParameter.Oil_MassFlowRate
                            End If
                        Case LoadableType.RateCode
                            If msSystem.IsGasFlowSystem_() Then
                                dataParam = HistoryLoadableHourlyParameter.Gas_FlowRateCode
                            ElseIf msSystem.SystemTypeCode = SystemTypeCodeType.OILM Then
                                dataParam = HistoryLoadableHourlyParameter.Oil_MassFlowRateCode
                            Else
                                dataParam = HistoryLoadableHourlyParameter.Oil_MassFlowRateCode
                            End If
                        Case LoadableType.HeatRate
                            If msSystem.IsGasFlowSystem_() Then
                                dataParam = HistoryLoadableHourlyParameter.Gas_HIRate
                            Else
                                dataParam = HistoryLoadableHourlyParameter.Oil_HIRate
                            End If
                        Case LoadableType.FuelTime
                            If msSystem.IsGasFlowSystem_() Then
                                dataParam = HistoryLoadableHourlyParameter.Gas_Time
                            Else
                                dataParam = HistoryLoadableHourlyParameter.Oil_Time
                            End If
                    End Select
                    ' The history key is the same string that indexes dataDPAs, so one key serves
                    ' both lookups.
                    Dim strCurDPA As String = systemKeys.Item(msSystem)
                    If historicData.DPAHistoryHourlyData.ContainsKey(strCurDPA) Then
                        Dim curDPA As IDPANumeric = TryCast(historicData.DPAHistoryHourlyData.Item(strCurDPA), IDPANumeric)
                        If curDPA Is Nothing Then
                            RaiseMessage(SeverityLevel.Warning, "BQAM-0298", "Unable to retrieve IDPANumeric for history key '" & strCurDPA & "'.")
                            blnSuccess = False
                        Else
                            TransferDataToFFTL(curDPA, dataDPAs.Item(strCurDPA))
                            ' When history starts after the baseline start, the gap before it is
                            ' filled from the loader.
                            If curDPA.BeginDate > baselineStart Then
                                'Load from the history loader if QA Certification is missing the start of the required DPA
                                Dim datFRDateStart As Date = baselineStart
                                Dim datFRDateEnd As Date = curDPA.BeginDate.AddHours(-1)
                                Try
                                    curDPA = TryCast(historicData.Loader.LoadHourlyData(mp.ORISCode_, systemUSPs.Item(msSystem).ID_, datFRDateStart, datFRDateEnd, systemKeys.Item(msSystem), False, dataParam, msSystem.FuelCode_), IDPANumeric)
                                Catch ex As Exception
                                    curDPA = Nothing
                                End Try

                                If curDPA IsNot Nothing Then
                                    TransferDataToFFTL(curDPA, dataDPAs.Item(strCurDPA))
                                Else
                                    blnSuccess = False
                                End If
                            End If
                        End If
                    ElseIf baselineStart < reportStart Then
                        'Large aggregation mojo -we are trying to figure out the data of a component with no historical records. Backtrack up to quarters ago
                        'to get the data - that should allow us to reconstruct a proper baseline to at least make the time analysis.
                        Dim datFRDateStart As Date = CalendarRoutines.GetFirstDateInQuarter(baselineStart)
                        Dim datFRDateEnd As Date = reportStart.AddHours(-1) 'Take the hour just before the start of the report data.
                        ' The cap is applied before the end is widened to the quarter end, so the
                        ' range can pass finishDeadline. Only hours inside the target series are
                        ' kept.
                        If datFRDateEnd > finishDeadline Then datFRDateEnd = finishDeadline
                        datFRDateEnd = CalendarRoutines.GetLastDateTimeInQuarter(datFRDateEnd)
                        Dim curDPA As IDPANumeric = Nothing
                        Try
                            curDPA = TryCast(historicData.Loader.LoadHourlyData(mp.ORISCode_, systemUSPs.Item(msSystem).ID_, datFRDateStart, datFRDateEnd, systemKeys.Item(msSystem), False, dataParam, msSystem.FuelCode_), IDPANumeric)
                        Catch ex As Exception
                            curDPA = Nothing
                        End Try

                        If curDPA IsNot Nothing Then
                            TransferDataToFFTL(curDPA, dataDPAs.Item(strCurDPA))
                        Else
                            blnSuccess = False
                        End If
                    End If
                Next
                ' One failed system makes the result False, even though the other systems' series
                ' stay filled.
                Return blnSuccess
            End Function

            ''' <summary>Transfer data from first to second IDPANumeric.</summary>
            ''' <param name="dpaReportData">DPA associated with the report to load data from.</param>
            ''' <param name="dpaFFTLData">DPA associated with the Fuel Flow-to-Load data to stick report data in.</param>
            Private Sub TransferDataToFFTL(ByVal dpaReportData As IDPANumeric, ByVal dpaFFTLData As IDPANumeric)
                Dim intCopyStart As Integer = -1
                Dim intCopyStop As Integer = -1
                Dim intOffset As Integer = 0

                ' Here the target begins inside the source, so copying starts at target index 0
                ' and reads the source from the target's begin. Example: a target of 06:00–11:00
                ' inside a source of 00:00–23:00 gives offset 6.
                If dpaFFTLData.BeginDate >= dpaReportData.BeginDate AndAlso dpaFFTLData.BeginDate <= dpaReportData.EndDate Then
                    intCopyStart = 0
                    intOffset = dpaReportData.IndexForTimestamp(dpaFFTLData.BeginDate)
                ElseIf dpaReportData.BeginDate <= dpaFFTLData.EndDate Then
                    intCopyStart = dpaFFTLData.IndexForTimestamp(dpaReportData.BeginDate)
                    intOffset = -intCopyStart
                End If

                If dpaFFTLData.EndDate >= dpaReportData.BeginDate AndAlso dpaFFTLData.EndDate <= dpaReportData.EndDate Then
                    intCopyStop = dpaFFTLData.Count - 1
                ElseIf dpaFFTLData.EndDate >= dpaReportData.EndDate Then
                    intCopyStop = dpaFFTLData.IndexForTimestamp(dpaReportData.EndDate)
                End If

                ' Nothing is copied unless both a start and a stop index were found.
                If intCopyStart >= 0 AndAlso intCopyStop >= 0 Then
                    For intIndex As Integer = intCopyStart To intCopyStop
                        ' Index arithmetic assumes both series share one hourly interval, and each
                        ' source value is cloned into the target. Example: a target of 00:00–23:00
                        ' and a source of 06:00–11:00 give start 6, offset -6 and stop 11, so
                        ' source[0..5] lands in target[6..11].
                        dpaFFTLData.SetValue(intIndex, dpaReportData.GetValue_Decimal(intIndex + intOffset).Clone)
                    Next
                End If
            End Sub

            ''' <summary>Simple list to identify what data is desired.</summary>
            Private Enum LoadableType
                FuelRate
                RateCode
                HeatRate
                FuelTime
            End Enum
        End Class

    End Module
End Namespace
