' Builds the unit-level hourly arrays used by the Appendix D fuel-based methods: heat input rate
' and total heat input, the unit Fd or Fc factor, SO2 mass rate and the hourly fuel code. Each
' public entry point walks the units, stacks and pipes of the monitoring plan and calls a per-unit
' worker. The worker reads per-fuel and per-pipe hourly arrays from the reported dictionary, and
' for formula F-21D also from the raw dictionary, combines them hour by hour over the unit's
' operating hours, and adds new arrays back into the reported dictionary. The nested helper
' classes build dictionary keys and look up those arrays, raising numbered messages when an
' expected array is absent. Later steps read arrays that earlier steps add, so
' PrepareHIRateAndTotal has to run before the F-factor entry points if proration is to use unit
' heat input. Workers return success flags that callers combine with a non-short-circuit And, so
' processing carries on past a failed unit.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.DataImport.BreezeHourlyParameterEnum
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlMonPlan.EquationCodeType
Imports Lantarel.Breeze.XmlMonPlan.FormulaCategory
Imports Lantarel.Breeze.XmlMonPlan.MonMethodCategory
Imports Lantarel.Breeze.XmlMonPlan.SystemTypeCodeType


Namespace Lantarel.Breeze.EmissionsMain.DataPrep
Public Class AppendixDUnit

    ''' <summary>
    ''' The private constructor keeps code outside the class from creating instances, so all of the
    ''' class's own work goes through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Selects each unit, stack or pipe whose plan defines HI_AD or HI_ADCALC at any time between
    ''' the first date and the quarter end derived from it. For each one it computes the hourly heat
    ''' input rate and total, then checks the rates against the unit's maximum capacity. The result
    ''' is False if any unit failed, but every selected unit is still processed.
    ''' </summary>
    Public Shared Function PrepareHIRateAndTotal(ByVal mp As MonitoringPlan, _
            ByVal firstDateInQuarter As DateTime, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary, _
            ByVal rawHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True

        Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

            If usp.IsMonMethodDefined_(HI_AD, firstDateInQuarter, lastDateInQuarter) _
                    OrElse usp.IsMonMethodDefined_(HI_ADCALC, firstDateInQuarter, lastDateInQuarter) Then

                ' The order of these two calls matters: the max-rate check loads the unit heat
                ' input rate array from reportHourlyData, and that array exists only after the
                ' first call has added it. Using And rather than AndAlso keeps the second call
                ' running even after the first one fails.
                success = success And PrepareHIRateAndTotal_OneUnit(mp, usp, breezeHourlyConfigRecords, reportHourlyData, rawHourlyData)
                success = success And EvaluateHIRateAgainstUnitMaxHIRate_OneUnit(mp, usp, breezeHourlyConfigRecords, reportHourlyData)

            End If

        Next

        Return success

    End Function

    ''' <summary>
    ''' Creates fresh unit heat input arrays, fills the hourly rate and formula ID through
    ''' CalculateHIRate_OneUnit, derives total heat input from them and adds five arrays to the
    ''' reported dictionary. Passing False to Setup makes it warn if any unit heat input array
    ''' already exists, which catches a unit being prepared a second time.
    ''' </summary>
    Private Shared Function PrepareHIRateAndTotal_OneUnit(ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary, _
            ByVal rawHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True

        ' First make sure that we haven't already processed this unit (for a previous fuel)
        ' and that we haven't yet prepared the heat input rate data.

        Dim unitKD As New UnitKeysAndDPAs

        success = success And unitKD.Setup(mp, usp, reportHourlyData, False, Nothing)

        ' InitHIDPAs starts every new array at the begin date of the unit op time array, so index
        ' i below addresses the same hour in all of them.
        unitKD.InitHIDPAs()

        success = success And CalculateHIRate_OneUnit(mp, usp, breezeHourlyConfigRecords, unitKD, reportHourlyData, rawHourlyData)

        ' Heat input for each operating hour is rate times op time. For example, a rate of 250.3
        ' mmBtu/hr over 0.75 hours gives 187.725, which RoundAllValues below brings to the one
        ' decimal place that InitHIDPAs set, 187.7. Non-operating hours are not written.
        For i As Integer = 0 To unitKD.dpaUnitTime.Count - 1

            ' unitKD(i) calls the default IsOpHour property, which is true when the unit op time
            ' for the hour is above zero.
            If unitKD(i) Then

                Dim unitOpTime As TermiteDecimal = unitKD.dpaUnitTime.GetValue_Decimal(i)
                Dim unitHIRate As TermiteDecimal = unitKD.dpaUnitHIRate.GetValue_Decimal(i)
                Dim unitHI As TermiteDecimal = unitHIRate * unitOpTime

                unitKD.dpaUnitHI.SetValue(i, unitHI)

            End If

        Next

        unitKD.dpaUnitHI.RoundAllValues()

        ' Adding these arrays publishes them for the max-rate check and the F-factor proration.
        ' The MODC array is published still holding the all-null values that InitHIDPAs gave it.
        reportHourlyData.Add(unitKD.dpaUnitHIRate.Key, unitKD.dpaUnitHIRate)
        reportHourlyData.Add(unitKD.dpaUnitHIRateFormulaID.Key, unitKD.dpaUnitHIRateFormulaID)
        reportHourlyData.Add(unitKD.dpaUnitHIRateMODC.Key, unitKD.dpaUnitHIRateMODC)
        reportHourlyData.Add(unitKD.dpaUnitHI.Key, unitKD.dpaUnitHI)
        reportHourlyData.Add(unitKD.dpaUnitInvalidFuelCountForTTTT.Key, unitKD.dpaUnitInvalidFuelCountForTTTT)

        Return success

    End Function

    ''' <summary>
    ''' Fills the unit heat input rate and formula ID arrays hour by hour from two paths. The first
    ''' path uses per-fuel Appendix D rates from fuelKDs when HI_AD or HI_ADCALC is defined. The
    ''' second uses the F-21D split of a common pipe's heat input when formula F21D is defined. Each
    ''' operating fuel adds rate times fuel time to the hour's total. One operating fuel reports its
    ''' own rate, and several report the total divided by unit op time. Plan conflicts and missing
    ''' formulas raise messages and clear success, but only missing fuel or pipe data stops the
    ''' method early.
    ''' </summary>
    Private Shared Function CalculateHIRate_OneUnit(ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal unitKD As UnitKeysAndDPAs, _
            ByVal reportHourlyData As DPADictionary, _
            ByVal rawHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True
        ' These flags test the plan over the whole span of the unit op time array and only decide
        ' which arrays are loaded up front; each hour is checked again at its own timestamp inside
        ' the loop.
        Dim useAppD = usp.IsMonMethodDefined_(HI_AD, _
                unitKD.dpaUnitTime.BeginDate, unitKD.dpaUnitTime.EndDate)
        Dim useCems = usp.IsMonMethodDefined_(HI_ADCALC, _
                unitKD.dpaUnitTime.BeginDate, unitKD.dpaUnitTime.EndDate)
        Dim CEM = usp.IsMonMethodDefined_(HI_ADCALC, _
                unitKD.dpaUnitTime.BeginDate, unitKD.dpaUnitTime.EndDate)
        Dim useF21D = usp.IsFormulaDefined_(F21D, _
                unitKD.dpaUnitTime.BeginDate, unitKD.dpaUnitTime.EndDate)
        Dim fuelKDs As IList(Of FuelKeysAndDPAs) = Nothing
        If useAppD Or useCems Then
            ' Loads the fuel SOD code and heat input rate arrays for every fuel configured as a
            ' fuel op time item for this unit. A fuel whose op time is zero for every hour comes
            ' back with only dpaFuelTime loaded. This works because the loop below reads the other
            ' arrays only for hours when that fuel's op time is above zero.
            success = success And FuelKeysAndDPAs.GetKDsForAllFuels(mp, usp, unitKD.dpaUnitTime.BeginDate, _
                    breezeHourlyConfigRecords, _
                    reportHourlyData, _
                    True, True, False, False, False, False, False, fuelKDs)
        End If
        If useAppD OrElse useCems Then

            ' An empty list means no fuel op time item was configured or every fuel failed setup.
            ' The unit cannot be computed, so the method returns before filling any hour.
            If fuelKDs.Count = 0 Then

                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0353", _
                        "Can't calculate heat input for the unit using Appendix D. " _
                        + "Fuel DPAs are missing.", _
                        "Key=" & unitKD.keyUnitHIRate)

                Return False

            End If
        End If

        ' Get the raw fuel flow data, if needed.
        Dim rawFuelDPAs As USPFuelKeyDictionaryTree(Of RawFuelDPAs) = Nothing
        Dim pipeFuelDPAs As USPFuelKeyDictionaryTree(Of PipeFuelDPAs) = Nothing
        ' F-21D needs two trees. The first holds raw unit fuel flow and time, keyed by unit and
        ' fuel. The second holds the common pipe's reported heat input rate, time and SOD codes,
        ' keyed by pipe and fuel. Both trees are built from every common pipe in the plan, not
        ' only from the pipes serving this unit.
        If useF21D Then
            rawFuelDPAs = USPFuelKeyDictionaryTree(Of RawFuelDPAs).GetRawUnitFuelDataForF21D(mp, unitKD.dpaUnitTime.BeginDate, rawHourlyData)
            pipeFuelDPAs = USPFuelKeyDictionaryTree(Of PipeFuelDPAs).GetReportedPipeFuelDataForF21D(mp, unitKD.dpaUnitTime.BeginDate, reportHourlyData)
        End If
        If useF21D Then
            ' Count is the number of unit or pipe IDs in each tree, so a single entry anywhere in
            ' the plan is enough to pass this check.
            If rawFuelDPAs.Count = 0 OrElse pipeFuelDPAs.Count = 0 Then

                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0823", _
                        "Can't calculate heat input for the unit using formula F-21D.  " + _
                        "Unit/Pipe fuel data is missing.")

                Return False
            End If
        End If

        For i As Integer = 0 To unitKD.dpaUnitTime.Count - 1

            ' Only operating hours are filled. The same index i is used against the unit, fuel,
            ' raw and pipe arrays, so all of them must start at the same hour as the unit op time
            ' array.
            If unitKD.IsOpHour(i) Then

                Dim unitTimestamp As DateTime = unitKD.dpaUnitTime.TimestampForIndex(i)
                Dim unitOpTime As TermiteDecimal = unitKD.dpaUnitTime.GetValue_Decimal(i)

                ' The per-hour test lets a method that starts or ends inside the quarter apply
                ' only to the hours it covers. An hour with F-21D defined counts as active even
                ' when no Appendix D method is defined for it.
                Dim thisMethodIsActive As Boolean = usp.IsMonMethodDefined_(HI_AD, unitTimestamp) _
                        OrElse usp.IsMonMethodDefined_(HI_ADCALC, unitTimestamp)

                Dim thisMethodUsesF21D As Boolean = useF21D AndAlso usp.IsFormulaDefined_(F21D, unitTimestamp)

                If thisMethodUsesF21D Then
                    thisMethodIsActive = True
                End If

                ' If HI_CEM is also defined in the same hour, an error is raised, but the hour is
                ' still computed from fuel data.
                If thisMethodIsActive Then
                    If usp.IsMonMethodDefined_(HI_CEM, unitTimestamp) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0354", _
                                "The monitoring plan indicates that heat input is determined using both " _
                                + "Appendix D and CEM. Software is not prepared to handle this.", _
                                "TStamp=" & CStr(unitTimestamp), _
                                "Key=" & unitKD.keyUnitHIRate)

                        success = False

                    End If
                End If

                ' These accumulators are reset for every hour. calculatedUnitHeatInputRateH ends
                ' up holding the rate of the last operating fuel seen, and that is the value the
                ' single-fuel case reports.
                Dim activeFuelCount As Integer = 0
                Dim totalUnitHIForTheHour As TermiteDecimal = 0D
                Dim unitFuelHI As TermiteDecimal = 0D
                Dim calculatedUnitHeatInputRateH As TermiteDecimal = 0D
                Dim calculatedUnitHeatInputRate As TermiteDecimal = 0D
                Dim heatInputFormulaID As String = Nothing
                ' Unit heat input rate using F-21D

                If thisMethodUsesF21D Then
                    ' For each fuel that the unit has raw data for, the first pipe serving the
                    ' unit that reports the same fuel becomes the common pipe, and its heat input
                    ' rate and fuel time for the hour are taken. A second pipe with that fuel
                    ' raises BEM-0908 and clears success, but the first pipe's values are kept.
                    Dim pipeIDs As List(Of String) = mp.PipeIDsForUnit_(usp.ID_, unitTimestamp)
                    For Each fuel As String In rawFuelDPAs(usp.ID_).Fuels
                        Dim commonPipeID As String = ""
                        Dim pipeFuelHeatRate As New TermiteDecimal
                        Dim pipeFuelTime As New TermiteDecimal
                        For Each pipeID As String In pipeIDs
                            If pipeFuelDPAs.ContainsUSPandFuel(pipeID, fuel) Then
                                If String.IsNullOrEmpty(commonPipeID) Then
                                    commonPipeID = pipeID
                                    pipeFuelHeatRate = pipeFuelDPAs.USPFuelItem(commonPipeID, fuel).dpaFuelHeatRate.GetValue_Decimal(i)
                                    pipeFuelTime = pipeFuelDPAs.USPFuelItem(commonPipeID, fuel).dpaFuelTime.GetValue_Decimal(i)
                                Else
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0908", _
                                            "Software is not prepared to handle multiple common pipes using the same fuel.")
                                    success = False
                                End If
                            End If
                        Next
                        ' Every unit on the common pipe that has raw data for this fuel adds flow
                        ' times fuel time to the shared denominator. This unit's own flow and time
                        ' are copied out separately for the numerator.
                        Dim unitIDs As List(Of String) = mp.UnitIDsForStackPipe_(commonPipeID, unitTimestamp)

                        Dim unitFuelFlow As New TermiteDecimal
                        Dim unitFuelTime As New TermiteDecimal
                        Dim thisUnitFuelFlow As New TermiteDecimal
                        Dim thisUnitFuelTime As New TermiteDecimal
                        Dim flowTimesTimeSum As New TermiteDecimal

                        For Each unitID As String In unitIDs
                            If rawFuelDPAs.ContainsUSPandFuel(unitID, fuel) Then
                                unitFuelFlow = rawFuelDPAs.USPFuelItem(unitID, fuel).dpaFuelFlow.GetValue_Decimal(i)
                                unitFuelTime = rawFuelDPAs.USPFuelItem(unitID, fuel).dpaFuelTime.GetValue_Decimal(i)
                                If unitID = usp.ID_ Then
                                    thisUnitFuelFlow = unitFuelFlow.Clone()
                                    thisUnitFuelTime = unitFuelTime.Clone()
                                    ' Deal with multiple units sharing the same common pipe and fuel.
                                End If
                                ' GetValueOrDefault turns a null flow or time into zero, so a unit
                                ' with missing raw data for the hour adds nothing to the
                                ' denominator.
                                flowTimesTimeSum += unitFuelFlow.GetValueOrDefault() * unitFuelTime.GetValueOrDefault()
                            End If
                        Next
                        ' A unit that did not burn this fuel in the hour gets no share. Otherwise
                        ' its rate is the pipe's heat input split in proportion to flow. Take a
                        ' pipe rate of 600 and a pipe time of 1.0, with this unit at flow 300 for
                        ' 1.0 hour and another unit at flow 100 for 0.5 hours. This unit's rate is
                        ' 600 × 1.0 × 300 / 350 = 514.29, rounded to 514.3. The other unit gets
                        ' 171.4 for 0.5 hours, and 514.3 + 85.7 = 600.0.
                        If thisUnitFuelTime.GetValueOrDefault() > 0D Then
                            activeFuelCount += 1
                            calculatedUnitHeatInputRateH = (pipeFuelHeatRate.GetValueOrDefault() * pipeFuelTime.GetValueOrDefault() * thisUnitFuelFlow.GetValueOrDefault()) / flowTimesTimeSum.GetValueOrDefault()
                            calculatedUnitHeatInputRateH = TermiteDecimal.Round(calculatedUnitHeatInputRateH, 1)
                            unitFuelHI = calculatedUnitHeatInputRateH.Value * thisUnitFuelTime.Value
                            totalUnitHIForTheHour.Value += unitFuelHI.Value
                            ' The F-21D formula ID recorded here survives the multi-fuel branch
                            ' below, because that branch only fills an ID that is still empty.
                            heatInputFormulaID = usp.FindFormula_(F21D, unitTimestamp).FormulaID

                            ' The pipe's SOD codes decide whether this fuel counts toward the
                            ' hour's invalid fuel tally. Mass flow codes are read only for oil.
                            ' PipeFuelDPAs leaves either array as Nothing when the reported data
                            ' lacks it, and a missing array counts as no code.
                            Dim fFlowVolSODC As TermiteDecimal = TermiteDecimal.Null
                            Dim fFlowMassSODC As TermiteDecimal = TermiteDecimal.Null
                            Dim flowSODCDPA As IDPANumeric = pipeFuelDPAs.USPFuelItem(commonPipeID, fuel).dpaFuelFlowVolSODC
                            If flowSODCDPA IsNot Nothing Then fFlowVolSODC = flowSODCDPA.GetValue_Decimal(i)

                            flowSODCDPA = Nothing
                            If FuelCodes.IsOil(fuel) Then
                                flowSODCDPA = pipeFuelDPAs.USPFuelItem(commonPipeID, fuel).dpaFuelFlowMassSODC
                                If flowSODCDPA IsNot Nothing Then fFlowMassSODC = flowSODCDPA.GetValue_Decimal(i)
                            End If

                            ' A volumetric code counts when it is present and not 0. A mass code
                            ' counts only when it is present and neither 0 nor 2. Each counted
                            ' fuel adds one to the hour's value in dpaUnitInvalidFuelCountForTTTT,
                            ' starting from zero while the hour is still null.
                            If (fFlowVolSODC.HasValue AndAlso fFlowVolSODC.Value <> 0) _
                                    OrElse (fFlowMassSODC.HasValue AndAlso fFlowMassSODC.Value <> 0 AndAlso fFlowMassSODC.Value <> 2) Then
                                Dim invalidCount As TermiteDecimal = unitKD.dpaUnitInvalidFuelCountForTTTT.GetValue_Decimal(i)
                                unitKD.dpaUnitInvalidFuelCountForTTTT.SetValue(i, invalidCount.GetValueOrDefault() + 1D)
                            End If
                        End If
                    Next

                End If

                ' The Appendix D fuel path runs in every active hour where fuelKDs was loaded,
                ' including hours that also went through F-21D. In such hours both paths add to
                ' the same fuel count and the same total.
                If thisMethodIsActive Then
                    If fuelKDs IsNot Nothing Then
                        For Each fuelKD As FuelKeysAndDPAs In fuelKDs
                            Dim fuelOpTime As TermiteDecimal = fuelKD.dpaFuelTime.GetValue_Decimal(i)
                            If fuelOpTime.Value > 0D Then
                                activeFuelCount += 1
                                ' The fuel's reported heat input rate is used as it stands, and
                                ' its product with fuel op time is that fuel's heat input for the
                                ' hour.
                                calculatedUnitHeatInputRateH = fuelKD.dpaFuelHIRate.GetValue_Decimal(i)

                                unitFuelHI = calculatedUnitHeatInputRateH.Value * fuelOpTime.Value
                                totalUnitHIForTheHour.Value += unitFuelHI.Value
                                Dim sodCode As TermiteDecimal = fuelKD.dpaFuelFlowSODCode.GetValue_Decimal(i)
                                ' This follows the rule of the F-21D path: a present SOD code
                                ' other than 0 or 2 adds one to the hour's invalid fuel tally.
                                If sodCode.HasValue AndAlso sodCode.Value <> 0 AndAlso sodCode.Value <> 2 Then
                                    Dim invalidCount As TermiteDecimal = unitKD.dpaUnitInvalidFuelCountForTTTT.GetValue_Decimal(i)
                                    unitKD.dpaUnitInvalidFuelCountForTTTT.SetValue(i, invalidCount.GetValueOrDefault() + 1D)
                                End If
                            End If
                        Next
                    End If

                    ' There are three cases. With no operating fuel, the hour is left null and an
                    ' error is raised. With one fuel, that fuel's rate is reported rounded to 0.1.
                    ' With several fuels, the hour's total heat input is divided by unit op time.
                    ' For example, gas at 200 for 0.5 hours and oil at 300 for 0.25 hours total
                    ' 175, and with a unit op time of 0.5 the unit rate is 350.0.
                    If activeFuelCount < 1 Then

                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0355", _
                                $"Unit op time is {unitOpTime:0.00}, but all fuel op times are zero for the hour.", _
                                "TStamp=" & CStr(unitTimestamp), _
                                "Key=" & unitKD.keyUnitHIRate)

                        success = False

                        calculatedUnitHeatInputRate = TermiteDecimal.Null

                    ElseIf activeFuelCount = 1 Then
                        ' Here the formula ID is set only when the fuel came through F-21D; a
                        ' single Appendix D fuel leaves it Nothing.
                        calculatedUnitHeatInputRate = TermiteDecimal.Round(calculatedUnitHeatInputRateH, 1)
                    Else
                        calculatedUnitHeatInputRate = totalUnitHIForTheHour.Value / unitOpTime.Value
                        calculatedUnitHeatInputRate = TermiteDecimal.Round(calculatedUnitHeatInputRate, 1)

                        ' D-15A supplies the formula ID for the combined rate unless F-21D already
                        ' set one. If the plan lacks D-15A, an empty ID becomes ??? and an error
                        ' is raised, but the computed rate is still stored.
                        Dim fml As MonitoringFormulaData = usp.FindFormula_(D15A, unitTimestamp)
                        If fml IsNot Nothing Then
                            If String.IsNullOrEmpty(heatInputFormulaID) Then
                                heatInputFormulaID = fml.FormulaID
                            End If
                        Else
                            If String.IsNullOrEmpty(heatInputFormulaID) Then
                                heatInputFormulaID = "???"
                            End If
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0356", _
                                    "Software is using equation D-15A to calculate heat input rate for " _
                                    + "the unit, but the equation is not defined in the monitoring plan.", _
                                    "TStamp=" & unitTimestamp, _
                                    "Key=" & unitKD.keyUnitHIRate)
                            success = False
                        End If

                    End If

                    ' Set the unit HI rate DPA value
                    unitKD.dpaUnitHIRate.SetValue(i, calculatedUnitHeatInputRate)
                    ' Only active operating hours are written; every other hour keeps the initial
                    ' value of both arrays.
                    unitKD.dpaUnitHIRateFormulaID.SetValue(i, heatInputFormulaID)

                End If

            End If

        Next

        ' -----------------------------
        '    Return the function value.
        ' -----------------------------
        Return success

    End Function

    ''' <summary>
    ''' Compares each operating hour's unit heat input rate with the unit's maximum hourly heat
    ''' input capacity from the plan. Passing True to Setup skips the already-prepared checks,
    ''' because the rate array must exist by now. Only units with HI_AD defined in the array's span
    ''' are checked, so HI_ADCALC alone returns at once. Hours over the limit are split by whether
    ''' any operating fuel has SOD code 1, and each group gets a summary message at the end.
    ''' </summary>
    Private Shared Function EvaluateHIRateAgainstUnitMaxHIRate_OneUnit(ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True

        Dim unitKD As New UnitKeysAndDPAs
        success = success And unitKD.Setup(mp, usp, reportHourlyData, True, Nothing)

        Dim usedApD = usp.IsMonMethodDefined_(HI_AD, _
                unitKD.dpaUnitTime.BeginDate, unitKD.dpaUnitTime.EndDate)
        If Not usedApD Then Return success

        Dim fuelKDs As IList(Of FuelKeysAndDPAs) = Nothing
        success = success And FuelKeysAndDPAs.GetKDsForAllFuels(mp, usp, unitKD.dpaUnitTime.BeginDate, _
                breezeHourlyConfigRecords, _
                reportHourlyData, _
                True, False, False, False, False, False, False, fuelKDs)

        If fuelKDs.Count = 0 Then Return success

        ' The substitution count and its first timestamp feed the summary message. The timestamp
        ' is assigned only when the count reaches 1, so it is read only when the count is
        ' positive.
        Dim unitMaxHIRateExceededWithSubCount As Integer = 0
        Dim firstUnitMaxHIRateExceededWithSubHour As DateTime
        Dim unitMaxHIRateExceededWithoutSubCount As Integer = 0

        ' The loop bound comes from the rate array while op time comes from the unit time array.
        ' InitHIDPAs built the rate array from the unit time begin date, so both arrays line up
        ' hour for hour.
        For i As Integer = 0 To unitKD.dpaUnitHIRate.Count - 1

            Dim unitHIRateHadSub As Boolean = False

            If unitKD(i) Then

                Dim unitOpTime As TermiteDecimal = unitKD.dpaUnitTime.GetValue_Decimal(i)

                ' The first operating fuel with SOD code 1 marks the hour as substituted and ends
                ' the scan; fuels with zero op time are ignored.
                For Each fuelKD As FuelKeysAndDPAs In fuelKDs
                    Dim fuelOpTime As TermiteDecimal = fuelKD.dpaFuelTime.GetValue_Decimal(i)
                    If fuelOpTime.Value > 0D Then
                        If fuelKD.dpaFuelFlowSODCode.GetValue_Decimal(i).Value = 1D Then
                            unitHIRateHadSub = True
                            Exit For
                        End If
                    End If
                Next

                Dim unitHIRate As TermiteDecimal = unitKD.dpaUnitHIRate.GetValue_Decimal(i)

                ' A limit of 0 turns the check off. The limit stays 0 for stacks and pipes, for
                ' hours that no capacity record covers, and for records that have no maximum
                ' value.
                Dim unitMaxHIRate As Decimal = 0D
                If usp.IsUnit_ Then
                    Dim unitCapacity As UnitCapacityData = DirectCast(usp, UnitData).GetUnitCapacity_(unitKD.dpaUnitHIRate.TimestampForIndex(i))
                    If unitCapacity IsNot Nothing Then
                        unitMaxHIRate = unitCapacity.MaximumHourlyHeatInputCapacity_().GetValueOrDefault()
                    End If
                End If

                ' A null rate counts as zero, so it never exceeds the limit. For example, with a
                ' capacity of 500.0, a rate of 512.4 in an hour with SOD code 1 joins the
                ' substitution group and is passed to ReduceUnitHIRateToMax. Without that code,
                ' the hour gets its own BEM-0357 error.
                If unitHIRate.ValueOrZero > unitMaxHIRate AndAlso unitMaxHIRate <> 0D Then
                    If unitHIRateHadSub Then
                        unitMaxHIRateExceededWithSubCount += 1
                        If unitMaxHIRateExceededWithSubCount = 1 Then
                            firstUnitMaxHIRateExceededWithSubHour = unitKD.dpaUnitHIRate.TimestampForIndex(i)
                        End If
                        success = success And ReduceUnitHIRateToMax(mp, usp, breezeHourlyConfigRecords, reportHourlyData, i, unitMaxHIRate)
                    Else
                        unitMaxHIRateExceededWithoutSubCount += 1
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0357", $"Unit heat input rate ({unitHIRate} mmbtu/hr) exceeds the max unit heat input capacity ({unitMaxHIRate} mmbtu/hr) defined in the monitoring plan at {unitKD.dpaUnitHIRate.TimestampForIndex(i)}.", _
                                "Key=" & unitKD.dpaUnitHIRate.Key)
                    End If
                End If
            End If

        Next

        ' The substitution group is reported only here, once per unit. The other group was already
        ' reported hour by hour and is summarised again below with its count.
        If unitMaxHIRateExceededWithSubCount > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0358", $"Fuel flow missing data substitution caused the hourly unit heat input rate to exceed the max unit heat input rate for {unitMaxHIRateExceededWithSubCount} hours. First occurrence at {firstUnitMaxHIRateExceededWithSubHour}. Software is not prepared to adjust the fuel flow data according to 40CFR75 Appendix D 2.4.2.3.4.", _
                   "Key=" & unitKD.dpaUnitHIRate.Key)
        End If

        If unitMaxHIRateExceededWithoutSubCount > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Basic, "BEM-0359", $"Hourly heat input rate exceeds the max unit heat input capacity defined in the monitoring plan for {unitMaxHIRateExceededWithoutSubCount} hours. The monitoring plan may need to be updated.", _
                    "Key=" & unitKD.dpaUnitHIRate.Key)
        End If

        Return success

    End Function

    Private Shared Function ReduceUnitHIRateToMax(ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary, _
            ByVal index As Integer, _
            ByVal maxHIRate As Decimal) As Boolean

        Return True

    End Function

    ''' <summary>
    ''' Runs the F-factor worker in Fd mode for every unit, stack and pipe in the plan. No method
    ''' filter is applied here; each worker decides from its own config record whether it applies.
    ''' </summary>
    Public Shared Function PrepareFdFactorFromFuel(ByVal mp As MonitoringPlan, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary, _
            ByVal rawHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True

        For Each usp In mp.UnitsStacksPipes_

            success = success And PrepareFFactorFromFuel_OneUnit(mp, usp, breezeHourlyConfigRecords, reportHourlyData, rawHourlyData, True, False)

        Next

        Return success

    End Function

    ''' <summary>
    ''' This is the Fc-mode counterpart of PrepareFdFactorFromFuel. The two flags are passed as
    ''' opposites because FuelKeysAndDPAs.Setup returns False when both are set.
    ''' </summary>
    Public Shared Function PrepareFcFactorFromFuel(ByVal mp As MonitoringPlan, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary, _
            ByVal rawHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True

        For Each usp In mp.UnitsStacksPipes_

            success = success And PrepareFFactorFromFuel_OneUnit(mp, usp, breezeHourlyConfigRecords, reportHourlyData, rawHourlyData, False, True)

        Next

        Return success

    End Function

    ' Calculates and reports either the unit F-factor, or the unit Fc-factor
    Private Shared Function PrepareFFactorFromFuel_OneUnit(ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary, _
            ByVal rawHourlyData As DPADictionary, _
            ByVal calcFdFactors As Boolean, _
            ByVal calcFcFactors As Boolean) As Boolean

        ' fFactorType only feeds message text, so messages read Fd-factor or Fc-factor.
        Dim fFactorType As String = "d"
        If calcFcFactors Then fFactorType = "c"

        Dim success As Boolean = True

        ' First make sure that we haven't already processed this unit (for a previous fuel) 
        ' and that we haven't yet prepared the unit F-factor data.

        Dim unitKD As New UnitKeysAndDPAs
        ' True tells Setup to skip its already-prepared checks. The unit heat input array is
        ' loaded here and read later for proration.
        success = success And unitKD.Setup(mp, usp, reportHourlyData, True, Nothing)

        ' A unit that never operated in the period gets no F-factor array at all and no message.
        If Not unitKD.dpaUnitTime.IsAnyValueNonZero Then Return success


        ' ------------------------------------------------
        '    Skip this unit if we aren't supposed to be
        '    using this method to calculate the F-factor.
        ' ------------------------------------------------
        Dim paramCode As BreezeHourlyParameterEnum = BreezeHourlyParameterEnum.Unit_FdFactor
        Dim unitFFactor As IDPANumeric = Nothing
        Dim unitFFactorItemKey As String = Nothing

        ' Selects the config parameter, the unit array that Setup may have found, and the key for
        ' the requested factor type.
        If calcFdFactors Then
            paramCode = BreezeHourlyParameterEnum.Unit_FdFactor
            unitFFactor = unitKD.dpaUnitFdFactor
            unitFFactorItemKey = unitKD.keyUnitFdFactor
        End If

        If calcFcFactors Then
            paramCode = BreezeHourlyParameterEnum.Unit_FcFactor
            unitFFactor = unitKD.dpaUnitFcFactor
            unitFFactorItemKey = unitKD.keyUnitFcFactor
        End If

        Dim breezeHourlyConfigRecord As BreezeHourlyConfigRecord = breezeHourlyConfigRecords.ItemOrNothing(mp.ORISCode_, usp.ID_, paramCode, Nothing)
        If breezeHourlyConfigRecord Is Nothing OrElse breezeHourlyConfigRecord.DataSourceConstant <> BreezeHourlyDataSource.AppendixD Then Return success ' This method isn't selected, so no message is raised.
        breezeHourlyConfigRecord = Nothing


        ' ---------------------
        '    Sanity checking.
        ' ---------------------
        If unitFFactor IsNot Nothing Then
            ' Finding the unit array already in reportHourlyData means it was prepared before.
            ' Returning here keeps this step from building a second array under the same key.
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0361", _
                    $"Can't calculate unit F{fFactorType}-factor with FROMFUEL. " _
                    + $"Unit F{fFactorType}-factor data has already been prepared.", _
                    "Key=" & unitFFactorItemKey)
            Return False
        End If


        ' ---------------------------------------
        '    Does the monitoring plan enable the
        '    Appendix D unit F-factor method?
        ' ---------------------------------------
        Dim udpaUnitHIRateAndTotal As Boolean = usp.IsMonMethodDefined_(HI_AD, _
            unitKD.dpaUnitTime.BeginDate, unitKD.dpaUnitTime.EndDate) _
            OrElse usp.IsMonMethodDefined_(HI_ADCALC, _
            unitKD.dpaUnitTime.BeginDate, unitKD.dpaUnitTime.EndDate)


        ' ----------------------------------------------------
        '    Loop through each fuel assigned to the unit (if 
        '    Appendix D single unit method is enabled) and  
        '    its solely responsible pipes (if Appendix D 
        '    common pipe/stack method is enabled).
        ' ----------------------------------------------------
        Dim udpaFFactorFromFuel As Boolean = usp.IsFormulaDefined_(F21D, _
                unitKD.dpaUnitTime.BeginDate, unitKD.dpaUnitTime.EndDate)
        ' A common stack is recognised by its ID alone. For a common stack, the fuel arrays of
        ' every unit on the stack are gathered as well as any fuel arrays configured for the stack
        ' itself.
        Dim isCommonStack As Boolean = UnitStackPipeIDFunctions.IsCommonStackID(usp.ID_)

        ' --------------------------------------
        '    Setup per method fuelKey lists. 
        ' --------------------------------------

        ' Unit (single unit method)

        Dim unitFuelKDs As IList(Of FuelKeysAndDPAs) = Nothing
        If udpaUnitHIRateAndTotal Then
            ' Loads the per-fuel heat input rate and the requested F-factor array for this unit's
            ' own configured fuels; SOD codes are not needed here.
            success = success And FuelKeysAndDPAs.GetKDsForAllFuels(mp, usp, unitKD.dpaUnitTime.BeginDate, _
                    breezeHourlyConfigRecords, _
                    reportHourlyData, _
                    False, True, calcFdFactors, calcFcFactors, False, False, False, unitFuelKDs)
        End If

        Dim rawFuelDPAs As USPFuelKeyDictionaryTree(Of RawFuelDPAs) = Nothing
        If udpaFFactorFromFuel Then
            ' The raw tree covers every unit on any common pipe. Below, it is indexed by this
            ' unit's ID for each of the unit's own plan fuels.
            rawFuelDPAs = USPFuelKeyDictionaryTree(Of RawFuelDPAs).GetRawUnitFuelDataForF21D(mp, unitKD.dpaUnitTime.BeginDate, rawHourlyData)
            success = success And rawFuelDPAs IsNot Nothing
        End If

        ' Common stack or pipe (multiple unit stack method) Collect DPAs based on UnitStackPipeIDs.
        Dim reportedFuelDPAsByUSPIDAndFuel As USPFuelKeyDictionaryTree(Of FuelKeysAndDPAs) = Nothing
        Dim unitIDsForStackPipeList As List(Of String) = Nothing
        If isCommonStack Then
            ' The tree is keyed by unit ID and then by fuel code. It includes units linked to the
            ' stack at any time in the unit time array's span, and each unit's own config records
            ' decide which of its fuels appear.
            reportedFuelDPAsByUSPIDAndFuel = New USPFuelKeyDictionaryTree(Of FuelKeysAndDPAs)

            unitIDsForStackPipeList = mp.UnitIDsForStackPipe_(usp.ID_, unitKD.dpaUnitTime.BeginDate, unitKD.dpaUnitTime.EndDate)

            For Each unitID As String In unitIDsForStackPipeList
                Dim unit As IUnitStackPipe = mp.FindUnitStackPipe_(unitID)
                If unit IsNot Nothing Then
                    ' Retrieve fuel DPAs for the unit
                    Dim unitFuelKDsForMP As IList(Of FuelKeysAndDPAs) = Nothing
                    success = success And FuelKeysAndDPAs.GetKDsForAllFuels(mp, unit, unitKD.dpaUnitTime.BeginDate, _
                            breezeHourlyConfigRecords, _
                            reportHourlyData, _
                            False, True, calcFdFactors, calcFcFactors, False, False, False, unitFuelKDsForMP)

                    If unitFuelKDsForMP IsNot Nothing Then
                        Dim fuelKDsForMP As New FuelKeyDictionary(Of FuelKeysAndDPAs)
                        For Each fuelKD As FuelKeysAndDPAs In unitFuelKDsForMP
                            fuelKDsForMP.Add(fuelKD.fuelCode, fuelKD)
                        Next
                        reportedFuelDPAsByUSPIDAndFuel.Add(unitID, fuelKDsForMP)
                    End If
                End If
            Next
        End If

        If udpaUnitHIRateAndTotal Then
            ' When HI_AD or HI_ADCALC is defined, the unit's own fuel list must not be empty. A
            ' common stack with no fuel items of its own fails here even if its units have fuel
            ' data.
            If unitFuelKDs.Count = 0 Then

                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0362", _
                        $"Can't calculate unit F{fFactorType}-factor with FROMFUEL. Fuel DPAs are missing.", _
                        "Key=" & unitFFactorItemKey)

                Return False

            End If
        End If

        ' ---------------------------------------
        '    Get fuel DPA(s) and prepare the unit
        '    F-factor DPA data.
        ' ---------------------------------------

        If udpaUnitHIRateAndTotal AndAlso unitFuelKDs.Count = 1 AndAlso Not udpaFFactorFromFuel Then

            ' If there is only one fuel, we can just get the unit F-factor from the 
            ' fuel F-factor (even if fuel flow units are used).
            unitFFactor = DirectCast(unitFuelKDs.Item(0).dpaFuelFFactor.Clone(unitFFactorItemKey), IDPANumeric)

        Else

            ' Create the unit F-factor DPA.
            unitFFactor = New DPANumeric(Of TermiteDecimal)("[BEM-0363]", unitKD.dpaUnitTime.BeginDate, unitFFactorItemKey)
            ' The new array rounds to one decimal. In the single-fuel shortcut above, the unit
            ' array instead comes from calling Clone on the fuel F-factor array with the unit key,
            ' with no hour-by-hour work and no use of common stack data. A lone fuel with F-21D
            ' defined still comes here.
            unitFFactor.RoundingDigits = 1

            ' Limits the FYI about reporting the highest factor to one message per unit, tagged
            ' with the first hour it applied to.
            Dim multiFFactorLastMessageIssued As Boolean = False

            For i As Integer = 0 To unitFFactor.Count - 1

                If unitKD.IsOpHour(i) Then

                    Dim timestamp As DateTime = unitKD.dpaUnitTime.TimestampForIndex(i)
                    Dim opTime As TermiteDecimal = unitKD.dpaUnitTime.GetValue_Decimal(i)

                    Dim udpaUnitFFactorByFormula As Boolean = False
                    ' Proration is decided for each hour from the F-8 proration formula of the
                    ' requested factor type. Without it, each source below keeps the highest
                    ' factor among its operating fuels.
                    udpaUnitFFactorByFormula = (calcFdFactors AndAlso usp.IsFormulaDefined_(FdFactorProration, timestamp)) _
                            OrElse (calcFcFactors AndAlso usp.IsFormulaDefined_(FcFactorProration, timestamp))

                    If Not udpaUnitFFactorByFormula AndAlso Not multiFFactorLastMessageIssued Then
                        MessageRaising.RaiseMessage(SeverityLevel.FYI, "BEM-0364", _
                                $"F{fFactorType}-factors exist for multiple fuels, but the software cannot prorate " + _
                                $"the F{fFactorType}-factor data because formula F-8 is not defined in the " + _
                                $"monitoring plan. For each hour, the software will report the highest " + _
                                $"F{fFactorType}-factor of the fuels used in that hour.", _
                                "Key=" + unitFFactorItemKey, _
                                "FirstTStamp=" + CStr(timestamp))
                        multiFFactorLastMessageIssued = True
                    End If

                    ' Proration divides by unit heat input, which Setup loaded from
                    ' reportHourlyData. When that array is missing, the hour falls back to the
                    ' highest factor, and the warning repeats for every such hour.
                    If udpaUnitFFactorByFormula AndAlso unitKD.dpaUnitHI Is Nothing Then

                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0365", _
                                $"Can't calculate unit F{fFactorType}-factor with FROMFUEL. Unit heat input DPA is missing.", _
                                "Key=" & unitKD.keyUnitHI)

                        success = False
                        udpaUnitFFactorByFormula = False

                    End If


                    ' ----------------------------
                    '    Get fuel F-factor DPAs.
                    ' ----------------------------
                    Dim activeFuelCount As Integer = 0
                    ' This holds either the prorated sum of F-factor shares or the highest
                    ' F-factor seen so far.
                    Dim unitFFactorValue As New TermiteDecimal(0D)
                    ' A missing heat input array leaves this at 0. A zero or null hour also sends
                    ' every source below to the highest-factor rule.
                    Dim unitHeatInput As New TermiteDecimal(0D)

                    If unitKD.dpaUnitHI IsNot Nothing Then
                        unitHeatInput = unitKD.dpaUnitHI.GetValue_Decimal(i)
                    End If

                    ' Get the fuel DPAs for a unit
                    If unitFuelKDs IsNot Nothing Then
                        ' Each operating fuel's share is its own heat input, rate times op time
                        ' rounded to 0.1, divided by unit heat input. With a unit heat input of
                        ' 150.0, gas (F 8710) at 240 for 0.5 hours gives 120/150 = 0.8 and oil (F
                        ' 9190) at 120 for 0.25 hours gives 30/150 = 0.2. The prorated factor is
                        ' 6968 + 1838 = 8806.0.
                        For Each fuelKD As FuelKeysAndDPAs In unitFuelKDs
                            Dim fuelOpTime As TermiteDecimal = fuelKD.dpaFuelTime.GetValue_Decimal(i)
                            If fuelOpTime.ValueOrZero > 0D Then
                                activeFuelCount += 1
                                Dim fuelFactor As TermiteDecimal = fuelKD.dpaFuelFFactor.GetValue_Decimal(i)

                                If udpaUnitFFactorByFormula AndAlso unitHeatInput.ValueOrZero > 0D Then
                                    Dim fuelProratingDecimalFraction As TermiteDecimal = TermiteDecimal.Round((fuelKD.dpaFuelHIRate.GetValue_Decimal(i) * fuelOpTime), 1) / unitHeatInput
                                    ' Sum the F-factor/heat rate
                                    unitFFactorValue += fuelFactor * fuelProratingDecimalFraction
                                ElseIf fuelFactor.ValueOrZero > unitFFactorValue.ValueOrZero Then
                                    ' Without proration, the highest factor of any operating fuel
                                    ' wins, and a null factor counts as zero.
                                    unitFFactorValue = fuelFactor
                                End If
                            End If
                        Next
                    End If

                    ' Get the fuel DPAs for a common pipe or stack
                    If reportedFuelDPAsByUSPIDAndFuel IsNot Nothing Then
                        ' Obtain the list of unit IDS
                        Dim mpUnitIDList = mp.UnitIDsForStackPipe_(usp.ID_, timestamp)

                        ' All three accumulators are declared once per hour, outside the unit
                        ' loop. The highest factor therefore carries across every unit on the
                        ' stack, just as both heat input sums do.
                        Dim heatInputTotalA As New TermiteDecimal(0D)
                        Dim heatInputA As New TermiteDecimal(0D)
                        Dim maxFuelFactorA As New TermiteDecimal(0D)

                        ' Unit IDs come from the plan's links for this hour, while the tree was
                        ' filled from links over the whole span, so each hour's units are looked
                        ' up in it by ID.
                        For Each unitID In mpUnitIDList
                            ' Create the fuel keys and DPAs dictionary
                            Dim fuelDPAsByFuel As FuelKeyDictionary(Of FuelKeysAndDPAs) = reportedFuelDPAsByUSPIDAndFuel(unitID)

                            For Each fuelKD As FuelKeysAndDPAs In fuelDPAsByFuel.Values
                                ' Loop through each fuel assigned to the unit
                                ' and its solely responsible pipes
                                Dim fuelOpTime As TermiteDecimal = fuelKD.dpaFuelTime.GetValue_Decimal(i)
                                If fuelOpTime.ValueOrZero > 0D Then
                                    activeFuelCount += 1
                                    ' Get the fuel F-factor
                                    Dim fuelFactorA As TermiteDecimal = fuelKD.dpaFuelFFactor.GetValue_Decimal(i)
                                    ' Get the fuel heat input rate
                                    Dim fuelHeatInputRateA As TermiteDecimal = fuelKD.dpaFuelHIRate.GetValue_Decimal(i)
                                    ' Get the max fuel F-factor
                                    If fuelFactorA.ValueOrZero > maxFuelFactorA Then
                                        maxFuelFactorA = fuelFactorA
                                    End If
                                    heatInputTotalA += fuelHeatInputRateA * fuelOpTime
                                    heatInputA += fuelHeatInputRateA * fuelOpTime * fuelFactorA
                                End If
                            Next

                            ' unitFFactorValue is overwritten, not added to, using totals that keep
                            ' accumulating across units. After the last unit it holds the F-factor
                            ' weighted by heat input over every unit on the stack. Unit 1 gas (F
                            ' 8710, HI 100) and unit 2 oil (F 9190, HI 50) give (871000 + 459500)
                            ' / 150 = 8870.0. Any value from the unit-fuel loop above is replaced.
                            If udpaUnitFFactorByFormula AndAlso heatInputTotalA.ValueOrZero > 0D Then
                                ' Sum the F-factor/heat rate
                                unitFFactorValue = heatInputA / heatInputTotalA
                            ElseIf maxFuelFactorA.ValueOrZero > unitFFactorValue.ValueOrZero Then
                                unitFFactorValue = maxFuelFactorA
                            End If
                        Next
                    End If

                    ' For F-21D the factor comes from the common pipes serving the unit. Each of
                    ' the unit's plan fuels that ran this hour is matched against every one of
                    ' those pipes.
                    If rawFuelDPAs IsNot Nothing Then

                        Dim pipeIDsList = mp.PipeIDsForUnit_(usp.ID_, timestamp)

                        ' The fuel list comes from the plan's unit fuel records. A stack or pipe
                        ' that is not UnitData gets an empty list, so this block adds nothing for
                        ' it.
                        Dim unitAsStackPipe As UnitData = TryCast(usp, UnitData)
                        ' Build list of fuels
                        Dim fuelDPAsByFuelList As New List(Of String)

                        If unitAsStackPipe IsNot Nothing Then
                            For Each monSysData As UnitFuelData In unitAsStackPipe.UnitFuelData
                                fuelDPAsByFuelList.Add(monSysData.FuelCode_)
                            Next
                        End If


                        For Each fuel As String In fuelDPAsByFuelList

                            Dim fuelIsGas As Boolean = FuelCodes.IsGas(fuel)

                            ' These lookups index the raw tree by this unit and fuel, so each plan
                            ' fuel of the unit is expected to have raw F-21D data.
                            Dim unitFuelTimeB As TermiteDecimal = rawFuelDPAs.USPFuelItem(usp.ID_, fuel).dpaFuelTime.GetValue_Decimal(i)
                            Dim unitFuelFlowB As TermiteDecimal = rawFuelDPAs.USPFuelItem(usp.ID_, fuel).dpaFuelFlow.GetValue_Decimal(i)

                            If unitFuelTimeB.ValueOrZero > 0D Then
                                activeFuelCount += 1

                                For Each pipeID In pipeIDsList

                                    Dim unitIDsOnPipe = mp.UnitIDsForStackPipe_(pipeID, timestamp)

                                    Dim pKey As String
                                    Dim hKey As String
                                    Dim tKey As String

                                    ' Any fuel that is not gas is keyed as oil here. Time and heat
                                    ' input rate are the pipe's reported values, and calcFdFactors
                                    ' picks the factor key.
                                    If fuelIsGas Then

                                        hKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, pipeID, ReportedHourlyDataParameterEnum.Gas_HIRate, fuel)

                                        ' Note that fuel usage time is reported once for all items in the fuel flow system.
                                        tKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, pipeID, ReportedHourlyDataParameterEnum.Gas_Time, fuel)

                                        If calcFdFactors Then
                                            pKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, pipeID, ReportedHourlyDataParameterEnum.Gas_FdFactor, fuel)
                                        Else
                                            pKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, pipeID, ReportedHourlyDataParameterEnum.Gas_FcFactor, fuel)

                                        End If
                                    Else
                                        hKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, pipeID, ReportedHourlyDataParameterEnum.Oil_HIRate, fuel)
                                        ' Note that fuel usage time is reported once for all items in the fuel flow system.
                                        tKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, pipeID, ReportedHourlyDataParameterEnum.Oil_Time, fuel)

                                        If calcFdFactors Then
                                            pKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, pipeID, ReportedHourlyDataParameterEnum.Oil_FdFactor, fuel)

                                        Else
                                            pKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, pipeID, ReportedHourlyDataParameterEnum.Oil_FcFactor, fuel)

                                        End If

                                    End If

                                    Dim unitHeatInputRateDPA = TryCast(reportHourlyData.ItemOrNothing(hKey), IDPANumeric)
                                    Dim unitTimeUsageDPA = TryCast(reportHourlyData.ItemOrNothing(tKey), IDPANumeric)
                                    Dim fuelFFactorDPA = TryCast(reportHourlyData.ItemOrNothing(pKey), IDPANumeric)
                                    ' A pipe that lacks any of the three arrays, for example one
                                    ' that does not carry this fuel, is skipped without a message.
                                    If unitHeatInputRateDPA IsNot Nothing AndAlso unitTimeUsageDPA IsNot Nothing AndAlso fuelFFactorDPA IsNot Nothing Then

                                        Dim fuelFFactorB = fuelFFactorDPA.GetValue_Decimal(i)

                                        Dim SumUnitFuelFlow As Decimal = 0D
                                        Dim SumUnitFuelFlowPerTime As Decimal = 0D

                                        ' The denominator is the sum of flow times time over every
                                        ' unit on the pipe that has raw data for the fuel, as in
                                        ' CalculateHIRate_OneUnit.
                                        For Each unitID As String In unitIDsOnPipe
                                            ' This DPA key may be different from getting pipe HI DPA to for F-21D calc.
                                            If rawFuelDPAs.ContainsUSPandFuel(unitID, fuel) Then

                                                Dim CompositeUnitFuelFlow As Decimal = rawFuelDPAs.USPFuelItem(unitID, fuel).dpaFuelFlow.GetValue_Decimal(i).ValueOrZero
                                                Dim CompositeUnitFuelTime As Decimal = rawFuelDPAs.USPFuelItem(unitID, fuel).dpaFuelTime.GetValue_Decimal(i).ValueOrZero

                                                SumUnitFuelFlow += CompositeUnitFuelFlow
                                                SumUnitFuelFlowPerTime += CompositeUnitFuelFlow * CompositeUnitFuelTime

                                            End If
                                        Next

                                        ' The pipe's heat input for the hour is its rate times its
                                        ' time, with each null read as zero.
                                        Dim UnitfuelHeatInputB As TermiteDecimal = unitHeatInputRateDPA.GetValue_Decimal(i).ValueOrZero * unitTimeUsageDPA.GetValue_Decimal(i).ValueOrZero

                                        ' Proration repeats the F-21D share. The unit's rate is
                                        ' rounded to 0.1, multiplied by its fuel time and rounded
                                        ' again, then divided by unit heat input and weighted by
                                        ' the pipe's factor. Take a pipe heat input of 600.0, a
                                        ' flow of 300 for 1.0 hour out of a flow-time sum of 350,
                                        ' and a unit heat input of 514.3. The share is 514.3 /
                                        ' 514.3 = 1, so the unit takes the pipe's factor in full.
                                        ' Without proration, the pipe's factor replaces only a
                                        ' lower running maximum.
                                        If udpaUnitFFactorByFormula AndAlso unitHeatInput.ValueOrZero > 0D Then
                                            unitFFactorValue += Math.Round(Math.Round(UnitfuelHeatInputB.ValueOrZero * (unitFuelFlowB.ValueOrZero / SumUnitFuelFlowPerTime), 1) * unitFuelTimeB.ValueOrZero, 1) / unitHeatInput * fuelFFactorB.ValueOrZero
                                        ElseIf fuelFFactorB.ValueOrZero > unitFFactorValue.ValueOrZero Then
                                            unitFFactorValue = fuelFFactorB
                                        End If

                                    End If
                                Next


                            End If

                        Next

                    End If


                    ' All sources add to the same count, so one operating fuel anywhere is enough.
                    ' An operating hour with none gets a null factor and an error.
                    If activeFuelCount < 1 Then

                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0366", _
                                $"Unit op time is {opTime:0.00}, but all fuel op times are zero for the hour.", _
                                "TStamp=" & CStr(timestamp), _
                                "Key=" & unitFFactorItemKey)

                        success = False

                        unitFFactorValue = TermiteDecimal.Null

                    End If

                    ' Set the unit F-factor DPA value
                    unitFFactor.SetValue(i, unitFFactorValue)

                End If

            Next

        End If

        ' Round all the values in the DPA, and then add the DPA to our main report DPA dictionary.
        unitFFactor.RoundAllValues()
        ' The array is added even when some hours failed; those hours hold null.
        reportHourlyData.Add(unitFFactor.Key, unitFFactor)

        ' -----------------------------
        '    Return the function value.
        ' -----------------------------
        Return success

    End Function

    ''' <summary>
    ''' Selects each unit, stack or pipe whose plan defines SO2_AD at any time in the quarter and
    ''' builds its hourly unit SO2 mass rate and formula ID arrays. The result is False if any unit
    ''' failed, but every selected unit is still processed.
    ''' </summary>
    Public Shared Function PrepareSO2MassRate(ByVal mp As MonitoringPlan, _
            ByVal firstDateInQuarter As DateTime, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True

        Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

            If usp.IsMonMethodDefined_(SO2_AD, firstDateInQuarter, lastDateInQuarter) Then

                success = success And PrepareSO2MassRate_OneUnit(mp, usp, breezeHourlyConfigRecords, reportHourlyData)

            End If

        Next

        Return success

    End Function

    ''' <summary>
    ''' Passing Nothing for the heat input flag skips those checks, while False makes Setup warn if
    ''' the unit SO2 arrays already exist. New arrays are created at the unit op time begin date,
    ''' filled for operating hours where SO2_AD is defined, and added to reportHourlyData at the
    ''' end.
    ''' </summary>
    Private Shared Function PrepareSO2MassRate_OneUnit(ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True
        Dim unitKD As New UnitKeysAndDPAs
        success = success And unitKD.Setup(mp, usp, reportHourlyData, Nothing, False)

        unitKD.InitSO2DPAs()

        Dim fuelKDs As IList(Of FuelKeysAndDPAs) = Nothing
        success = success And FuelKeysAndDPAs.GetKDsForAllFuels(mp, usp, unitKD.dpaUnitTime.BeginDate, _
                breezeHourlyConfigRecords, _
                reportHourlyData, _
                False, False, False, False, True, False, False, fuelKDs)
        ' Without any fuel arrays, the unit cannot be computed. The method returns before adding
        ' its arrays, so no unit SO2 data is published for it.
        If fuelKDs.Count = 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0469", _
                    "Can't calculate SO2 mass rate for the unit using Appendix D. " + _
                    "Fuel DPAs are missing.", _
                    "Key=" & unitKD.keyUnitSO2MassRate)
            Return False
        End If


        For i As Integer = 0 To unitKD.dpaUnitTime.Count - 1

            If unitKD.IsOpHour(i) Then

                Dim unitTimestamp As DateTime = unitKD.dpaUnitTime.TimestampForIndex(i)
                Dim unitOpTime As TermiteDecimal = unitKD.dpaUnitTime.GetValue_Decimal(i)

                Dim thisMethodIsActive As Boolean = usp.IsMonMethodDefined_(SO2_AD, unitTimestamp)

                If thisMethodIsActive Then
                    ' If any CEM-based SO2 method is also defined in the same hour, an error is
                    ' raised, but the hour is still computed from fuel data.
                    If usp.IsMonMethodDefined_(SO2_CEM, unitTimestamp) _
                            OrElse usp.IsMonMethodDefined_(SO2_CEMF23, unitTimestamp) _
                            OrElse usp.IsMonMethodDefined_(SO2_F23, unitTimestamp) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0470", _
                                "The monitoring plan indicates that SO2 is determined using both " _
                                + "Appendix D and CEM. Software is not prepared to handle this.", _
                                "TStamp=" & CStr(unitTimestamp), _
                                "Key=" & unitKD.keyUnitSO2MassRate)

                        success = False

                    End If
                End If

                If thisMethodIsActive Then
                    Dim activeFuelCount As Integer = 0
                    Dim fuelSO2MassRateSum As TermiteDecimal = 0D
                    Dim fuelSO2MassRateHM As TermiteDecimal = 0D
                    Dim fuelSO2MassRateH As TermiteDecimal = 0D
                    Dim hasGasFuel As Boolean = False

                    ' Each operating fuel adds its rate times op time to the sum. fuelSO2MassRateH
                    ' keeps the last operating fuel's rate, which is used as it stands when only
                    ' one fuel ran.
                    For Each fuelKD As FuelKeysAndDPAs In fuelKDs
                        Dim fuelOpTime As TermiteDecimal = fuelKD.dpaFuelTime.GetValue_Decimal(i)
                        If fuelOpTime.Value > 0D Then
                            activeFuelCount += 1
                            If fuelKD.isGasFuel Then hasGasFuel = True
                            fuelSO2MassRateH = fuelKD.dpaFuelSO2MassRate.GetValue_Decimal(i)
                            fuelSO2MassRateHM = fuelSO2MassRateH.Value * fuelOpTime.Value
                            fuelSO2MassRateSum.Value += fuelSO2MassRateHM.Value
                        End If
                    Next

                    Dim unitSO2MassRate As TermiteDecimal = 0D
                    Dim unitSO2MassRateFormulaID As String = Nothing

                    ' One fuel reports its own rate with no formula ID. Several fuels report the
                    ' sum divided by unit op time, with the D-12 formula ID, or ??? when the plan
                    ' lacks D-12. For example, oil at 40.0 for 0.5 hours and gas at 0.6 for 0.5
                    ' hours, with a unit op time of 1.0, give (20.0 + 0.3) / 1.0 = 20.3.
                    If activeFuelCount < 1 Then

                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0471", _
                                $"Unit op time is {unitOpTime:0.00}, but all fuel op times are zero for the hour.", _
                                "TStamp=" & CStr(unitTimestamp), _
                                "Key=" & unitKD.keyUnitSO2MassRate)

                        success = False

                        unitSO2MassRate = TermiteDecimal.Null

                    ElseIf activeFuelCount = 1 Then
                        unitSO2MassRate = fuelSO2MassRateH
                    Else

                        unitSO2MassRate.Value = fuelSO2MassRateSum.Value / unitOpTime.Value

                        Dim fml As MonitoringFormulaData = usp.FindFormula_(D12, unitTimestamp) 'd12
                        If fml IsNot Nothing Then
                            unitSO2MassRateFormulaID = fml.FormulaID
                        Else
                            unitSO2MassRateFormulaID = "???"
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0472", _
                                    "Software is using equation D-12 to calculate SO2 mass rate for " _
                                    + "the unit, but the equation is not defined in the monitoring plan.", _
                                    "TStamp=" & CStr(unitTimestamp), _
                                    "Key=" & unitKD.keyUnitSO2MassRate)
                            success = False
                        End If
                    End If


                    ' If any gas fuel operated in the hour, the rate keeps four decimal places;
                    ' otherwise it keeps one. The mixed example above is therefore stored with
                    ' four places.
                    If hasGasFuel Then
                        unitSO2MassRate = TermiteDecimal.Round(unitSO2MassRate, 4)
                    Else
                        unitSO2MassRate = TermiteDecimal.Round(unitSO2MassRate, 1)
                    End If

                    ' Set the unit SO2 mass rate DPA value
                    unitKD.dpaUnitSO2MassRate.SetValue(i, unitSO2MassRate)
                    unitKD.dpaUnitSO2MassRateFormulaID.SetValue(i, unitSO2MassRateFormulaID)

                End If

            End If

        Next

        ' The arrays are added only after every hour is processed. Hours without an operating
        ' SO2_AD method keep their initial values.
        reportHourlyData.Add(unitKD.dpaUnitSO2MassRate.Key, unitKD.dpaUnitSO2MassRate)
        reportHourlyData.Add(unitKD.dpaUnitSO2MassRateFormulaID.Key, unitKD.dpaUnitSO2MassRateFormulaID)

        ' -----------------------------
        '    Return the function value.
        ' -----------------------------
        Return success

    End Function

    ''' <summary>
    ''' Selects each unit, stack or pipe with HI_AD defined at any time in the quarter (HI_ADCALC
    ''' alone does not qualify) and builds an hourly unit fuel code array for it.
    ''' </summary>
    Public Shared Function PrepareFuelCodeData(ByVal mp As MonitoringPlan, _
            ByVal firstDateInQuarter As DateTime, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True

        Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

            If usp.IsMonMethodDefined_(HI_AD, firstDateInQuarter, lastDateInQuarter) Then

                success = success And PrepareUnitFuelCodeData_OneUnit(mp, usp, breezeHourlyConfigRecords, reportHourlyData)

            End If

        Next

        Return success

    End Function

    ''' <summary>
    ''' Runs only when the unit's Unit_Fuel config record names the Appendix D data source;
    ''' otherwise it returns success with no message. Both Setup flags are Nothing, so Setup only
    ''' checks that the unit op time array exists.
    ''' </summary>
    Private Shared Function PrepareUnitFuelCodeData_OneUnit(ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal reportHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True
        Dim breezeHourlyConfigRecord As BreezeHourlyConfigRecord = breezeHourlyConfigRecords.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_Fuel, Nothing)
        If breezeHourlyConfigRecord Is Nothing OrElse breezeHourlyConfigRecord.DataSourceConstant <> BreezeHourlyDataSource.AppendixD Then Return success ' This method isn't selected, so no message is raised.
        breezeHourlyConfigRecord = Nothing


        Dim unitKD As New UnitKeysAndDPAs
        success = success And unitKD.Setup(mp, usp, reportHourlyData, Nothing, Nothing)

        Dim fuelKDs As IList(Of FuelKeysAndDPAs) = Nothing
        ' All setup flags are False, so each fuel entry carries only its op time array.
        success = success And FuelKeysAndDPAs.GetKDsForAllFuels(mp, usp, unitKD.dpaUnitTime.BeginDate, _
                breezeHourlyConfigRecords, _
                reportHourlyData, _
                False, False, False, False, False, False, False, fuelKDs)
        ' No configured fuels means there is nothing to report, and this is not treated as an
        ' error.
        If fuelKDs.Count = 0 Then
            Return success
        End If


        ' Only the first fuel's begin date is used, as the start of the new array. The fuel time
        ' arrays share index positions below, so they are expected to start at the same hour.
        Dim fuelTime As IDPANumeric = fuelKDs(0).dpaFuelTime

        Dim unitFuelCodeKey As String = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_(), ReportedHourlyDataParameterEnum.Unit_FuelCode, Nothing)

        Dim unitFuelCode As IDPA = reportHourlyData.ItemOrNothing(unitFuelCodeKey)
        ' An existing unit fuel code array means this step has already run for the unit. The
        ' method warns and returns False rather than replace the array.
        If unitFuelCode IsNot Nothing Then

            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0849", _
                    "Unit fuel type data has already been prepared.", _
                    "Key=" & unitFuelCodeKey)

            Return False

        Else

            ' Create the unit fuel code DPA and preset all values.
            unitFuelCode = New DPA(Of String)(Nothing, fuelTime.BeginDate, unitFuelCodeKey)

            ' With a single configured fuel, every hour gets that fuel's code whether or not the
            ' unit ran. With several fuels, each hour gets the code of the one fuel whose op time
            ' is above zero. It gets MIX when two or more fuels ran and an empty string when none
            ' did.
            If fuelKDs.Count = 1 Then

                Dim fuelKD As FuelKeysAndDPAs = fuelKDs(0)

                unitFuelCode.SetAllValues(fuelKD.fuelCode, True)

            ElseIf fuelKDs.Count > 1 Then

                ' Mark all values empty as a starting point.
                unitFuelCode.SetAllValues("", True)

                ' Loop through every element in the DPA.
                For index As Integer = 0 To unitFuelCode.Count - 1

                    ' In each array, create variable that identifies the last nonzero fuel in the array.
                    Dim nonzerofuelcount As Integer = 0
                    Dim lastnonzerofuel As String = ""
                    For Each fuelKD As FuelKeysAndDPAs In fuelKDs
                        If fuelKD.dpaFuelTime.GetValue_Decimal(index).Value > 0 Then
                            nonzerofuelcount += 1
                            ' The first operating fuel sets the code, and the second switches it
                            ' to MIX and ends the scan, so fuels after that are not read for the
                            ' hour.
                            If nonzerofuelcount = 1 Then
                                lastnonzerofuel = fuelKD.fuelCode
                            Else
                                lastnonzerofuel = "MIX"
                                Exit For
                            End If
                        End If
                    Next
                    ' Hours where no fuel ran keep the empty string preset above.
                    unitFuelCode.SetValue(index, lastnonzerofuel)

                Next

            End If

            ' Add the DPA to our main report DPA dictionary.
            reportHourlyData.Add(unitFuelCode.Key, unitFuelCode)

        End If


        ' -----------------------------
        '    Return the function value.
        ' -----------------------------
        Return success

    End Function


    ''' <summary>
    ''' Holds the reported-dictionary keys and arrays of one unit, stack or pipe for op time, heat
    ''' input, F-factors and SO2. Setup builds every key and loads whatever arrays already exist.
    ''' The Init methods then replace selected arrays with new empty ones, which the caller fills
    ''' and adds back. The fields are public and are read and written directly by the shared methods
    ''' above.
    ''' </summary>
    Friend Class UnitKeysAndDPAs

        Public keyUnitTime As String
        Public keyUnitHIRate As String
        Public keyUnitHIRateFormulaID As String
        Public keyUnitHIRateMODC As String
        Public keyUnitHI As String
        Public keyUnitInvalidFuelCountForTTTT As String

        ''' <summary>
        ''' An array field is Nothing when its key had no entry in the reported dictionary when
        ''' Setup ran.
        ''' </summary>
        Public dpaUnitTime As IDPANumeric
        Public dpaUnitHIRate As IDPANumeric
        Public dpaUnitHIRateFormulaID As IDPA
        Public dpaUnitHIRateMODC As IDPANumeric
        Public dpaUnitHI As IDPANumeric
        Public dpaUnitInvalidFuelCountForTTTT As IDPANumeric

        Public keyUnitFcFactor As String
        Public keyUnitFdFactor As String
        Public dpaUnitFcFactor As IDPANumeric
        Public dpaUnitFdFactor As IDPANumeric

        Public keyUnitSO2MassRate As String
        Public keyUnitSO2MassRateFormulaID As String
        Public dpaUnitSO2MassRate As IDPANumeric
        Public dpaUnitSO2MassRateFormulaID As IDPA

        ''' <summary>
        ''' The two nullable flags select checks. Nothing or True skips them. False raises a warning
        ''' for each unit heat input or SO2 array that is already present and makes Setup return
        ''' False. A missing unit op time array also makes it return False, and that message names
        ''' the heat input key whichever caller is running.
        ''' </summary>
        Friend Function Setup(ByVal mp As MonitoringPlan, _
                ByVal usp As IUnitStackPipe, _
                ByVal reportHourlyData As DPADictionary, _
                ByVal unitHIDPAsShouldExist As Nullable(Of Boolean), _
                ByVal unitSO2DPAsShouldExist As Nullable(Of Boolean)) As Boolean

            Dim success As Boolean = True


            ' Every key combines the plan's ORIS code, the unit, stack or pipe ID and a parameter,
            ' with no fuel code.
            keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)

            keyUnitHIRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIRate, Nothing)
            keyUnitHIRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIFormulaID, Nothing)
            keyUnitHIRateMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIRateMODC, Nothing)
            keyUnitHI = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HITotal, Nothing)
            keyUnitInvalidFuelCountForTTTT = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.TTTT_InvalidFuelDataCount, Nothing)

            keyUnitFcFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FcFactor, Nothing)
            keyUnitFdFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FdFactor, Nothing)

            keyUnitSO2MassRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2Mass_MassRateAdj, Nothing)
            keyUnitSO2MassRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2Mass_FormulaID, Nothing)


            ' ---------------------
            '    Load the report DPA.
            ' ---------------------
            dpaUnitTime = DirectCast(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)
            ' DirectCast throws if an entry under the key is not an IDPANumeric. A lookup that
            ' finds nothing leaves the field Nothing, which the checks below and the callers test
            ' for.
            dpaUnitHIRate = DirectCast(reportHourlyData.ItemOrNothing(keyUnitHIRate), IDPANumeric)
            dpaUnitHIRateFormulaID = reportHourlyData.ItemOrNothing(keyUnitHIRateFormulaID)
            dpaUnitHI = DirectCast(reportHourlyData.ItemOrNothing(keyUnitHI), IDPANumeric)
            dpaUnitHIRateMODC = DirectCast(reportHourlyData.ItemOrNothing(keyUnitHIRateMODC), IDPANumeric)
            dpaUnitInvalidFuelCountForTTTT = DirectCast(reportHourlyData.ItemOrNothing(keyUnitInvalidFuelCountForTTTT), IDPANumeric)

            dpaUnitFcFactor = DirectCast(reportHourlyData.ItemOrNothing(keyUnitFcFactor), IDPANumeric)
            dpaUnitFdFactor = DirectCast(reportHourlyData.ItemOrNothing(keyUnitFdFactor), IDPANumeric)

            dpaUnitSO2MassRate = DirectCast(reportHourlyData.ItemOrNothing(keyUnitSO2MassRate), IDPANumeric)
            dpaUnitSO2MassRateFormulaID = reportHourlyData.ItemOrNothing(keyUnitSO2MassRateFormulaID)

            ' --------------------
            '   Sanity checking.
            ' --------------------
            If dpaUnitTime Is Nothing Then

                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0336", _
                        "Can't calculate total heat input rate for the unit. " + _
                        "Unit op time DPA is missing.", _
                        "Key=" & keyUnitHIRate)

                success = False

            End If

            ' Only an explicit False runs these checks. The heat input worker passes False because
            ' it is about to create these arrays, while the max-rate and F-factor workers pass
            ' True because they read them.
            If unitHIDPAsShouldExist.HasValue AndAlso Not unitHIDPAsShouldExist.Value Then

                If dpaUnitHIRate IsNot Nothing Then

                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0339", _
                            "Unit heat input rate data has already been prepared.", _
                            "Key=" & keyUnitHIRate)

                    success = False

                End If

                If dpaUnitHIRateFormulaID IsNot Nothing Then

                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0340", _
                            "Unit heat input rate formula ID data has already been prepared.", _
                            "Key=" & keyUnitHIRateFormulaID)

                    success = False

                End If

                If dpaUnitHIRateMODC IsNot Nothing Then

                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0341", _
                            "Unit heat input rate MODC data has already been prepared.", _
                            "Key=" & keyUnitHIRateMODC)

                    success = False

                End If

                If dpaUnitHI IsNot Nothing Then

                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0342", _
                            "Unit heat input data has already been prepared.", _
                            "Key=" & keyUnitHI)

                    success = False

                End If

            End If


            ' The SO2 checks follow the same rule; only PrepareSO2MassRate_OneUnit passes False,
            ' because it creates these arrays.
            If unitSO2DPAsShouldExist.HasValue AndAlso Not unitSO2DPAsShouldExist.Value Then

                If dpaUnitSO2MassRate IsNot Nothing Then

                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0463", _
                            "Unit SO2 mass rate data has already been prepared.", _
                            "Key=" & keyUnitSO2MassRate)

                    success = False

                End If

                If dpaUnitSO2MassRateFormulaID IsNot Nothing Then

                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0464", _
                            "Unit SO2 mass rate formula ID data has already been prepared.", _
                            "Key=" & keyUnitSO2MassRateFormulaID)

                    success = False

                End If

            End If


            Return success
        End Function

        ''' <summary>
        ''' Replaces the five unit heat input arrays with new ones starting at the unit op time
        ''' begin date, so dpaUnitTime must already be loaded. The MODC array is preset to null for
        ''' every hour. The rate and total round to one decimal and the invalid fuel count to whole
        ''' numbers.
        ''' </summary>
        Public Sub InitHIDPAs()
            dpaUnitHIRate = New DPANumeric(Of TermiteDecimal)("[BEM-0343]", dpaUnitTime.BeginDate, keyUnitHIRate)
            dpaUnitHIRate.RoundingDigits = 1    ' Because EDR contains default xx.x pattern fields for two digit precision[rounding].

            dpaUnitHIRateFormulaID = New DPA(Of String)("[BEM-0344]", dpaUnitTime.BeginDate, keyUnitHIRateFormulaID)
            dpaUnitHIRateMODC = New DPANumeric(Of TermiteDecimal)("[BEM-0345]", dpaUnitTime.BeginDate, keyUnitHIRateMODC)
            dpaUnitHIRateMODC.SetAllValues(TermiteDecimal.Null, False)

            dpaUnitHI = New DPANumeric(Of TermiteDecimal)("[BEM-0335]", dpaUnitTime.BeginDate, keyUnitHI)
            dpaUnitHI.RoundingDigits = 1    ' Because EDR contains default xx.x pattern fields for two digit precision[rounding].

            dpaUnitInvalidFuelCountForTTTT = New DPANumeric(Of TermiteDecimal)("[BEM-1149]", dpaUnitTime.BeginDate, keyUnitInvalidFuelCountForTTTT)
            dpaUnitInvalidFuelCountForTTTT.RoundingDigits = 0
        End Sub

        ''' <summary>
        ''' Creates the unit SO2 rate and formula ID arrays at the unit op time begin date. No
        ''' rounding digits are set, because PrepareSO2MassRate_OneUnit rounds each value itself to
        ''' 4 or 1 places.
        ''' </summary>
        Public Sub InitSO2DPAs()
            dpaUnitSO2MassRate = New DPANumeric(Of TermiteDecimal)("[BEM-0465]", dpaUnitTime.BeginDate, keyUnitSO2MassRate)
            dpaUnitSO2MassRateFormulaID = New DPA(Of String)("[BEM-0466]", dpaUnitTime.BeginDate, keyUnitSO2MassRateFormulaID)
        End Sub

        ''' <summary>
        ''' As the default property, unitKD(i) means unitKD.IsOpHour(i). A null op time counts as
        ''' zero, so that hour is not an operating hour.
        ''' </summary>
        Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
            Get
                Return dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0D
            End Get
        End Property

    End Class

    ' This class is used to store the reported fuel DPAs of a unit
    Friend Class FuelKeysAndDPAs

        ''' <summary>
        ''' Setup sets isGasFuel and isOilFuel from the fuel code. At most one of them is true, and
        ''' both stay false when Setup rejects the code.
        ''' </summary>
        Public fuelCode As String
        Public isGasFuel As Boolean
        Public isOilFuel As Boolean

        Public keyFuelTime As String
        Public keyFuelFlowSODCode As String
        Public keyFuelHIRate As String
        Public keyFuelHIRateFormulaID As String
        Public keyFuelFFactor As String
        Public keyFuelSO2MassRate As String
        Public keyFuelSO2MassRateFormulaID As String
        Public keyFuelCO2MassRate As String
        Public keyFuelCO2MassRateFormulaID As String

        Public dpaFuelTime As IDPANumeric
        Public dpaFuelFlowSODCode As IDPANumeric
        Public dpaFuelHIRate As IDPANumeric
        Public dpaFuelHIRateFormulaID As IDPA
        Public dpaFuelFFactor As IDPANumeric
        Public dpaFuelSO2MassRate As IDPANumeric
        Public dpaFuelSO2MassRateFormulaID As IDPA
        Public dpaFuelCO2MassRate As IDPANumeric
        Public dpaFuelCO2MassRateFormulaID As IDPA

        ''' <summary>
        ''' Builds the per-fuel keys for the unit, stack or pipe and loads the arrays the flags ask
        ''' for. The op time array is always looked up. If it exists and is zero for every hour, the
        ''' fuel is treated as inactive and nothing else is loaded, yet Setup returns True, so
        ''' callers get an entry whose other arrays are Nothing. Setup returns False when both
        ''' F-factor flags are set, when the fuel code is neither gas nor oil, or when any array it
        ''' looks up is missing.
        ''' </summary>
        Friend Function Setup(ByVal mp As MonitoringPlan, _
                ByVal usp As IUnitStackPipe, _
                ByVal fuelCode As String, _
                ByVal firstDateInQuarter As DateTime, _
                ByVal reportHourlyData As DPADictionary, _
                ByVal setupFuelFlowSODCode As Boolean, _
                ByVal setupFuelHIRate As Boolean, _
                ByVal setupFuelFdFactor As Boolean, _
                ByVal setupFuelFcFactor As Boolean, _
                ByVal setupFuelSO2 As Boolean, _
                ByVal setupFuelCO2 As Boolean, _
                ByVal initCO2DPAs As Boolean) As Boolean


            Dim success As Boolean = True

            Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            ' The DPAs that apply to this fuel are active until proven unused.
            Dim fuelDPAsActive As Boolean = True

            If setupFuelFdFactor AndAlso setupFuelFcFactor Then
                Return False
            End If

            ' Initialize the variables that keep track of the fuel-related reported
            ' hourly data DPAs.

            Me.fuelCode = fuelCode

            Dim keyCodeFuelTime As ReportedHourlyDataParameterEnum
            Dim keyCodeFuelFlowSODCode As ReportedHourlyDataParameterEnum
            Dim keyCodeFuelHIRate As ReportedHourlyDataParameterEnum
            Dim keyCodeHIRateFormulaID As ReportedHourlyDataParameterEnum
            Dim keyCodeFFactor As ReportedHourlyDataParameterEnum
            Dim keyCodeFuelSO2MassRate As ReportedHourlyDataParameterEnum
            Dim keyCodeSO2MassRateFormulaID As ReportedHourlyDataParameterEnum
            Dim keyCodeFuelCO2MassRate As ReportedHourlyDataParameterEnum
            Dim keyCodeCO2MassRateFormulaID As ReportedHourlyDataParameterEnum

            ' Gas and oil differ only in the parameter codes chosen. The F-factor code is left
            ' unset when neither factor flag is given, and it is used only when one of them is.
            If FuelCodes.IsGas(fuelCode) Then

                isGasFuel = True

                keyCodeFuelTime = ReportedHourlyDataParameterEnum.Gas_Time
                keyCodeFuelFlowSODCode = ReportedHourlyDataParameterEnum.Gas_FlowRateCode
                keyCodeFuelHIRate = ReportedHourlyDataParameterEnum.Gas_HIRate
                keyCodeHIRateFormulaID = ReportedHourlyDataParameterEnum.Gas_HIRateFormulaID
                If setupFuelFdFactor Then
                    keyCodeFFactor = ReportedHourlyDataParameterEnum.Gas_FdFactor
                ElseIf setupFuelFcFactor Then
                    keyCodeFFactor = ReportedHourlyDataParameterEnum.Gas_FcFactor
                End If
                keyCodeFuelSO2MassRate = ReportedHourlyDataParameterEnum.GasSO2_MassRate
                keyCodeSO2MassRateFormulaID = ReportedHourlyDataParameterEnum.GasSO2_MassRateFormulaID
                keyCodeFuelCO2MassRate = ReportedHourlyDataParameterEnum.GasCO2_MassRate
                keyCodeCO2MassRateFormulaID = ReportedHourlyDataParameterEnum.GasCO2_MassRateFormulaID

            ElseIf FuelCodes.IsOil(fuelCode) Then

                isOilFuel = True

                keyCodeFuelTime = ReportedHourlyDataParameterEnum.Oil_Time

                ' Oil uses the volumetric flow rate code when an OILV system is defined for this
                ' fuel at any time in the quarter, and the mass flow rate code otherwise.
                If usp.IsMonitoringSystemDefined_(OILV, fuelCode, firstDateInQuarter, lastDateInQuarter) Then
                    keyCodeFuelFlowSODCode = ReportedHourlyDataParameterEnum.Oil_VolFlowRateCode
                Else
                    keyCodeFuelFlowSODCode = ReportedHourlyDataParameterEnum.Oil_MassFlowRateCode
                End If

                keyCodeFuelHIRate = ReportedHourlyDataParameterEnum.Oil_HIRate
                keyCodeHIRateFormulaID = ReportedHourlyDataParameterEnum.Oil_HIRateFormulaID
                If setupFuelFdFactor Then
                    keyCodeFFactor = ReportedHourlyDataParameterEnum.Oil_FdFactor
                ElseIf setupFuelFcFactor Then
                    keyCodeFFactor = ReportedHourlyDataParameterEnum.Oil_FcFactor
                End If
                keyCodeFuelSO2MassRate = ReportedHourlyDataParameterEnum.OilSO2_MassRate
                keyCodeSO2MassRateFormulaID = ReportedHourlyDataParameterEnum.OilSO2_MassRateFormulaID
                keyCodeFuelCO2MassRate = ReportedHourlyDataParameterEnum.OilCO2_MassRate
                keyCodeCO2MassRateFormulaID = ReportedHourlyDataParameterEnum.OilCO2_MassRateFormulaID

            Else

                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0346", _
                        $"'{fuelCode}' is not a recognized fuel code.")

                success = False

                Return False

            End If

            ' Get the fuel op time DPA.
            keyFuelTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, keyCodeFuelTime, fuelCode)


            ' ------------------------------------------------------
            '     Retrieve the fuel op time DPA from the DPA table.
            ' ------------------------------------------------------
            dpaFuelTime = DirectCast(reportHourlyData.ItemOrNothing(keyFuelTime), IDPANumeric)
            ' A missing op time array fails Setup but leaves the fuel active, so the other
            ' requested arrays are still looked up and can raise their own messages.
            If dpaFuelTime Is Nothing Then

                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0347", _
                        $"Can't find DPA for {fuelCode} op time.", _
                        "Key=" + keyFuelTime)

                success = False
            Else
                ' This represents the fuel based on the existing and reported fuel op time DPA 
                fuelDPAsActive = dpaFuelTime.IsAnyValueNonZero
            End If

            ' Every requested group below is guarded by this same flag, so an inactive fuel skips
            ' all lookups and messages after op time.
            If fuelDPAsActive Then
                ' ------------------------------------------------------
                '    Initialize the fuel based reported hourly data DPAs.
                ' ------------------------------------------------------

                If setupFuelFlowSODCode Then

                    keyFuelFlowSODCode = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, keyCodeFuelFlowSODCode, fuelCode)

                    dpaFuelFlowSODCode = DirectCast(reportHourlyData.ItemOrNothing(keyFuelFlowSODCode), IDPANumeric)
                    If dpaFuelFlowSODCode Is Nothing Then

                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0348", _
                                $"Can't find DPA for {fuelCode} flow SOD code.", _
                                "Key=" + keyFuelFlowSODCode)

                        success = False

                    End If

                End If

            End If

            If fuelDPAsActive Then
                If setupFuelHIRate Then

                    keyFuelHIRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, keyCodeFuelHIRate, fuelCode)

                    dpaFuelHIRate = DirectCast(reportHourlyData.ItemOrNothing(keyFuelHIRate), IDPANumeric)
                    If dpaFuelHIRate Is Nothing Then

                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0349", _
                                $"Can't find DPA for {fuelCode} heat input rate.", _
                                "Key=" + keyFuelHIRate)

                        success = False

                    End If

                    '  Add Fuel HIRate  Formula ID
                    keyFuelHIRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, keyCodeHIRateFormulaID, fuelCode)

                    ' Whenever heat input rate is requested, the formula ID array is also required
                    ' alongside the rate.
                    dpaFuelHIRateFormulaID = DirectCast(reportHourlyData.ItemOrNothing(keyFuelHIRateFormulaID), IDPA)
                    If dpaFuelHIRateFormulaID Is Nothing Then

                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0350", _
                                $"Can't find DPA for {fuelCode} heat input rate formula ID.", _
                                "Key=" + keyFuelHIRateFormulaID)

                        success = False

                    End If
                End If
            End If

            If fuelDPAsActive Then
                If setupFuelFdFactor OrElse setupFuelFcFactor Then

                    keyFuelFFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, keyCodeFFactor, fuelCode)

                    dpaFuelFFactor = DirectCast(reportHourlyData.ItemOrNothing(keyFuelFFactor), IDPANumeric)
                    If dpaFuelFFactor Is Nothing Then

                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0351", _
                                $"Can't find DPA for {fuelCode} F-factor.", _
                                "Key=" + keyFuelFFactor)

                        success = False

                    End If
                End If
            End If

            If fuelDPAsActive Then

                If setupFuelSO2 Then

                    keyFuelSO2MassRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, keyCodeFuelSO2MassRate, fuelCode)
                    keyFuelSO2MassRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, keyCodeSO2MassRateFormulaID, fuelCode)

                    dpaFuelSO2MassRate = DirectCast(reportHourlyData.ItemOrNothing(keyFuelSO2MassRate), IDPANumeric)

                    If dpaFuelSO2MassRate Is Nothing Then

                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0467", _
                                $"Can't find DPA for {fuelCode} SO2 mass rate.", _
                                "Key=" + keyFuelSO2MassRate)

                        success = False

                    End If

                    dpaFuelSO2MassRateFormulaID = DirectCast(reportHourlyData.ItemOrNothing(keyFuelSO2MassRateFormulaID), IDPA)

                    If dpaFuelSO2MassRateFormulaID Is Nothing Then

                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0468", _
                                $"Can't find DPA for {fuelCode} SO2 mass rate formula ID.", _
                                "Key=" + keyFuelSO2MassRateFormulaID)

                        success = False

                    End If
                End If
            End If


            If fuelDPAsActive Then
                If setupFuelCO2 Then

                    keyFuelCO2MassRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, keyCodeFuelCO2MassRate, fuelCode)
                    keyFuelCO2MassRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, keyCodeCO2MassRateFormulaID, fuelCode)

                    ' With initCO2DPAs set, the CO2 arrays are created empty instead of being
                    ' looked up; SaveCO2DPAs is the matching step that adds them to a dictionary.
                    If initCO2DPAs Then

                        Me.InitCO2DPAs()

                    Else

                        dpaFuelCO2MassRate = DirectCast(reportHourlyData.ItemOrNothing(keyFuelCO2MassRate), IDPANumeric)

                        If dpaFuelCO2MassRate Is Nothing Then

                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0679", _
                                    $"Can't find DPA for {fuelCode} CO2 mass rate.", _
                                    "Key=" + keyFuelCO2MassRate)

                            success = False

                        End If

                        dpaFuelCO2MassRateFormulaID = DirectCast(reportHourlyData.ItemOrNothing(keyFuelCO2MassRateFormulaID), IDPA)

                        If dpaFuelCO2MassRateFormulaID Is Nothing Then

                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0680", _
                                    $"Can't find DPA for {fuelCode} CO2 mass rate formula ID.", _
                                    "Key=" + keyFuelCO2MassRateFormulaID)

                            success = False

                        End If

                    End If

                End If
            End If

            Return success

        End Function

        ''' <summary>
        ''' Creates the CO2 rate and formula ID arrays at the fuel op time begin date. It relies on
        ''' dpaFuelTime and both CO2 keys being set first, as Setup does before calling it.
        ''' </summary>
        Public Sub InitCO2DPAs()

            dpaFuelCO2MassRate = New DPANumeric(Of TermiteDecimal)("[BEM-0683]", dpaFuelTime.BeginDate, keyFuelCO2MassRate)
            dpaFuelCO2MassRate.RoundingDigits = 1    ' Because EDR contains default xx.x pattern fields for two digit precision[rounding].
            dpaFuelCO2MassRateFormulaID = New DPA(Of String)("[BEM-0684]", dpaFuelTime.BeginDate, keyFuelCO2MassRateFormulaID)

        End Sub

        ''' <summary>
        ''' Adds whichever CO2 arrays exist to the given dictionary under their own keys and skips
        ''' any that are still Nothing.
        ''' </summary>
        Public Sub SaveCO2DPAs(ByVal reportHourlyData As DPADictionary)

            If dpaFuelCO2MassRate IsNot Nothing Then reportHourlyData.Add(dpaFuelCO2MassRate.Key, dpaFuelCO2MassRate)
            If dpaFuelCO2MassRateFormulaID IsNot Nothing Then reportHourlyData.Add(dpaFuelCO2MassRateFormulaID.Key, dpaFuelCO2MassRateFormulaID)

        End Sub

        ''' <summary>
        ''' Builds one entry for each config record that is a fuel op time item for this ORIS code
        ''' and unit ID, using the record's fuel type as the fuel code. The ByRef list is replaced
        ''' with a new list up front, so callers can read Count even when no fuel qualifies. A fuel
        ''' whose Setup fails is left out and raises BEM-0352 in addition to Setup's own message.
        ''' The remaining fuels are still returned, success becomes False, and entries follow the
        ''' enumeration order of the config dictionary's values.
        ''' </summary>
        Friend Shared Function GetKDsForAllFuels( _
                ByVal mp As MonitoringPlan, _
                ByVal usp As IUnitStackPipe, _
                ByVal firstDateInQuarter As DateTime, _
                ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
                ByVal reportHourlyData As DPADictionary, _
                ByVal setupFuelFlowSODCode As Boolean, _
                ByVal setupFuelHIRate As Boolean, _
                ByVal setupFdFactor As Boolean, _
                ByVal setupFcFactor As Boolean, _
                ByVal setupSO2 As Boolean, _
                ByVal setupCO2 As Boolean, _
                ByVal initCO2DPAs As Boolean, _
                ByRef fuelKDs As IList(Of FuelKeysAndDPAs)) As Boolean

            Dim success As Boolean = True

            fuelKDs = New List(Of FuelKeysAndDPAs)
            For Each breezeHourlyConfigRecord As BreezeHourlyConfigRecord In breezeHourlyConfigRecords.Values

                If breezeHourlyConfigRecord.IsFuelOpTime AndAlso breezeHourlyConfigRecord.ORIS = mp.ORISCode_ AndAlso breezeHourlyConfigRecord.UnitStackPipeID = usp.ID_ Then

                    Dim fuelKD As New FuelKeysAndDPAs
                    If fuelKD.Setup(mp, usp, breezeHourlyConfigRecord.FuelType, firstDateInQuarter, reportHourlyData, setupFuelFlowSODCode, setupFuelHIRate, setupFdFactor, _
                            setupFcFactor, setupSO2, setupCO2, initCO2DPAs) Then
                        fuelKDs.Add(fuelKD)
                    Else

                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0352", _
                                "FuelKeysAndDPAs.Setup() failed.", _
                                "Item=" & breezeHourlyConfigRecord.ItemName)

                        success = False

                    End If

                End If

            Next

            Return success

        End Function

    End Class

    ' Stores DPAs for handling F-21D
    Friend Class RawFuelDPAs

        Public dpaFuelTime As IDPANumeric

        Public dpaFuelFlow As IDPANumeric

        ''' <summary>
        ''' Loads the raw, not reported, op time and flow arrays for one unit and fuel, using
        ''' HourlyParameterFunctions item names rather than reported keys. Gas uses the gas flow
        ''' item. Oil uses volumetric flow when an OILV system is defined for the fuel in the
        ''' quarter, and mass flow otherwise. An unknown fuel jumps to Finished and returns False.
        ''' Otherwise both lookups are checked, so both messages can appear.
        ''' </summary>
        Friend Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal fuel As String, ByVal rawHourlyData As DPADictionary, ByVal firstDateInQuarter As DateTime) As Boolean

            Dim success As Boolean = True

            Dim keyFuelTime As String
            Dim keyFuelFlow As String

            If FuelCodes.IsGas(fuel) Then

                keyFuelTime = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_Time, fuel)
                keyFuelFlow = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_FlowVMC, fuel)

            ElseIf FuelCodes.IsOil(fuel) Then

                If usp.IsMonitoringSystemDefined_(SystemTypeCodeType.OILV, fuel, firstDateInQuarter, CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)) Then
                    keyFuelTime = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_Time, fuel)
                    keyFuelFlow = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_VolFlowVMC, fuel)
                Else
                    keyFuelTime = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_Time, fuel)
                    keyFuelFlow = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_MassFlowVMC, fuel)
                End If

            Else

                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0819", _
                        $"'{fuel}' is not a recognized fuel code.")

                success = False

                GoTo Finished

            End If

            dpaFuelTime = DirectCast(rawHourlyData.ItemOrNothing(keyFuelTime), IDPANumeric)
            dpaFuelFlow = DirectCast(rawHourlyData.ItemOrNothing(keyFuelFlow), IDPANumeric)

            If dpaFuelTime Is Nothing Then

                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0820", $"Cannot find raw fuel usage time for fuel '{fuel}'.")

                success = False

            End If

            If dpaFuelFlow Is Nothing Then

                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0821", $"Cannot find raw fuel flow data for fuel '{fuel}'.")

                success = False

            End If

