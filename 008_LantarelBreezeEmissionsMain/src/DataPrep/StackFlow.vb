' Builds the quarterly stack flow report parameters for each unit/stack in a monitoring plan, in
' two passes over the same report dictionary. PrepareData1 reads the raw hourly flow, CID, MID,
' bias and bypass arrays. It writes rounded values, bias factors, bias-adjusted values and an MODC
' for each operating hour, then adds these arrays to the report dictionary. PrepareData2 must run
' afterwards because it reads the MODC and bias-adjusted arrays saved by the first pass. It passes
' them to the shared substitution routine to fill missing hours and compute PMA, then rounds the
' adjusted values. RawKeysAndDPAs and ReportKeysAndDPAs hold the keys and arrays for one
' unit/stack and step, and refuse to prepare step 1 a second time.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
Public Class StackFlow

    ''' <summary>
    ''' The private constructor keeps callers from creating instances, so the class is used only
    ''' through its shared entry points.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Step 1 - Pre-MDS    "

    ''' <summary>
    ''' Combining results with And rather than AndAlso evaluates every call, so a failure on one
    ''' unit/stack still lets the rest be prepared; the result is True only when every unit/stack
    ''' succeeds.
    ''' </summary>
    Public Shared Function PrepareData1(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As DateTime, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
        ' Prepare report parameters for stack flow for each unit/stack
        Dim resultSoFar As Boolean = True
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
            resultSoFar = resultSoFar And PrepareData1_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData)
        Next usp
        Return resultSoFar
    End Function

    ''' <summary>
    ''' Returns True without preparing anything when no flow method covers the quarter or the
    ''' unit/stack never operates, so those cases are not failures. Report arrays are added to the
    ''' dictionary only at the end, after all preparation steps, so an early return adds nothing.
    ''' </summary>
    Private Shared Function PrepareData1_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As DateTime, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
        ' Prepare report parameters for stack flow for one unit/stack
        Dim resultSoFar As Boolean = True

        ' Check if monitoring method(s) are defined
        Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
        If Not usp.IsMonMethodDefined_(MonMethodCategory.Flow, firstDateInQuarter, lastDateInQuarter) Then
            Return resultSoFar
        End If

        Dim rawKD As New RawKeysAndDPAs
        Dim reportKD As New ReportKeysAndDPAs
        ' Both Setup calls always run, even when the first fails, so every missing or
        ' already-prepared array is reported in one pass before the method gives up.
        resultSoFar = resultSoFar And rawKD.Setup(mp, usp, firstDateInQuarter, rawHourlyData)
        resultSoFar = resultSoFar And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step1_PreMDS)
        If Not resultSoFar Then
            Return resultSoFar
        End If

        ' Skip this unit/stack if it has no op hours
        If Not reportKD.dpaUnitTime.IsAnyValueNonZero Then
            Return resultSoFar ' No need to prepare
        End If

        ' CID and MID are cloned before InitStackFlowDPAs, which replaces only the bias, value,
        ' adjusted value and MODC arrays, so the clones survive. Init must come before the
        ' value/MODC step because that step writes into the new arrays. The bypass step runs last
        ' so its MPF and MODC overwrite what was set earlier for bypass hours.
        resultSoFar = resultSoFar And Prepare1Flow_CIDAndMID(usp, rawKD, reportKD)

        reportKD.InitStackFlowDPAs()
        resultSoFar = resultSoFar And Prepare1Flow_ValueAndMODC(mp, usp, rawKD, reportKD)
        resultSoFar = resultSoFar And Prepare1Flow_UnmonitoredBypassHours(rawKD, reportKD)
        reportKD.SaveNewReportDPAs()

        Return resultSoFar
    End Function

    ''' <summary>
    ''' Copies the raw CID and MID arrays under the report keys so the report carries them hour by
    ''' hour; always returns True.
    ''' </summary>
    Private Shared Function Prepare1Flow_CIDAndMID(ByVal usp As IUnitStackPipe, ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
        Dim resultSoFar As Boolean = True

        ' Clone CID and MID to report DPA, to show if there was a change in CID or MID at the top of a given quarter. Note that changes in CID or MID (or methods) during a quarter cause an error condition (to be fixed in the Monitoring Plan software, e.g., Essentials)
        reportKD.dpaCID = rawKD.dpaCID.Clone(reportKD.keyCID)
        reportKD.dpaMID = rawKD.dpaMID.Clone(reportKD.keyMID)

        Return resultSoFar
    End Function

    ''' <summary>
    ''' For each operating hour, stores the raw flow rounded to the nearest thousand, the bias
    ''' factor used, and the bias-adjusted value rounded the same way, then hands MODC assignment
    ''' and range limits to Prepare1Flow_CommonMODCs. Non-operating hours are not written.
    ''' </summary>
    Private Shared Function Prepare1Flow_ValueAndMODC(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
        ' Prepare hourly value & MODC for each unit/stack
        ' If flow value is invalid or missing or monitor code is invalid, set MODC = 99 (Missing) = data substitution. 
        ' Populate report value, bias-adjusted value and MODC parameters
        Dim resultSoFar As Boolean = True

        ' Prepare bias factor parameter, counting missing/invalid bias values as 1.000
        Dim iBiasMissingOrInvalid As Integer
        For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
            If reportKD.IsOpHour(i) Then
                Dim rawFlowRate As TermiteDecimal = rawKD.dpaVMC.GetValue_Decimal(i)
                ' Example: 12345678 becomes 12345.678, rounds to 12346 and is stored as 12346000.
                ' A null or zero raw value is not written to the value array.
                If Not rawFlowRate.IsNullOrZero Then
                    ' Adjust raw value from cf/hr to scf/hr, round to nearest integer
                    rawFlowRate.Value /= 1000
                    rawFlowRate = TermiteDecimal.Round(rawFlowRate, 0)
                    rawFlowRate.Value *= 1000
                    reportKD.dpaValue.SetValue(i, rawFlowRate)
                End If

                Dim biasFactor As TermiteDecimal = rawKD.dpaBias.GetValue_Decimal(i)
                ' A null, zero or below-1 bias factor is replaced by 1 and counted. For example,
                ' 0.987 is stored as 1 while 1.025 is kept. A single informational message after
                ' the loop reports the total.
                If biasFactor.IsNullOrZero Then
                    biasFactor.Value = 1
                    iBiasMissingOrInvalid += 1
                ElseIf biasFactor.Value < 1 Then
                    biasFactor.Value = 1
                    iBiasMissingOrInvalid += 1
                End If
                reportKD.dpaBias.SetValue(i, biasFactor)

                Dim rawFlowRateAdj As TermiteDecimal = TermiteDecimal.Null
                ' The adjusted value multiplies the already rounded flow by the bias and rounds
                ' again: 12346000 × 1.025 = 12654650, stored as 12655000. A zero flow is not null,
                ' so it gives an adjusted value of zero; a null flow leaves the adjusted value
                ' null.
                If Not rawFlowRate.IsNull Then
                    rawFlowRateAdj.Value = rawFlowRate.Value * biasFactor.Value
                    ' Adjust value from cf/hr to scf/hr, round to nearest integer
                    rawFlowRateAdj.Value /= 1000
                    rawFlowRateAdj = TermiteDecimal.Round(rawFlowRateAdj, 0)
                    rawFlowRateAdj.Value *= 1000
                End If
                reportKD.dpaValueAdj.SetValue(i, rawFlowRateAdj)
            End If
        Next i
        If (iBiasMissingOrInvalid > 0) Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, "BEM-0592", String.Format("Stack flow bias factor is missing or invalid for {0} hours. Used 1.000 instead.", iBiasMissingOrInvalid), _
              "Key=" & rawKD.dpaBias.Key)
        End If

        ' The value, adjusted value and MODC arrays passed here are the new report arrays, while
        ' the monitor codes are read from the raw VMC array for the same hour index.
        resultSoFar = resultSoFar And Prepare1Flow_CommonMODCs(mp, usp, rawKD.dpaVMC, reportKD.dpaValue, reportKD.dpaValueAdj, reportKD.dpaMODC, reportKD.dpaCID, reportKD.dpaMID, reportKD)

        Return resultSoFar
    End Function

    ''' <summary>
    ''' Rounds each nonzero value in the given array to the nearest thousand over operating hours;
    ''' e.g. 12654321 becomes 12654000. Null and zero values stay as they are. Step 2 uses it after
    ''' substitution.
    ''' </summary>
    Private Shared Sub RoundStackFlowValues(ByVal reportKD As ReportKeysAndDPAs, ByVal dpaValues As IDPANumeric)
        ' Adjust raw value from cf/hr to scf/hr, round to nearest integer
        For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
            If reportKD.IsOpHour(i) Then
                Dim tdValue As TermiteDecimal = dpaValues.GetValue_Decimal(i)
                If Not tdValue.IsNullOrZero Then
                    tdValue.Value /= 1000
                    tdValue = TermiteDecimal.Round(tdValue, 0)
                    tdValue.Value *= 1000
                    dpaValues.SetValue(i, tdValue)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Every operating hour starts as MissingDefault and keeps it unless the monitor code is good,
    ''' a primary or backup system is found for the MID, and the value is not null. Counters feed
    ''' one message per condition after the loop. Down codes, missing MIDs, unknown system types and
    ''' null values make the result False; low and high flows are only informational.
    ''' </summary>
    Private Shared Function Prepare1Flow_CommonMODCs(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal dpaRawVMC As IDPANumeric, ByVal dpaValue As IDPANumeric, ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, ByVal dpaCID As IDPA, ByVal dpaMID As IDPA, ByVal reportKD As ReportKeysAndDPAs) As Boolean
        ' If any hour's value is missing/invalid, then set MODC to missing (99)
        ' Set values to a range and set the associated MODCs, for the following exception conditions: 
        ' 1. < 1000 scf/hr: set value to 1000, use MODC 55
        ' 2. > F.S. range: set value to 2 * FSR, use MODC 20
        ' 3. monitor code = calibration error or maintenance: use MODC 20, bias-adjusted value capped at 2 * FSR
        Dim resultSoFar As Boolean = True

        ' Load any errors or missing-ness to raise 1 warning for the key
        Dim iDown As Integer
        Dim firstHourDown As DateTime
        Dim iMissing As Integer
        Dim iNull As Integer
        Dim firstHourNull As DateTime

        Dim iLowFlow As Integer
        Dim iHighFlow As Integer

        Dim iMIDNotFound As Integer
        Dim iSystemNotFound As Integer

        ' Use system type to check that system type's MODCs
        Dim dpaMonitoringSys As DPA(Of MonitoringSystemData) = usp.FindMonSystemsDPA_(dpaMID)
        For hourIndex As Integer = 0 To reportKD.dpaUnitTime.Count - 1
            If reportKD.IsOpHour(hourIndex) Then
                Dim modc As MODCFunctions.MODCEnum = MODCFunctions.MODCEnum.MissingDefault
                Dim mc As MCFunctions.MCEnum = dpaRawVMC.GetMC(hourIndex)

                ' Down codes are counted both as down and as missing, and the first such hour's
                ' timestamp is kept for the warning. Other non-good codes are counted only as
                ' missing. Both keep MissingDefault.
                If MCFunctions.IsMonitorCodeDown(mc) Then
                    iDown += 1
                    If iDown = 1 Then firstHourDown = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)
                    iMissing += 1
                ElseIf Not MCFunctions.IsMonitorCodeGood(mc) Then
                    iMissing += 1
                Else
                    Dim handled As Boolean = False

                    Dim ms As MonitoringSystemData = dpaMonitoringSys.GetValue(hourIndex)
                    ' An hour with no system, or with designation NONE, is treated as missing, and
                    ' handled makes it skip the value checks below.
                    If ms Is Nothing OrElse ms.SystemDesignationCode = SystemDesignationCodeType.NONE Then
                        iMIDNotFound += 1
                        iMissing += 1
                        handled = True
                    Else
                        ' P and PB map to PrimaryMonitor, RB and RM to RedundantBackup, and B to
                        ' NonRedundantBackup. Any other designation is counted as unknown and left
                        ' missing.
                        Select Case ms.SystemDesignationCode
                            Case SystemDesignationCodeType.P, SystemDesignationCodeType.PB
                                modc = MODCFunctions.MODCEnum.PrimaryMonitor
                            Case SystemDesignationCodeType.RB, SystemDesignationCodeType.RM
                                modc = MODCFunctions.MODCEnum.RedundantBackup
                            Case SystemDesignationCodeType.B
                                modc = MODCFunctions.MODCEnum.NonRedundantBackup
                            Case Else
                                iSystemNotFound += 1
                                iMissing += 1
                                handled = True
                        End Select
                    End If

                    If Not handled Then
                        Dim rawFlowRate As TermiteDecimal = dpaValue.GetValue_Decimal(hourIndex)
                        ' A good code with a null value keeps MissingDefault, and the first such
                        ' hour is kept for the warning.
                        If rawFlowRate.IsNull Then
                            iNull += 1
                            If iNull = 1 Then firstHourNull = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)
                            modc = MODCFunctions.MODCEnum.MissingDefault
                            iMissing += 1
                            handled = True
                        End If
                    End If

                    If Not handled Then
                        Dim rawFlowRate As TermiteDecimal = dpaValue.GetValue_Decimal(hourIndex)
                        ' Values under 1000, including negatives, are raised to 1000 in both
                        ' arrays with the detection-limit MODC. rawFlowRate keeps the number read
                        ' before this write, so the range comparison below still sees the original
                        ' value.
                        If rawFlowRate.Value < 1000 Then
                            iLowFlow += 1
                            dpaValue.SetValue(hourIndex, 1000)
                            dpaValueAdj.SetValue(hourIndex, 1000)
                            modc = MODCFunctions.MODCEnum.SubstitutedLessThanOrEqualDetectionLimit
                        End If

                        ' The full-scale range comes from the high-scale flow span for the hour.
                        ' Without span data, or with a zero range, neither span limit is applied.
                        Dim flowSpanData As MonitoringSpanData = reportKD.dpaMonSpan.GetValue(hourIndex)
                        Dim flowSpan As TermiteDecimal = TermiteDecimal.Null
                        If Not flowSpanData Is Nothing Then
                            flowSpan = flowSpanData.FlowFullScaleRange_
                        End If

                        ' Calibration-error and maintenance codes always get the greater-than-span
                        ' MODC, replacing a low-flow MODC set just above, and only the adjusted
                        ' value is capped: with range 500000, 1200000 becomes 1000000 while the
                        ' unadjusted value stays. Otherwise a value above the range sets both
                        ' arrays to twice the range, so 600000 against 500000 becomes 1000000.
                        If mc = MCFunctions.MCEnum.CalibrationError OrElse mc = MCFunctions.MCEnum.MaintenanceOrRepair Then
                            modc = MODCFunctions.MODCEnum.SubstitutedGreaterThanOrEqualSpanDefault
                            If Not flowSpan.IsNullOrZero AndAlso dpaValueAdj.GetValue_Decimal(hourIndex).Value > flowSpan.Value * 2 Then
                                dpaValueAdj.SetValue(hourIndex, flowSpan.Value * 2)
                            End If
                        ElseIf Not flowSpan.IsNullOrZero AndAlso rawFlowRate.Value > flowSpan.Value Then
                            dpaValue.SetValue(hourIndex, flowSpan.Value * 2)
                            dpaValueAdj.SetValue(hourIndex, flowSpan.Value * 2)
                            modc = MODCFunctions.MODCEnum.SubstitutedGreaterThanOrEqualSpanDefault
                        End If
                    End If
                End If

                ' An MODC is written for every operating hour. The high-flow count includes each
                ' hour that ends with the greater-than-span MODC, whether it came from the
                ' calibration/maintenance branch or from the range check.
                dpaMODC.SetValue(hourIndex, modc)
                If modc = MODCFunctions.MODCEnum.SubstitutedGreaterThanOrEqualSpanDefault Then
                    iHighFlow += 1
                End If
            End If
        Next hourIndex

        ' Raise any exception MODC conditions
        If iDown > 0 Then
            ' Warnings below set the result to False, and the informational messages do not. The
            ' missing count also includes down, null, MID and system-type hours, so one hour can
            ' appear in two messages.
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0593", String.Format( _
              "Stack flow monitor code is down for {0} hours, but the unit/stack operating time is > 0. Data will be substituted for these hours. First occurrence at {1}.", _
              iDown, firstHourDown), "Key=" & dpaRawVMC.Key)
            resultSoFar = False
        End If
        If iMissing > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, "BEM-0594", _
              String.Format("Stack flow data is invalid for {0} hours. Data will be substituted for these hours.", iMissing), _
              "Key=" & dpaValue.Key)
        End If
        If iLowFlow > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, "BEM-0595", _
              String.Format("Stack flow is less than 1000 scfh for {0} hours. Reported 1000 scfh (using MODC 55) for these hours.", iLowFlow), "Key=" & dpaValue.Key)
        End If
        If iHighFlow > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, "BEM-0596", _
              String.Format("Stack flow exceeded the full scale range for {0} hours. Reported 200% of full-scale range (using MODC 20) for these hours.", iHighFlow), "Key=" & dpaValue.Key)
        End If

        If iMIDNotFound > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0597", _
              String.Format("Stack flow MID is not defined in the monitoring plan for {0} hours. Data will be substituted for these hours.", iMIDNotFound), _
              "Key=" & dpaMID.Key)
            resultSoFar = False
        End If
        If iSystemNotFound > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0598", _
              String.Format("Stack flow monitoring system type is unknown for {0} hours. Data will be substituted for these hours.", iSystemNotFound), _
              "Key=" & dpaMID.Key)
            resultSoFar = False
        End If
        If iNull > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0599", _
              String.Format("Stack flow is Null for {0} hours, but the monitor code is valid. Data will be substituted for these hours. First occurrence at {1}.", iNull, firstHourNull), _
              "Key=" & dpaRawVMC.Key)
            resultSoFar = False
        End If

        Return resultSoFar
    End Function

    ''' <summary>
    ''' For operating hours flagged as bypass, reports the MPF from the span data as the adjusted
    ''' value with the MonitorPlan MODC, overwriting what the earlier steps wrote there; the
    ''' unadjusted value array is left alone. Without a raw bypass array nothing changes and the
    ''' result is True.
    ''' </summary>
    Private Shared Function Prepare1Flow_UnmonitoredBypassHours(ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
        ' Prepare MODC for missing/unmonitored flow for bypass hours
        Dim resultSoFar As Boolean = True

        ' If bypass is not used, don't change MODC
        If (rawKD.dpaBypass Is Nothing) Then
            Return resultSoFar
        End If

        Dim iBypass As Integer
        Dim iBypassMissingMPF As Integer
        For hourIndex As Integer = 0 To reportKD.dpaUnitTime.Count - 1
            If reportKD.IsOpHour(hourIndex) Then
                ' Any nonzero bypass value converts to True, so any nonzero flag counts as a
                ' bypass hour.
                If Convert.ToBoolean(rawKD.dpaBypass.GetValue_Decimal(hourIndex).Value) Then
                    iBypass += 1

                    ' Retrieve MPF from Mon Span data and report it; raise error if MPF is missing
                    Dim co2MPF As TermiteDecimal = TermiteDecimal.Null
                    Dim span As MonitoringSpanData = reportKD.dpaMonSpan.GetValue(hourIndex)
                    If Not span Is Nothing Then
                        co2MPF = span.MPFValue_
                    End If
                    ' A null or zero MPF leaves the hour's earlier adjusted value and MODC in
                    ' place, counts the hour, and makes the result False.
                    If Not co2MPF.IsNullOrZero Then
                        reportKD.dpaValueAdj.SetValue(hourIndex, co2MPF)
                        reportKD.dpaMODC.SetValue(hourIndex, MODCFunctions.MODCEnum.MonitorPlan)
                    Else
                        iBypassMissingMPF += 1
                        resultSoFar = False
                    End If
                End If
            End If
        Next hourIndex
        ' This count message is raised whenever a bypass array exists, even when no hour was
        ' bypassed.
        MessageRaising.RaiseMessage(SeverityLevel.Information, "BEM-0600", String.Format("Unmonitored bypass stack was used and MPF reported for {0} hours.", iBypass), "Key=" & rawKD.dpaVMC.Key)
        If iBypassMissingMPF > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0601", String.Format("Stack flow MPF is missing or invalid for {0} hours. Could not correctly report MPF for these hours (unmonitored bypass stack was used).", iBypassMissingMPF), "Key=" & rawKD.dpaVMC.Key)
            resultSoFar = False
        End If

        Return resultSoFar
    End Function

#End Region 'Prepare Step 1 - Pre-MDS Data

#Region "Step 2 - Apply Substitute Data Approach to Method and Missing Conditions "

    ''' <summary>
    ''' Runs step 2 for each unit/stack, again evaluating every call. It relies on the MODC and
    ''' bias-adjusted arrays that PrepareData1 must already have added to the same dictionary.
    ''' </summary>
    Public Shared Function PrepareData2(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
        ' Prepare report parameters for stack flow for each unit/stack
        Dim resultSoFar As Boolean = True
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
            resultSoFar = resultSoFar And PrepareData2_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, history)
        Next usp
        Return resultSoFar
    End Function

    ''' <summary>
    ''' Uses the same early returns as step 1 for an undefined method, failed setup or no operating
    ''' time. Only the PMA array is newly created and saved in this step. The bias-adjusted value
    ''' and MODC arrays loaded from step 1 go through substitution and then rounding.
    ''' </summary>
    Private Shared Function PrepareData2_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
        ' Prepare report parameters for one unit/stack: First calculate PMA, and then perform substitute data calculations if needed

        ' Check if monitoring method(s) are defined
        Dim resultSoFar As Boolean = True
        Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
        If Not usp.IsMonMethodDefined_(MonMethodCategory.Flow, firstDateInQuarter, lastDateInQuarter) Then
            Return resultSoFar
        End If

        Dim reportKD As New ReportKeysAndDPAs
        resultSoFar = resultSoFar And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step2_MDS)
        If Not resultSoFar Then
            Return resultSoFar
        End If

        ' Skip the unit/stack if it has no op hours
        If Not reportKD.dpaUnitTime.IsAnyValueNonZero Then
            Return resultSoFar
        End If

        reportKD.InitStackFlowDPAs()
        resultSoFar = resultSoFar And Prepare2PMAAndSubstituteData(mp, usp, reportKD, history)
        RoundStackFlowValues(reportKD, reportKD.dpaValueAdj)    ' Substituted values are compared to Detection Limit (1000)

        reportKD.SaveNewReportDPAs()

        Return resultSoFar
    End Function


    ''' <summary>
    ''' Finds the first operating hour whose MODC is Invalid99 and checks the MDP start dates. It
    ''' then passes the unit time, PMA, bias-adjusted value and MODC arrays with the history to the
    ''' shared standard routine, along with the start date and whether any missing hour was found.
    ''' </summary>
    Private Shared Function Prepare2PMAAndSubstituteData(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal reportKD As ReportKeysAndDPAs, ByVal history As HistoryData) As Boolean
        ' Calculates PMA and Substitutes Missing data for stack flow. PMA/SubstData calcs are performed
        ' on the report DPAs

        ' Missing Data Substitution Algorithms, and Actual Concentration Calculations
        Dim resultSoFar As Boolean = True

        Dim firstHour As DateTime = reportKD.dpaUnitTime.BeginDate
        Dim lastHour As DateTime = reportKD.dpaUnitTime.EndDate

        Dim hasMissingData As Boolean
        Dim firstMissingDataHr As DateTime
        Dim refMODC As IDPANumeric = reportKD.dpaMODC

        ' The loop stops at the first match, so firstMissingDataHr is the earliest such hour. A
        ' null MODC is read as zero and never matches.
        For hourIndex As Integer = 0 To refMODC.Count - 1
            If reportKD.IsOpHour(hourIndex) Then
                If refMODC.GetValue_Decimal(hourIndex).ValueOrZero = MODCFunctions.MODCEnum.Invalid99 Then
                    hasMissingData = True
                    firstMissingDataHr = refMODC.TimestampForIndex(hourIndex)
                    Exit For
                End If
            End If            ' Is hour in quarter?
        Next hourIndex            ' MODC loop, looking for first missing data hour

        refMODC = Nothing

        ' Make sure that evaluation of substitute data is prepared to handle only one MDP start date (else raise an error)
        Dim mdpStartDates As MDPStartDateList = usp.MDPStartDates_.Flow
        Dim mdpStartDate As DateTime = mdpStartDates.EarliestDate
        ' Any count other than exactly one raises an error and makes the result False, but
        ' processing continues with the earliest date.
        If mdpStartDates.Count <> 1 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0602", "Software is not prepared to handle multiple MDP start dates. May not calculate PMA correctly for stack flow. May not substitute missing stack flow data correctly.", "Key=" & reportKD.dpaMODC.Key)
            resultSoFar = False
        End If

        ' No data prior to the MDP start date is substituted
        If mdpStartDate > firstMissingDataHr Then
            If hasMissingData Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BEM-0603", String.Format("Cannot substitute missing stack flow data prior to the MDP start date ({0}). However, the first hour of missing data is {1}. No data prior to the MDP start date will be substituted.", mdpStartDate.ToString, firstMissingDataHr.ToString), "Key=" & reportKD.dpaValueAdj.Key)
                firstMissingDataHr = mdpStartDate
            End If
        End If

        ' There is no explicit data element for the substitution algorithm at this time; use the standard algorithm.
        Dim mdsAlgorithm As SubstituteDataCodeType = SubstituteDataCodeType.Standard75PercentPlusSpanCheck

        ' Calculate the PMA based on the substitution algorithm
        If mdsAlgorithm = SubstituteDataCodeType.Standard75PercentPlusSpanCheck Then
            ' The result is combined with And, so an earlier start-date error still leaves the
            ' overall result False even when substitution succeeds.
            resultSoFar = resultSoFar And DataSubst.PreparePMAAndSubstituteData_NOxFlow_Standard75(mp, usp, _
              reportKD.dpaUnitTime, reportKD.dpaPMA, reportKD.dpaValueAdj, reportKD.dpaMODC, Nothing, history, _
              HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC, mdpStartDate, hasMissingData)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0604", "Can't substitute missing stack flow data because the specified missing data procedure is not implemented or recognized.", "SubstituteDataCode=" & FirstEnumName(mdsAlgorithm))
            Return False
        End If

        Return resultSoFar
    End Function

#End Region 'Prepare Step 2 - Missing Data Substitution

#Region "Member variables"

    ''' <summary>
    ''' Holds the raw input keys and arrays for one unit/stack during step 1. Each key is built from
    ''' ORISCode_, the unit/stack ID and the raw parameter, and each array is looked up by that key
    ''' and may be Nothing.
    ''' </summary>
    Private Class RawKeysAndDPAs
        Public keyBypass, keyVMC, keyCID, keyMID, keyBias As String
        Public dpaBypass As IDPANumeric
        Public dpaVMC As IDPANumeric
        Public dpaCID, dpaMID As IDPA
        Public dpaBias As IDPANumeric

        Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As DateTime, ByVal rawHourlyData As DPADictionary) As Boolean
            ' Populate Raw key and DPA member variables
            Dim resultSoFar As Boolean = True

            keyBypass = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), usp.ID_(), BreezeHourlyParameterEnum.Unit_FlowBypass, Nothing)
            keyVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), usp.ID_(), BreezeHourlyParameterEnum.Flow_VMC, Nothing)
            keyCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), usp.ID_(), BreezeHourlyParameterEnum.Flow_CID, Nothing)
            keyMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), usp.ID_(), BreezeHourlyParameterEnum.Flow_MID, Nothing)
            keyBias = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), usp.ID_(), BreezeHourlyParameterEnum.Flow_Bias, Nothing)

            ' dpaBypass may be Nothing without error because the bypass step treats a missing
            ' array as no bypass. The VMC, CID, MID and bias arrays each raise their own error
            ' when absent, and all four are checked so every missing one is reported.
            dpaBypass = rawHourlyData.ItemOrNothing(keyBypass)
            dpaVMC = rawHourlyData.ItemOrNothing(keyVMC)
            dpaCID = rawHourlyData.ItemOrNothing(keyCID)
            dpaMID = rawHourlyData.ItemOrNothing(keyMID)
            dpaBias = rawHourlyData.ItemOrNothing(keyBias)

            ' Message for each missing raw data DPA
            If dpaVMC Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0575", "Stack flow VMC data does not exist.", "Key=" & keyVMC)
                resultSoFar = False
            End If
            If dpaCID Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0576", "Stack flow CID data does not exist.", "Key=" & keyCID)
                resultSoFar = False
            End If
            If dpaMID Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0577", "Stack flow MID data does not exist.", "Key=" & keyMID)
                resultSoFar = False
            End If
            If dpaBias Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0578", "Stack flow bias data does not exist.", "Key=" & keyBias)
                resultSoFar = False
            End If

            Return resultSoFar
        End Function
    End Class

    ''' <summary>
    ''' Holds the report-side keys and arrays for one unit/stack and one step. It keeps the report
    ''' dictionary and the step so InitStackFlowDPAs and SaveNewReportDPAs act on the arrays that
    ''' belong to that step, and it exposes IsOpHour as its default property.
    ''' </summary>
    Friend Class ReportKeysAndDPAs
        Public keyUnitTime, keyCID, keyMID As String
        Public keyPMA, keyBias, keyValue, keyValueAdj, keyMODC As String
        Public dpaUnitTime As IDPANumeric
        Public dpaCID As IDPA
        Public dpaMID As IDPA
        Public dpaPMA As IDPANumeric
        Public dpaBias As IDPANumeric
        Public dpaValue As IDPANumeric
        Public dpaValueAdj As IDPANumeric
        Public dpaMODC As IDPANumeric

        Public dpaMonSpan As DPA(Of MonitoringSpanData)

        Private mReportHourlyData As DPADictionary
        Private mStepNumber As KDStep

        ''' <summary>
        ''' An hour counts as operating only when its unit time is greater than zero. A null unit
        ''' time is read as zero, so every loop in this class skips such hours.
        ''' </summary>
        Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
            Get
                Return dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0
            End Get
        End Property

        ''' <summary>
        ''' Builds all report keys, loads whichever arrays already exist in the dictionary and
        ''' checks them against the step. A missing unit time array is an error in every step.
        ''' </summary>
        Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary, ByVal stepNumber As KDStep) As Boolean
            ' Populate report key and DPA member variables
            Dim resultSoFar As Boolean = True

            Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            ' Save arguments in member variables for later use
            mReportHourlyData = reportHourlyData
            mStepNumber = stepNumber

            ' Step 1.
            keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
            keyCID = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Flow_CID, Nothing)
            keyMID = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Flow_MID, Nothing)

            ' Step 2.
            keyPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Flow_PMA, Nothing)

            keyBias = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Flow_Bias, Nothing)
            keyValue = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Flow_Value, Nothing)
            keyValueAdj = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing)
            keyMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Flow_MODC, Nothing)

            dpaUnitTime = reportHourlyData.ItemOrNothing(keyUnitTime)
            If dpaUnitTime Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0579", "Unit/stack op time data is missing. Can't prepare stack flow data.", "Key=" & keyUnitTime)
                resultSoFar = False
            End If

            dpaCID = reportHourlyData.ItemOrNothing(keyCID)
            dpaMID = reportHourlyData.ItemOrNothing(keyMID)
            dpaPMA = reportHourlyData.ItemOrNothing(keyPMA)
            dpaBias = reportHourlyData.ItemOrNothing(keyBias)
            dpaValue = reportHourlyData.ItemOrNothing(keyValue)
            dpaValueAdj = reportHourlyData.ItemOrNothing(keyValueAdj)
            dpaMODC = reportHourlyData.ItemOrNothing(keyMODC)


            ' In step 1, any CID, MID, bias, value, adjusted value or MODC array that is already
            ' present is an error. The caller then returns before SaveNewReportDPAs would add a
            ' second entry under the same key.
            If stepNumber = KDStep.Step1_PreMDS Then
                If Not dpaCID Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0580", "Stack flow CID data has already been prepared.", "Key=" & keyCID)
                    resultSoFar = False
                End If
                If Not dpaMID Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0581", "Stack flow MID data has already been prepared.", "Key=" & keyMID)
                    resultSoFar = False
                End If
                If Not dpaBias Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0582", "Stack flow bias data has already been prepared.", "Key=" & keyBias)
                    resultSoFar = False
                End If
                If Not dpaValue Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0583", "Stack flow data has already been prepared.", "Key=" & keyValue)
                    resultSoFar = False
                End If
                If Not dpaValueAdj Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0585", "Stack flow bias-adjusted data has already been prepared.", "Key=" & keyValueAdj)
                    resultSoFar = False
                End If
                If Not dpaMODC Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0584", "Stack flow MODC data has already been prepared.", "Key=" & keyMODC)
                    resultSoFar = False
                End If
            End If

            ' The PMA check and the span load compare the step's numeric value with 20 and 40, so
            ' which steps they cover depends on the values defined in KDStep.
            If stepNumber <= 20 Then
                If Not dpaPMA Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0586", "Stack flow PMA data has already been prepared.", "Key=" & keyPMA)
                    resultSoFar = False
                End If
            End If

            If stepNumber < 40 Then
                ' The high-scale flow span data loaded here supplies both the full-scale range
                ' used for the span limits and the MPF used for bypass hours.
                dpaMonSpan = usp.GetMonitoringSpanDPAForQuarter_(firstDateInQuarter, SpanComponentTypeCodeType.Flow, SpanScaleCodeType.HighScale)
            End If

            Return resultSoFar
        End Function

        ''' <summary>
        ''' In step 1 this replaces the bias, value, adjusted value and MODC arrays with new ones
        ''' starting at the unit time's begin date, using 3 rounding digits for bias and 0 for the
        ''' flow values. In step 2 it creates only the PMA array, with 1 rounding digit. CID and MID
        ''' are left as the caller set them.
        ''' </summary>
        Public Sub InitStackFlowDPAs()
            ' If defined for this step, Initialize new report DPAs (parameters)
            If mStepNumber = KDStep.Step1_PreMDS Then
                dpaBias = New DPANumeric(Of TermiteDecimal)("BEM-0587", dpaUnitTime.BeginDate, keyBias)
                dpaBias.RoundingDigits = 3
                dpaValue = New DPANumeric(Of TermiteDecimal)("BEM-0588", dpaUnitTime.BeginDate, keyValue)
                dpaValue.RoundingDigits = 0
                dpaValueAdj = New DPANumeric(Of TermiteDecimal)("BEM-0589", dpaUnitTime.BeginDate, keyValueAdj)
                dpaValueAdj.RoundingDigits = 0
                dpaMODC = New DPANumeric(Of Integer)("BEM-0590", dpaUnitTime.BeginDate, keyMODC)
            End If
            If mStepNumber = KDStep.Step2_MDS Then
                dpaPMA = New DPANumeric(Of TermiteDecimal)("BEM-0591", dpaUnitTime.BeginDate, keyPMA)
                dpaPMA.RoundingDigits = 1
            End If
        End Sub

        ''' <summary>
        ''' Adds to the report dictionary only the arrays this step created or cloned, skipping any
        ''' that are Nothing. Step 2 adds only PMA, so this must be called once per step, after all
        ''' writes to those arrays.
        ''' </summary>
        Public Sub SaveNewReportDPAs()
            ' If defined for this step, Save new report DPAs (parameters) to output report dictionary
            If mStepNumber = KDStep.Step1_PreMDS Then
                If Not dpaCID Is Nothing Then mReportHourlyData.Add(dpaCID.Key, dpaCID)
                If Not dpaMID Is Nothing Then mReportHourlyData.Add(dpaMID.Key, dpaMID)
                If Not dpaBias Is Nothing Then mReportHourlyData.Add(dpaBias.Key, dpaBias)
                If Not dpaValue Is Nothing Then mReportHourlyData.Add(dpaValue.Key, dpaValue)
                If Not dpaValueAdj Is Nothing Then mReportHourlyData.Add(dpaValueAdj.Key, dpaValueAdj)
                If Not dpaMODC Is Nothing Then mReportHourlyData.Add(dpaMODC.Key, dpaMODC)
            End If
            If mStepNumber = KDStep.Step2_MDS Then
                If Not dpaPMA Is Nothing Then mReportHourlyData.Add(dpaPMA.Key, dpaPMA)
            End If
        End Sub

    End Class

#End Region

End Class
End Namespace