Finished:

            Return success

        End Function

    End Class

    ' Stores reported DPAs for handling F-21D
    Friend Class PipeFuelDPAs

        Public dpaFuelTime As IDPANumeric
        Public dpaFuelHeatRate As IDPANumeric

        Public dpaFuelFlowVolSODC As IDPANumeric
        Public dpaFuelFlowMassSODC As IDPANumeric

        ''' <summary>
        ''' Loads a common pipe's reported op time, heat input rate and SOD code arrays for one
        ''' fuel. Only time and heat rate are required, and the SOD arrays may be Nothing. The mass
        ''' code key is built only for oil, so gas leaves dpaFuelFlowMassSODC Nothing. TryCast turns
        ''' an entry of the wrong type into Nothing instead of throwing.
        ''' </summary>
        Friend Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal fuel As String, ByVal reportHourlyData As DPADictionary, ByVal firstDateinquarter As DateTime) As Boolean

            Dim success As Boolean = True

            Dim keyFuelTime As String
            Dim keyFuelHeatRate As String
            Dim keyFlowVolSODC As String
            Dim keyFuelFlowMassSODC As String

            If FuelCodes.IsGas(fuel) Then

                keyFuelTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_(), ReportedHourlyDataParameterEnum.Gas_Time, fuel)
                keyFuelHeatRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_(), ReportedHourlyDataParameterEnum.Gas_HIRate, fuel)
                ' For gas, the single flow rate code is stored as the volumetric SOD array.
                keyFlowVolSODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_(), ReportedHourlyDataParameterEnum.Gas_FlowRateCode, fuel)

            ElseIf FuelCodes.IsOil(fuel) Then

                keyFuelTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_(), ReportedHourlyDataParameterEnum.Oil_Time, fuel)
                keyFuelHeatRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_(), ReportedHourlyDataParameterEnum.Oil_HIRate, fuel)
                keyFlowVolSODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_(), ReportedHourlyDataParameterEnum.Oil_VolFlowRateCode, fuel)
                keyFuelFlowMassSODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_(), ReportedHourlyDataParameterEnum.Oil_MassFlowRateCode, fuel)

            Else

                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0901", _
                        $"'{fuel}' is not a recognized fuel code.")

                success = False

                GoTo Finished

            End If

            dpaFuelTime = TryCast(reportHourlyData.ItemOrNothing(keyFuelTime), IDPANumeric)
            dpaFuelHeatRate = TryCast(reportHourlyData.ItemOrNothing(keyFuelHeatRate), IDPANumeric)
            dpaFuelFlowVolSODC = TryCast(reportHourlyData.ItemOrNothing(keyFlowVolSODC), IDPANumeric)
            If keyFuelFlowMassSODC IsNot Nothing Then dpaFuelFlowMassSODC = TryCast(reportHourlyData.ItemOrNothing(keyFuelFlowMassSODC), IDPANumeric)

            ' Missing time or heat rate makes Setup fail, and GetReportedPipeFuelDataForF21D then
            ' leaves this fuel out for the pipe.
            If dpaFuelTime Is Nothing Then

                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0902", $"Cannot find reported fuel usage time for fuel '{fuel}'.")
                success = False

            End If

            If dpaFuelHeatRate Is Nothing Then

                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0903", $"Cannot find reported fuel heat rate for fuel '{fuel}'.")
                success = False

            End If

Finished:
            Return success

        End Function

    End Class

    ' Stores the pipe/fuel DPAs for handling F-21D
    Friend Class FuelKeyDictionary(Of T)
        Inherits Dictionary(Of String, T)

        ''' <summary>
        ''' Add passes straight to Dictionary.Add, so adding a fuel code twice throws. The tree
        ''' builders check ContainsFuel first and keep the first entry. Codes are compared with the
        ''' default string comparer, so case matters.
        ''' </summary>
        Public Overloads Sub Add(ByVal fuelcode As String, ByVal o As T)
            MyBase.Add(fuelcode, o)
        End Sub

        Public Function ContainsFuel(ByVal fuelcode As String) As Boolean
            Return Me.ContainsKey(fuelcode)
        End Function

        ''' <summary>
        ''' Indexing an absent fuel code throws KeyNotFoundException, so callers test ContainsFuel
        ''' or ContainsUSPandFuel first where a fuel may be missing.
        ''' </summary>
        Default Public Overloads Property FuelItem(ByVal fuelcode As String) As T
            Get
                Return MyBase.Item(fuelcode)
            End Get
            Set(value As T)
                MyBase.Item(fuelcode) = value
            End Set
        End Property

        ''' <summary>
        ''' Fuels returns the dictionary's live key collection, so adding a fuel while enumerating
        ''' it throws.
        ''' </summary>
        Public ReadOnly Property Fuels As Dictionary(Of String, T).KeyCollection
            Get
                Return MyBase.Keys
            End Get
        End Property

    End Class
    ' Stores the unit/pipe/fuel DPAs for handling F-21D
    Friend Class USPFuelKeyDictionaryTree(Of T)
        Inherits Dictionary(Of String, FuelKeyDictionary(Of T))

        ''' <summary>
        ''' The tree is a two-level lookup from unit, stack or pipe ID to a FuelKeyDictionary that
        ''' maps fuel code to data. Add throws on a duplicate ID, so builders check ContainsUSP
        ''' first.
        ''' </summary>
        Public Overloads Sub Add(ByVal uspID As String, ByVal fueldpadic As FuelKeyDictionary(Of T))
            MyBase.Add(uspID, fueldpadic)
        End Sub

        Public Function ContainsUSP(ByVal uspID As String) As Boolean
            Return Me.ContainsKey(uspID)
        End Function

        ''' <summary>
        ''' Checks both levels without throwing; AndAlso keeps the inner lookup from running when
        ''' the ID is absent.
        ''' </summary>
        Public Function ContainsUSPandFuel(ByVal uspID As String, fuelcode As String) As Boolean
            Return Me.ContainsKey(uspID) AndAlso _
                MyBase.Item(uspID).ContainsFuel(fuelcode)
        End Function

        Default Public Overloads Property USPItem(ByVal uspID As String) As FuelKeyDictionary(Of T)
            Get
                Return MyBase.Item(uspID)
            End Get
            Set(value As FuelKeyDictionary(Of T))
                MyBase.Item(uspID) = value
            End Set
        End Property

        ''' <summary>
        ''' The getter goes through both indexers and throws when either the ID or the fuel is
        ''' absent.
        ''' </summary>
        Public Property USPFuelItem(ByVal uspID As String, ByVal fuelcode As String) As T
            Get
                Return Me.USPItem(uspID).FuelItem(fuelcode)
            End Get
            Set(value As T)
            End Set
        End Property

        Public ReadOnly Property USPIDs As Dictionary(Of String, FuelKeyDictionary(Of T)).KeyCollection
            Get
                Return MyBase.Keys
            End Get
        End Property

        ''' <summary>
        ''' Scans every common pipe in the plan and gathers the fuel codes of its gas or oil flow
        ''' systems that are active in the quarter. Then, for each unit linked to the pipe in the
        ''' quarter, it loads raw data for each of the unit's fuels found in that list. The fuel
        ''' list is not cleared between pipes, so a unit on a later pipe is also matched against
        ''' fuels seen on earlier pipes. Only the first successful setup is kept for each unit and
        ''' fuel, and a failed setup is skipped after raising its own messages.
        ''' </summary>
        Friend Shared Function GetRawUnitFuelDataForF21D( _
                ByVal mp As MonitoringPlan, _
                ByVal firstDateInQuarter As DateTime, _
                ByVal rawHourlyData As DPADictionary) As USPFuelKeyDictionaryTree(Of RawFuelDPAs)

            Dim rawFuelDPAs As New USPFuelKeyDictionaryTree(Of RawFuelDPAs)

            Dim pipeFuelCode As String = ""
            Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            ' This collection stores the active fuels for all common pipes serving a unit.
            Dim fuels As New List(Of String)

            ' The unit may burn different fuels in common pipe.
            For Each pipe As IUnitStackPipe In mp.UnitsStacksPipes_
                If UnitStackPipeIDFunctions.IsCommonPipeID(pipe.ID_) Then

                    For Each system As MonitoringSystemData In pipe.MonitoringSystemData
                        If system.IsSystemActive(firstDateInQuarter, lastDateInQuarter) Then
                            If system.IsGasFlowSystem_ OrElse system.IsOilFlowSystem_ Then

                                pipeFuelCode = system.FuelCode_
                                ' A flow system without a fuel code raises BEM-0906 and skips only
                                ' that system.
                                If String.IsNullOrEmpty(pipeFuelCode) Then
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0906", $"Unable to find fuel code for pipe ID '{pipe.ID_}'.")
                                    Continue For
                                Else
                                    If Not fuels.Contains(pipeFuelCode) Then fuels.Add(pipeFuelCode)
                                End If

                            End If
                        End If
                    Next

                    ' Units linked to the pipe at any time in the quarter are included, so a unit
                    ' that joined or left the pipe mid-quarter still has its raw data loaded.
                    Dim unitIDsForStackPipeList As List(Of String) = mp.UnitIDsForStackPipe_(pipe.ID_, firstDateInQuarter, lastDateInQuarter)
                    For Each unitID As String In unitIDsForStackPipeList
                        Dim unit As UnitData = mp.FindUnit_(unitID)

                        If unit IsNot Nothing Then
                            For Each f As UnitFuelData In unit.UnitFuelData

                                Dim nData As New RawFuelDPAs
                                ' AndAlso makes Setup, with its messages, run only for fuels that
                                ' some common pipe carries.
                                If fuels.Contains(f.FuelCode_) AndAlso nData.Setup(mp, mp.FindUnitStackPipe_(unitID), f.FuelCode_, rawHourlyData, firstDateInQuarter) Then

                                    Dim fueldpas As FuelKeyDictionary(Of RawFuelDPAs)
                                    If Not rawFuelDPAs.ContainsUSP(unitID) Then
                                        fueldpas = New FuelKeyDictionary(Of RawFuelDPAs)
                                        rawFuelDPAs.Add(unitID, fueldpas)
                                    Else
                                        fueldpas = rawFuelDPAs(unitID)
                                    End If
                                    If Not fueldpas.ContainsFuel(f.FuelCode_) Then _
                                        fueldpas.Add(f.FuelCode_, nData)

                                End If

                            Next

                        End If

                    Next

                End If
            Next

            Return rawFuelDPAs

        End Function

        ''' <summary>
        ''' Builds the pipe side of the F-21D data. For each common pipe, every active gas or oil
        ''' flow system with a fuel code gets a PipeFuelDPAs entry keyed by pipe ID and fuel code.
        ''' When several systems on one pipe share a fuel, only the first successful setup is kept.
        ''' </summary>
        Friend Shared Function GetReportedPipeFuelDataForF21D(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary) As USPFuelKeyDictionaryTree(Of PipeFuelDPAs)

            Dim pipeFuelDPAs As New USPFuelKeyDictionaryTree(Of PipeFuelDPAs)

            Dim pipeFuelCode As String = ""

            Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            Dim pipes As IUnitStackPipe() = mp.UnitsStacksPipes_

            For Each pipe As IUnitStackPipe In pipes
                If UnitStackPipeIDFunctions.IsCommonPipeID(pipe.ID_) Then

                    For Each system As MonitoringSystemData In pipe.MonitoringSystemData
                        If system.IsSystemActive(firstDateInQuarter, lastDateInQuarter) Then
                            If system.IsGasFlowSystem_ OrElse system.IsOilFlowSystem_ Then

                                pipeFuelCode = system.FuelCode_

                                Dim pData As New PipeFuelDPAs

                                If String.IsNullOrEmpty(pipeFuelCode) Then
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0907", $"Unable to find fuel code for pipe ID '{pipe.ID_}'.")
                                    Continue For
                                Else
                                    ' A pipe ID is added to the tree only after one of its setups
                                    ' succeeds, so ContainsUSP means the pipe has at least one
                                    ' usable fuel and a pipe whose setups all fail is left out.
                                    If pData.Setup(mp, pipe, pipeFuelCode, reportHourlyData, firstDateInQuarter) Then

                                        Dim fueldpas As FuelKeyDictionary(Of PipeFuelDPAs)
                                        If Not pipeFuelDPAs.ContainsUSP(pipe.ID_) Then
                                            fueldpas = New FuelKeyDictionary(Of PipeFuelDPAs)
                                            pipeFuelDPAs.Add(pipe.ID_, fueldpas)
                                        Else
                                            fueldpas = pipeFuelDPAs(pipe.ID_)
                                        End If
                                        If Not fueldpas.ContainsFuel(pipeFuelCode) Then _
                                            fueldpas.Add(pipeFuelCode, pData)

                                    End If

                                End If

                            End If
                        End If
                    Next

                End If
            Next

            Return pipeFuelDPAs

        End Function

    End Class

End Class

End Namespace
