' Range-checks and consistency-checks one quarter of hourly gas and oil fuel data, using fixed
' limits, the monitoring plan and official QA data, and adds each problem found to a shared
' ConflictCollection. Run walks the fuel op-time configuration records for the plan's ORIS code.
' For each one it fetches the op-time DPA and, when the fuel is used in an MID, the MID DPA, then
' calls the private checks in a fixed order. Each check builds item names with AssembleItemName,
' looks up the config record and raw DPA, and returns False when something it needs is missing.
' Run folds every result into one success flag.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.OfficialData

''' <summary>
''' The module holds only constants and stateless functions. No check reads another check's result,
''' and the only shared outputs are the ConflictCollection and the messages raised through
''' MessageRaising. Reordering the calls in Run therefore changes only the order in which conflicts
''' and messages are produced. Program errors such as missing records or DPAs go to MessageRaising
''' with ProgErr severity and never into the conflict collection.
''' </summary>
Module FuelRangeCheck

    ''' <summary>
    ''' These are the gas GCV Source Of Data codes that the consistency checks treat specially: 3
    ''' means monthly sampling and 0 means continuous sampling. Both codes are also in the allowed
    ''' gas list in IsGCVSODCodeValid, so a code can pass the validity check and still fail a
    ''' consistency check.
    ''' </summary>
    Private Const cGasGCVSampleCode_MonthlySampling As Integer = 3
    Private Const cGasGCVSampleCode_Continuous As Integer = 0
    ''' <summary>
    ''' These are limits on how many times the GCV value may change in one quarter. With monthly
    ''' sampling, more than 6 changes is flagged. With continuous sampling, fewer than 200 changes
    ''' is flagged. Changes are counted as in CheckConsistency_GasGCV, where the first move away
    ''' from a null or zero starting value is not counted.
    ''' </summary>
    Private Const cMaxGCVChanges_MonthlySampling As Integer = 6
    Private Const cMaxGCVChanges_ContinuousSampling As Integer = 200   ' would you ever expect this to change 200 or more times?

    ''' <summary>
    ''' These are conflict message templates filled by String.Format. Placeholder {0} always takes
    ''' the user-friendly item name, and later placeholders take the offending value or code, units,
    ''' monitor code or MID, as each template shows. The code lists written into the text must be
    ''' kept in step with the matching Is...Valid function, because the message is the only place a
    ''' user sees the allowed set.
    ''' </summary>
    Private Const cDownWithHighValue As String = "{0} is rather high ({1} {2}) but the monitor code (MC {3:00}) indicates the fuel is offline."
    Private Const cGCVSODCodeIsBad_Gas As String = "{0} ({1}) is not one of the allowed gas GCV Source Of Data codes (0,2,3,4,6,7,8)."
    Private Const cGCVSODCodeIsBad_Oil As String = "{0} ({1}) is not one of the allowed oil GCV Source Of Data codes (1,2,5,6,7,8)."
    Private Const cOilDensitySODCodeIsBad As String = "{0} is not one of the allowed Source Of Data codes (1,2,5,6,7,8)."
    Private Const cSulfurContentSODCodeIsBad_Gas As String = "{0} ({1}) is not one of the allowed gas sulfur content Source Of Data codes (0,2,4,5,6,7,8)."
    Private Const cSulfurContentSODCodeIsBad_Oil As String = "{0} ({1}) is not one of the allowed oil sulfur content Source Of Data codes (1,2,5,6,7,8)."
    ''' <summary>
    ''' In the four change-count templates, {1} receives the change count, or the sample code in the
    ''' "never changed" variants. The sample code is passed from the constants above, not read again
    ''' from the data, so the code shown always matches the branch that raised the conflict.
    ''' </summary>
    Private Const cGCVChangesTooMuch_MonthlySampling As String = "{0} changed {1} times during the quarter, but the Source Of Data code ({2}) indicates that monthly fuel sampling is used."
    Private Const cGCVNeverChanges_MonthlySampling As String = "{0} never changed during the quarter, but the Source Of Data code ({1}) indicates that monthly fuel sampling is used."
    Private Const cGCVChangesTooLittle_GCH As String = "{0} changed {1} times during the quarter, but the Source Of Data code ({2}) indicates that continuous/hourly sampling is used."
    Private Const cGCVNeverChanges_GCH As String = "{0} never changed during the quarter, but the Source Of Data code ({1}) indicates that continuous/hourly sampling is used."
    ''' <summary>
    ''' In the three gas chromatograph templates, {1} is the hour's GCV source code and {2} is the
    ''' MID whose monitoring system was searched for a GC component.
    ''' CheckConsistency_GCVGasChromatograph_OneHour chooses the template.
    ''' </summary>
    Private Const cGasChromatographExists_1 As String = "{0} ({1}) indicates monthly sampling, but a gas chromatograph is defined for monitoring system {2} in the monitoring plan."
    Private Const cGasChromatographExists_2 As String = "{0} ({1}) does not indicate continuous sampling, but a gas chromatograph is defined for monitoring system {2} in the monitoring plan."
    Private Const cGasChromatographDoesNotExist As String = "{0} ({1}) indicates continuous sampling, but no gas chromatograph is defined for monitoring system {2} in the monitoring plan."
    Private Const cAEParamStatusIsBad As String = "{0} {1} is not one of the allowed codes (Z,Y,N,X,W,U,E,M)."
    Private Const cAENoCurveInEffect As String = "No Appendix E NOx curve is in effect for {0}. Will report MER."
    ''' <summary>
    ''' In the Z and W templates, {1} is the computed hourly heat input rate, rounded to one decimal
    ''' place, and {2} is the lowest or highest test heat input found in the hour's Appendix E test
    ''' summary.
    ''' </summary>
    Private Const cAEParamStatusZIsInconsistent As String = "{0} Z is inconsistent with fuel heat input rate ({1} mmbtu/hr) and lowest point on the curve ({2} mmbtu/hr)."
    Private Const cAEParamStatusWIsInconsistent As String = "{0} W is inconsistent with fuel heat input rate ({1} mmbtu/hr) and highest point on the curve ({2} mmbtu/hr)."

    ''' <summary>
    ''' This string is appended directly to unitFolder with no separator handling. The result is the
    ''' folder that CheckConsistency_AEParamStatusAgainstHIAndCurve checks for and parses as
    ''' official QA history before it can read test summaries.
    ''' </summary>
    Private Const cOfficialDataFolder As String = "\Official Data"

    Public Function Run(ByVal mp As MonitoringPlan, _
                        ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                        ByVal rawHourlyData As DPADictionary, _
                        ByVal unitFolder As String, _
                        ByVal conflicts As ConflictCollection) As Boolean

        ' range check qhlbYYYYiOdMMdDD DPAs
        Dim success As Boolean = True

        ' Every record in the dictionary is visited, but only op-time records whose ORIS matches
        ' the plan are processed. Each qualifying record is handled on its own. itemPass tracks
        ' whether this record's prerequisites were found, and success accumulates across all
        ' records, so one bad record does not stop the others from being checked.
        For Each breezeFuelOpTimeRecord As BreezeHourlyConfigRecord In breezeRecords.Values
            Dim itemPass As Boolean = True
            If breezeFuelOpTimeRecord.ORIS = mp.ORISCode_ _
                    AndAlso breezeFuelOpTimeRecord.IsFuelOpTime Then

                ' get data for fuel time
                Dim dpaFuel As IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(breezeFuelOpTimeRecord.ItemName), IDPANumeric)

                ' fuelUsedDuringQuarter keeps the Boolean default False when the op-time DPA is
                ' missing. Otherwise it is True when at least one hour holds a non-null, non-zero
                ' op-time. This flag gates every check inside the itemPass block, so a fuel that
                ' never ran gets none of them.
                Dim fuelUsedDuringQuarter As Boolean

                ' Without an op-time DPA nothing can be aligned by hour. Clearing itemPass here
                ' also suppresses the offline op-time check at the end of the loop body, so this
                ' record produces only the program-error message.
                If dpaFuel Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0006",
                                                "Can't run fuel range check because fuel op-time DPA is missing.",
                                                New String() {"Key=" & breezeFuelOpTimeRecord.ItemName})
                    itemPass = False
                    success = False
                Else
                    fuelUsedDuringQuarter = Not dpaFuel.AreAllValuesNullOrZero
                End If

                ' does this system report MIDs (is fuel used in any MID during the quarter)?
                Dim USP As IUnitStackPipe = mp.FindUnitStackPipe_(breezeFuelOpTimeRecord.UnitStackPipeID)
                Dim fuelUsedInMID As Boolean
                ' Fuel counts as used in an MID when the plan's unit-stack-pipe exists and
                ' IsADUsedForFuel_ holds for this fuel type at the op-time DPA's first or last
                ' timestamp. Only those two ends of the quarter are tested. When the
                ' unit-stack-pipe or the op-time DPA is missing, fuelUsedInMID is False.
                If Not USP Is Nothing AndAlso Not dpaFuel Is Nothing AndAlso _
                            (USP.IsADUsedForFuel_(breezeFuelOpTimeRecord.FuelType, dpaFuel.BeginDate) OrElse _
                             USP.IsADUsedForFuel_(breezeFuelOpTimeRecord.FuelType, dpaFuel.EndDate)) Then
                    fuelUsedInMID = True
                Else
                    fuelUsedInMID = False
                End If

                ' get data for fuel MID, if necessary
                Dim breezeMIDRecord As BreezeHourlyConfigRecord
                Dim dpaFuelMID As DPA(Of String) = Nothing
                Dim breezeMIDRecordKey As String
                ' The MID key uses the same ORIS, unit-stack-pipe and fuel type as the op-time
                ' record and differs only in the parameter. Gas_Time records use Gas_MID, and any
                ' other op-time parameter is treated as oil and uses Oil_MID.
                If breezeFuelOpTimeRecord.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
                    breezeMIDRecordKey = HourlyParameterFunctions.AssembleItemName(breezeFuelOpTimeRecord.ORIS, _
                                                                                   breezeFuelOpTimeRecord.UnitStackPipeID, _
                                                                                   BreezeHourlyParameterEnum.Gas_MID, _
                                                                                   breezeFuelOpTimeRecord.FuelType)
                Else
                    breezeMIDRecordKey = HourlyParameterFunctions.AssembleItemName(breezeFuelOpTimeRecord.ORIS, _
                                                                                   breezeFuelOpTimeRecord.UnitStackPipeID, _
                                                                                   BreezeHourlyParameterEnum.Oil_MID, _
                                                                                   breezeFuelOpTimeRecord.FuelType)
                End If
                ' The MID config record is looked up every time but is required only when
                ' fuelUsedInMID is True. Otherwise dpaFuelMID stays Nothing, and the checks that
                ' need MID data are either skipped by Run or handle Nothing themselves, as
                ' CheckRange_FuelFlow does.
                breezeMIDRecord = breezeRecords.ItemOrNothing(breezeMIDRecordKey)
                If fuelUsedInMID Then
                    If breezeMIDRecord Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0007",
                                                    "Can't run fuel range check because fuel MID BreezeHourly record is missing.",
                                                    New String() {"Key=" & breezeMIDRecordKey})
                        ' itemPass is cleared, so the checks below are skipped for this record.
                        itemPass = False
                        success = False
                    Else
                        ' TryCast returns Nothing both when no DPA is stored under the record's
                        ' item name and when the stored DPA is not a DPA(Of String). Either case
                        ' is reported below as a missing MID DPA.
                        dpaFuelMID = TryCast(rawHourlyData.ItemOrNothing(breezeMIDRecord.ItemName), DPA(Of String))
                        If dpaFuelMID Is Nothing Then
                            If fuelUsedInMID Then
                                MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0008",
                                                            "Can't run fuel range check because fuel MID DPA is missing.",
                                                            New String() {"Key=" & breezeMIDRecordKey})
                                ' itemPass is cleared, so this record is skipped and the loop goes
                                ' on to the next record.
                                itemPass = False
                                success = False
                            End If
                        End If
                    End If
                End If

                ' The range checks run only when every prerequisite was found and the op-time data
                ' shows use during the quarter.
                If itemPass Then

                    ' do any or all checks in FUEL FLOW
                    If fuelUsedDuringQuarter Then
                        ' VB's And operator evaluates both operands, so every check runs and adds
                        ' its conflicts even after an earlier check returned False. Replacing it
                        ' with AndAlso would silently skip all later checks for the record after
                        ' the first failure.
                        success = success And CheckRange_FuelFlow(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, dpaFuelMID, fuelUsedDuringQuarter, conflicts)

                        ' The op-time check runs here under BCC-0009 for every used fuel. The call
                        ' near the end of the loop adds BCC-0216 for records not used in an MID. A
                        ' used, non-MID record therefore gets both checks, and an unused, non-MID
                        ' record gets only the later one.
                        success = success And RangeCheck.CheckOpTime(mp, breezeFuelOpTimeRecord, dpaFuel, conflicts, "BCC-0009")

                        ' do any or all checks in FUEL GCV
                        If fuelUsedInMID Then
                            ' The GCV range and GCV source code checks run only when fuel is used
                            ' in an MID. For oil, GetMinMaxExpectedGCV takes its limits from the
                            ' fuel flow units of each hour's MID system, which it cannot do
                            ' without the MID DPA.
                            success = success And CheckRange_GCV(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, dpaFuelMID, fuelUsedDuringQuarter, conflicts)
                            success = success And CheckRange_GCVSODCode(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, fuelUsedDuringQuarter, conflicts)
                        End If

                        ' These two checks apply only to gas. The first compares how often GCV
                        ' changes with the sampling code. The second compares the sampling code
                        ' with whether the MID's monitoring system contains a gas chromatograph.
                        If breezeFuelOpTimeRecord.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
                            If fuelUsedInMID Then
                                success = success And CheckConsistency_GasGCV(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, fuelUsedDuringQuarter, conflicts)
                                success = success And CheckConsistency_GCVGasChromatograph(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, dpaFuelMID, fuelUsedDuringQuarter, conflicts)
                            End If
                        End If

                        ' do any or all checks in GAS SO2 DEFAULT EMISSION RATE
                        If breezeFuelOpTimeRecord.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
                            ' Only gas has an SO2 default emission rate parameter here. The check
                            ' returns True without checking when the flat file has no config
                            ' record for it.
                            success = success And CheckRange_GasSO2DefaultEmissionRate(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, fuelUsedDuringQuarter, conflicts)
                        End If

                        ' do any or all checks in FUEL SULFUR CONTENT
                        success = success And CheckRange_SulfurContent(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, fuelUsedDuringQuarter, conflicts)

                        ' The sulfur content and sulfur source-code checks run for both gas and
                        ' oil, choosing parameters and allowed codes by whether the op-time
                        ' parameter is Gas_Time.
                        success = success And CheckRange_SulfurContentSODCode(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, fuelUsedDuringQuarter, conflicts)

                        ' do any or all checks in fuel F-factors
                        If breezeFuelOpTimeRecord.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
                            ' The Fd and Fc factor checks use a parameter and conflict code chosen
                            ' by fuel, so each fuel and factor pair produces conflicts that can be
                            ' told apart. A record whose parameter is neither Gas_Time nor
                            ' Oil_Time gets no F-factor check.
                            success = success And RangeCheck.CheckFFactorValue(BreezeHourlyParameterEnum.Gas_FdFactor, mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, conflicts, "BCC-0010")
                            success = success And RangeCheck.CheckFFactorValue(BreezeHourlyParameterEnum.Gas_FcFactor, mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, conflicts, "BCC-0011")
                        ElseIf breezeFuelOpTimeRecord.Parameter = BreezeHourlyParameterEnum.Oil_Time Then
                            success = success And RangeCheck.CheckFFactorValue(BreezeHourlyParameterEnum.Oil_FdFactor, mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, conflicts, "BCC-0012")
                            success = success And RangeCheck.CheckFFactorValue(BreezeHourlyParameterEnum.Oil_FcFactor, mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, conflicts, "BCC-0013")
                        End If

                        ' do any or all checks in OIL DENSITY
                        If breezeFuelOpTimeRecord.Parameter = BreezeHourlyParameterEnum.Oil_Time Then
                            ' The density range check needs the MID because its limits come from
                            ' the MID system's fuel flow units. The density source-code check does
                            ' not need the MID, so it runs for every used oil record.
                            If fuelUsedInMID Then
                                success = success And CheckRange_OilDensity(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, dpaFuelMID, fuelUsedDuringQuarter, conflicts)
                            End If
                            success = success And CheckRange_OilDensitySODCode(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, fuelUsedDuringQuarter, conflicts)
                        End If

                        'do any or all checks in appendix E parameter status
                        success = success And CheckRange_AEParamStatus(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, fuelUsedDuringQuarter, conflicts)

                        ' do any or all check for appendix E parameter status consistency with heat input and curves
                        success = success And CheckConsistency_AEParamStatusAgainstHIAndCurve(mp, breezeRecords, breezeFuelOpTimeRecord, rawHourlyData, dpaFuel, fuelUsedDuringQuarter, unitFolder, conflicts)

                    End If

                End If

                ' if not using the MID method, we will still report offline op time
                If itemPass Then
                    ' This call runs whether or not fuel was used during the quarter, so op-time
                    ' is still reported for fuels that do not use the MID method.
                    If Not fuelUsedInMID Then
                        success = success And RangeCheck.CheckOpTime(mp, breezeFuelOpTimeRecord, dpaFuel, conflicts, "BCC-0216")
                    End If
                End If

            End If
        Next

        ' The result is False when any record lacked a prerequisite or any check returned False.
        ' In the checks defined in this module, adding a conflict never clears success.
        Return success

    End Function

    '' FUEL FLOW CHECKS


    ' fuel flow max range check (and number range check)
    Private Function CheckRange_FuelFlow(ByVal mp As MonitoringPlan, _
                                         ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                         ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                         ByVal rawHourlyData As DPADictionary, _
                                         ByVal dpaFuelTime As IDPANumeric, _
                                         ByVal dpaFuelMID As DPA(Of String), _
                                         ByVal fuelUsedDuringQuarter As Boolean, _
                                         ByVal conflicts As ConflictCollection) As Boolean

        ' Fuel flow is compared with a per-hour minimum taken from plan defaults and a per-hour
        ' maximum taken from the MID system's fuel flow data, and offline hours are then checked
        ' for high values. The function returns False only when a config record or DPA is missing
        ' or a helper fails. Conflicts found in the data do not change the result.
        Dim success As Boolean = True

        ' get info for fuel flow
        Dim breezeFlowRecord As BreezeHourlyConfigRecord
        Dim dpaFlowName As String
        ' For gas, the flow surrogate record is preferred and Gas_FlowVMC is used only when no
        ' surrogate record exists. Whichever record is found supplies both breezeFlowRecord and
        ' the name used for the DPA lookup below.
        If fuelTimeBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
            ' get surrogate for gas flow
            dpaFlowName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                    fuelTimeBreezeRec.UnitStackPipeID, _
                                                                    BreezeHourlyParameterEnum.GasFlowSurrogate, _
                                                                    fuelTimeBreezeRec.FuelType)
            breezeFlowRecord = breezeRecords.ItemOrNothing(dpaFlowName)
            If breezeFlowRecord Is Nothing Then
                dpaFlowName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                        fuelTimeBreezeRec.UnitStackPipeID, _
                                                                        BreezeHourlyParameterEnum.Gas_FlowVMC, _
                                                                        fuelTimeBreezeRec.FuelType)
                breezeFlowRecord = breezeRecords.ItemOrNothing(dpaFlowName)
            End If
            ' parameter code 29001
            If breezeFlowRecord Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0014",
                                            "Can't run gas flow conflict check because BreezeHourly record is missing.",
                                            New String() {"Key=" & dpaFlowName})
                ' The early return skips the minimum, maximum and offline checks for this fuel.
                ' Run still continues with the other checks because it combines results with a
                ' non-short-circuit And.
                Return False
            End If
        Else
            ' oil
            dpaFlowName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                    fuelTimeBreezeRec.UnitStackPipeID, _
                                                                    BreezeHourlyParameterEnum.Oil_VolFlowVMC, _
                                                                    fuelTimeBreezeRec.FuelType)
            breezeFlowRecord = breezeRecords.ItemOrNothing(dpaFlowName)
            ' For oil, the volumetric flow record is tried first and the mass flow record is the
            ' fallback. The error message lists both keys tried. dpaFlowName is switched to the
            ' mass flow name only when that record exists, so the DPA lookup uses the same
            ' parameter as breezeFlowRecord.
            If breezeFlowRecord Is Nothing Then
                ' parameter code 30003
                Dim dpaFlowNameMM As String
                dpaFlowNameMM = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                        fuelTimeBreezeRec.UnitStackPipeID, _
                                                                        BreezeHourlyParameterEnum.Oil_MassFlowVMC, _
                                                                        fuelTimeBreezeRec.FuelType)
                breezeFlowRecord = breezeRecords.ItemOrNothing(dpaFlowNameMM)
                If breezeFlowRecord Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0015",
                                                "Can't run oil flow conflict check because BreezeHourly record is missing.",
                                                New String() {"Key1=" & dpaFlowName, "Key2=" & dpaFlowNameMM})
                    Return False
                Else
                    dpaFlowName = dpaFlowNameMM
                End If
            End If
        End If

        ' get data for fuel flow
        Dim dpaFuelFlow As IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(dpaFlowName), IDPANumeric)
        ' The config record can exist while its DPA is absent from rawHourlyData. TryCast also
        ' returns Nothing for a DPA that is not numeric, and both cases are reported the same way.
        If dpaFuelFlow Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0016",
                                        "Can't run fuel flow conflict check because DPA is missing.",
                                        New String() {"Key=" & dpaFlowName})
            Return False
        End If

        ' get min fuel flow override value DPA and "in effect" DPA
        Dim dpaMinFuelFlowAllowed As IDPANumeric = Nothing
        ' The flag starts False, since Nothing for a Boolean is False. Only GetDefaultMinFuelFlow
        ' sets it to True, and only when plan defaults with a non-zero value exist. In every other
        ' case dpaMinFuelFlowAllowed stays Nothing as well.
        Dim minFuelFlowAllowedInEffect As Boolean = Nothing
        success = success And _
                    GetDefaultMinFuelFlow(dpaFuelTime.BeginDate, mp, breezeFlowRecord, _
                                          dpaMinFuelFlowAllowed, minFuelFlowAllowedInEffect)

        ' get max expected fuel flow and uom DPAs
        Dim ItemNames() As OneConflict.OneConflictItemName = _
                    {New OneConflict.OneConflictItemName(breezeFlowRecord.ItemName, True, False)}
        Dim dpaMaxExpectedFlow As IDPANumeric = Nothing
        Dim dpaFuelFlowUOM As DPA(Of String) = Nothing
        ' Without MID data there is no maximum and no unit of measure, so both stay Nothing.
        ' CheckValue then receives Nothing for them, and the offline-high check below is skipped.
        If Not dpaFuelMID Is Nothing Then
            success = success And GetMaxExpectedFuelFlowAndUOM(mp, breezeFlowRecord, dpaFuelMID, dpaMaxExpectedFlow, dpaFuelFlowUOM)
        End If

        ' min flow rate check
        RangeCheck.CheckValue(breezeFlowRecord, dpaFuelFlow, dpaFuelTime, _
                              ItemNames, dpaMinFuelFlowAllowed, dpaMaxExpectedFlow, dpaFuelFlowUOM, _
                              conflicts, "BCC-0017", True, minFuelFlowAllowedInEffect, True)

        ' check range when it is ~offline~ (used in some of the mass states' reporting)
        ' fuel flow is ~rather high~ 
        If Not dpaMaxExpectedFlow Is Nothing AndAlso Not dpaFuelFlowUOM Is Nothing Then
            ' The offline check needs both the maximum and the units: the maximum sets the
            ' threshold and the units are written into the message text.
            CheckRange_FuelFlowOffline(breezeFlowRecord, dpaFuelFlow, _
                                       dpaMaxExpectedFlow, dpaFuelFlowUOM, _
                                       conflicts)
        End If

        Return success

    End Function


    ' get max expected fuel flow and uom in a DPA
    Private Function GetMaxExpectedFuelFlowAndUOM(ByVal mp As MonitoringPlan, _
                                                  ByVal flowBreezeRec As BreezeHourlyConfigRecord, _
                                                  ByVal dpaFuelMID As DPA(Of String), _
                                                  ByRef dpaMaxExpectedFuelFlow As IDPANumeric, _
                                                  ByRef dpaFuelFlowUOM As DPA(Of String)) As Boolean

        ' The ByRef outputs are cleared first so the caller sees Nothing, rather than stale
        ' references, when the method returns early because the unit-stack-pipe is missing.
        dpaMaxExpectedFuelFlow = Nothing
        dpaFuelFlowUOM = Nothing

        Dim USP As IUnitStackPipe
        USP = mp.FindUnitStackPipe_(flowBreezeRec.UnitStackPipeID)
        If USP Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0018",
                                        String.Format("Can't get max expected fuel flow because '{0}' is not a unit.", flowBreezeRec.UnitStackPipeID),
                                        New String() {"Key=" & flowBreezeRec.ItemName})
            Return False
        End If

        Dim dpaSystemData As DPA(Of MonitoringSystemData)
        ' FindMonSystemsDPA_ maps the MID DPA to per-hour monitoring system data. The loop uses
        ' that DPA's count and timestamps, while the output DPAs are sized from the MID DPA, so
        ' both must share begin date, count and interval for an index to mean the same hour.
        dpaSystemData = USP.FindMonSystemsDPA_(dpaFuelMID)

        ' get system data in a DPA
        dpaMaxExpectedFuelFlow = New DPANumeric(Of TermiteDecimal)("[BCC-0019]", dpaFuelMID.BeginDate, dpaFuelMID.Count, dpaFuelMID.Interval, Nothing)
        dpaFuelFlowUOM = New DPA(Of String)("[BCC-0020]", dpaFuelMID.BeginDate, dpaFuelMID.Count, dpaFuelMID.Interval, Nothing)
        ' For each hour that has a system, every fuel flow data record whose inclusive
        ' begin-to-end hour range contains that hour writes the maximum and the units. When
        ' records overlap, the last one in the collection wins. Hours with no system or no active
        ' record keep the initial Nothing value.
        For i As Integer = 0 To dpaSystemData.Count - 1
            Dim monSystem As MonitoringSystemData = dpaSystemData.GetValue(i)
            If Not monSystem Is Nothing Then
                Dim hr As DateTime = dpaSystemData.TimestampForIndex(i)

                ' get the max fuel flow, and the UOM
                For Each monFuelFlowData As MonitoringSystemFuelFlowData In monSystem.MonitoringSystemFuelFlowData
                    If hr >= monFuelFlowData.BeginDateHour_ AndAlso hr <= monFuelFlowData.EndDateHour_ Then
                        dpaMaxExpectedFuelFlow.SetValue(i, monFuelFlowData.MaximumFuelFlowRate)
                        dpaFuelFlowUOM.SetValue(i, UOMCodes.SystemFuelFlowUOMCodeToString(monFuelFlowData.SystemFuelFlowUOMCode))
                    End If
                Next
            End If
        Next

        Return True

    End Function


    ' min expected fuel flow from default min value
    Private Function GetDefaultMinFuelFlow(ByVal firstDateInQuarter As Date, _
                                           ByVal mp As MonitoringPlan, _
                                           ByVal flowBreezeRec As BreezeHourlyConfigRecord, _
                                           ByRef dpaDefaultMinFuelFlow As IDPANumeric, _
                                           ByRef isDefaultMinFuelFlowDefined As Boolean) As Boolean

        ' Only the minimum DPA is reset here. The in-effect flag keeps whatever value the caller
        ' passed on every return path, unless it is set to True at the end.
        dpaDefaultMinFuelFlow = Nothing

        Dim USP As IUnitStackPipe
        USP = mp.FindUnitStackPipe_(flowBreezeRec.UnitStackPipeID)
        If USP Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0021",
                                        String.Format("Can't get minimum default fuel flow because '{0}' is not a unit.", flowBreezeRec.UnitStackPipeID),
                                        New String() {"Key=" & flowBreezeRec.ItemName})
            Return False
        End If

        ' get DefaultParameterCodeType
        Dim defaultCode As DefaultParameterCodeType
        ' The default parameter code is chosen by fuel: gas fuels use BFF and oil fuels use BOF.
        ' Any other fuel type is a program error, because no default code exists for it.
        If FuelCodes.IsGas(flowBreezeRec.FuelType) Then
            defaultCode = DefaultParameterCodeType.BFF
        ElseIf FuelCodes.IsOil(flowBreezeRec.FuelType) Then
            defaultCode = DefaultParameterCodeType.BOF
        Else
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0022",
                                        String.Format("Can't get minimum default fuel flow because '{0}' is not a gas or oil.", flowBreezeRec.FuelType),
                                        New String() {"Key=" & flowBreezeRec.ItemName})
            Return False
        End If
        ' get MonitoringDefaultData in a DPA
        Dim dpaDefaults As DPA(Of MonitoringDefaultData)
        ' This fetches the plan's defaults for the quarter that starts at the op-time begin date,
        ' limited to DFF purpose. A Nothing result means no default is defined, which is not an
        ' error: the method returns True with no minimum.
        dpaDefaults = USP.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, defaultCode, flowBreezeRec.FuelType, DefaultPurposeCodeType.DFF, Nothing)

        ' get min value (they report min value as default and/or substitute parameter)
        If dpaDefaults Is Nothing Then
            ' if there is no default
            Return True
        Else
            ' create dpa for min
            dpaDefaultMinFuelFlow = New DPANumeric(Of TermiteDecimal)("[BCC-0024]", firstDateInQuarter, Nothing)

            ' put min values in DPA
            For i As Integer = 0 To dpaDefaults.Count - 1
                ' Hours with no default record are left null in the minimum DPA, so only hours
                ' where the plan defines a default get a value.
                Dim monDefault As MonitoringDefaultData = dpaDefaults.GetValue(i)
                If Not monDefault Is Nothing Then
                    dpaDefaultMinFuelFlow.SetValue(i, monDefault.DefaultValue)
                End If
            Next

            ' Defaults that are null or zero in every hour count as no default. The DPA is dropped
            ' and the flag is left unchanged, so an all-zero default never becomes an in-effect
            ' minimum of 0. For example, a default value of 0 for every hour returns True with
            ' dpaDefaultMinFuelFlow set to Nothing.
            If dpaDefaultMinFuelFlow.AreAllValuesNullOrZero Then
                dpaDefaultMinFuelFlow = Nothing
                Return True
            Else
                ' set in effect
                isDefaultMinFuelFlowDefined = True

                Return True
            End If
        End If

    End Function

    ' range check when it is ~offline~ (used in some of the mass states' reporting)
    ' fuel flow is ~rather high~ 
    Private Sub CheckRange_FuelFlowOffline(ByVal flowBreezeRec As BreezeHourlyConfigRecord, _
                                           ByVal dpaFuelFlow As IDPANumeric, _
                                           ByVal dpaMaxExpectedFuelFlow As IDPANumeric, _
                                           ByVal dpaFuelFlowUOM As DPA(Of String), _
                                           ByVal conflicts As ConflictCollection)

        ' items for a conflict
        Dim ItemNames() As OneConflict.OneConflictItemName = _
            {New OneConflict.OneConflictItemName(flowBreezeRec.ItemName, True, True)}

        ' Check for not-normal fuel flow when the unit is offline
        ' Msg: Fuel Flow is rather high (#UOM) but MC#
        For i As Integer = 0 To dpaFuelFlow.Count - 1
            ' Each hour's value is read together with its monitor code, because the test depends
            ' on both the monitor code and the value.
            Dim valMC As TermiteDecimalMC
            valMC = dpaFuelFlow.GetVMC_DecimalMC(i)
            ' Only hours whose monitor code MCFunctions reports as down, and whose value is
            ' neither null nor zero, are tested. Normal online hours and zero flow while offline
            ' never raise this conflict.
            If MCFunctions.IsMonitorCodeDown(valMC.MC) _
                    AndAlso Not valMC.IsNullOrZero Then
                Dim checkMax As Decimal
                ' The threshold is 5 percent of the hour's maximum expected flow. For example, a
                ' maximum of 4,000 gives a threshold of 200, so a reading of 250 in an hour with a
                ' down monitor code is flagged.
                checkMax = dpaMaxExpectedFuelFlow.GetValue_Decimal(i).ValueOrZero * 0.05D
                ' When the hour has no maximum, ValueOrZero gives 0, so checkMax is 0 and the
                ' checkMax > 0 condition prevents a conflict.
                If valMC.Value > checkMax AndAlso checkMax > 0 Then
                    ' One conflict is added per flagged hour, carrying that hour's timestamp and
                    ' OfflineWarning severity. The monitor code is converted to an integer and
                    ' formatted as two digits by {3:00}, so MC 5 prints as 05.
                    conflicts.Add("BCC-0025",
                                    String.Format(cDownWithHighValue, flowBreezeRec.UserFriendlyItemName, _
                                                                      valMC.Value.ToString, _
                                                                      dpaFuelFlowUOM.GetValue(i), _
                                                                      CInt(valMC.MC)), _
                                    ConflictSeverity.OfflineWarning, _
                                    dpaFuelFlow.TimestampForIndex(i), _
                                    ItemNames)
                End If
            End If
        Next

    End Sub


    '' FUEL GCV CHECKS


    ' fuel GCV max, min range check
    Private Function CheckRange_GCV(ByVal mp As MonitoringPlan, _
                                    ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                    ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                    ByVal rawHourlyData As DPADictionary, _
                                    ByVal dpaFuelTime As IDPANumeric, _
                                    ByVal dpaFuelMID As DPA(Of String), _
                                    ByVal fuelUsedDuringQuarter As Boolean, _
                                    ByVal conflicts As ConflictCollection) As Boolean

        ' GCV is checked against fixed limits for gas, or limits chosen from the MID system's fuel
        ' flow units for oil, using the hourly GCV DPA. The function returns False when a record
        ' or DPA is missing or when building the limits fails.
        Dim success As Boolean = True

        ' get info for fuel GCV
        Dim gcvBreezeRec As BreezeHourlyConfigRecord
        Dim gcvDpaName As String
        If fuelTimeBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
            gcvDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                    fuelTimeBreezeRec.UnitStackPipeID, _
                                                                    BreezeHourlyParameterEnum.Gas_GCV, _
                                                                    fuelTimeBreezeRec.FuelType)
        Else
            gcvDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                    fuelTimeBreezeRec.UnitStackPipeID, _
                                                                    BreezeHourlyParameterEnum.Oil_GCV, _
                                                                    fuelTimeBreezeRec.FuelType)
        End If
        ' The GCV key is built from the same ORIS, unit-stack-pipe and fuel type as the op-time
        ' record, using Gas_GCV or Oil_GCV by fuel.
        gcvBreezeRec = breezeRecords.ItemOrNothing(gcvDpaName)
        If gcvBreezeRec Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0027",
                                        "Can't run fuel GCV conflict check because BreezeHourly record is missing.",
                                        New String() {"Key=" & gcvDpaName})
            Return False
        End If

        ' get data for fuel GCV
        Dim dpaGCV As IDPANumeric
        dpaGCV = TryCast(rawHourlyData.ItemOrNothing(gcvBreezeRec.ItemName), IDPANumeric)
        If dpaGCV Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0028",
                                        "Can't run fuel GCV conflict check because DPA is missing.",
                                        New String() {"Key=" & gcvBreezeRec.ItemName})
            Return False
        End If

        ' get max expected fuel GCV DPAs
        Dim ItemNames() As OneConflict.OneConflictItemName = _
                    {New OneConflict.OneConflictItemName(gcvBreezeRec.ItemName, True, False)}
        ' The expected-value DPAs are sized from the op-time DPA, while GetMinMaxExpectedGCV
        ' indexes them by MID DPA position. The op-time and MID DPAs must therefore share begin
        ' date, count and interval.
        Dim dpaMinExpectedGCV As New DPANumeric(Of TermiteDecimal)("[BCC-0029]", dpaFuelTime.BeginDate, dpaFuelTime.Count, dpaFuelTime.Interval, Nothing)
        Dim dpaMaxExpectedGCV As New DPANumeric(Of TermiteDecimal)("[BCC-0030]", dpaFuelTime.BeginDate, dpaFuelTime.Count, dpaFuelTime.Interval, Nothing)
        Dim dpaFuelGCVUOM As New DPA(Of String)("[BCC-0031]", dpaFuelTime.BeginDate, dpaFuelTime.Count, dpaFuelTime.Interval, Nothing)
        ' success reflects only whether the limits could be built. CheckValue's result is not
        ' used, so range conflicts do not change the return value.
        success = success And GetMinMaxExpectedGCV(mp, gcvBreezeRec, dpaFuelMID, dpaMinExpectedGCV, dpaMaxExpectedGCV, dpaFuelGCVUOM)

        ' min and max gcv check
        RangeCheck.CheckValue(gcvBreezeRec, dpaGCV, dpaFuelTime, _
                              ItemNames, dpaMinExpectedGCV, dpaMaxExpectedGCV, dpaFuelGCVUOM, _
                              conflicts, "BCC-0032", False, False, False)

        Return success

    End Function


    ' get min expected value
    Private Function GetMinMaxExpectedGCV(ByVal mp As MonitoringPlan, _
                                          ByVal gcvBreezeRec As BreezeHourlyConfigRecord, _
                                          ByVal dpaFuelMID As DPA(Of String), _
                                          ByVal dpaMinExpected As IDPANumeric, _
                                          ByVal dpaMaxExpected As IDPANumeric, _
                                          ByVal dpaMeasUnits As DPA(Of String)) As Boolean

        Dim success As Boolean = True

        ' Every hour starts with null limits and units. Hours the oil branch cannot resolve, such
        ' as those with an empty MID or an unknown unit, keep these nulls instead of values left
        ' over from another hour.
        dpaMinExpected.SetAllValues(TermiteDecimal.Null, False)
        dpaMaxExpected.SetAllValues(TermiteDecimal.Null, False)
        dpaMeasUnits.SetAllValues(Nothing, False)

        ' The gas branch does not use the MID at all. Fuel type PNG gets its own limits, and every
        ' other gas fuel shares one pair of limits. Units are always btu/100scf.
        If gcvBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_GCV Then

            ' all gas check the same
            If gcvBreezeRec.FuelType = "PNG" Then
                dpaMinExpected.SetAllValues(MinValue_PNGGasGCV, False)
                dpaMaxExpected.SetAllValues(MaxValue_PNGGasGCV, False)
            Else
                dpaMinExpected.SetAllValues(MinValue_AnyGasGCV, False)
                dpaMaxExpected.SetAllValues(MaxValue_AnyGasGCV, False)
            End If
            dpaMeasUnits.SetAllValues("btu/100scf", False)

            Return True

        Else
            ' oil gcv ranges depend on uom

            Dim USP As IUnitStackPipe
            ' Oil limits depend on each hour's flow units, so the unit-stack-pipe is needed to
            ' resolve MIDs into monitoring systems.
            USP = mp.FindUnitStackPipe_(gcvBreezeRec.UnitStackPipeID)
            If USP Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0033",
                                            String.Format("Can't check oil GCV because '{0}' is not a unit.", gcvBreezeRec.UnitStackPipeID),
                                            New String() {"Key=" & gcvBreezeRec.ItemName})
                Return False
            End If

            ' for all combinations where oil is reported
            Dim lastIndex As Integer = dpaFuelMID.Count - 1
            ' When the MID is the same in every hour, only index 0 is evaluated and its limits are
            ' written to all hours further down. Otherwise each hour is resolved on its own.
            If dpaFuelMID.AreAllValuesTheSame Then
                If dpaFuelMID.AreAllValuesTheSame Then
                    lastIndex = 0
                End If
            End If
            For i As Integer = 0 To lastIndex

                Dim mid As String = dpaFuelMID.GetValue(i)
                ' Hours with a null or empty MID are skipped, leaving their limits null.
                If Not String.IsNullOrEmpty(mid) Then
                    Dim MonSystem As MonitoringSystemData
                    MonSystem = USP.FindMonSystem_(mid)
                    ' must report oil flow
                    If MonSystem Is Nothing Then

                        ' An MID missing from the plan is only informational when the fuel is
                        ' ignition-only at that hour, and success is not cleared. Any other
                        ' missing MID is a program error that makes the method return False.
                        If USP.IsFuelForIgnitionOnly_(gcvBreezeRec.FuelType, dpaFuelMID.TimestampForIndex(i)) Then
                            MessageRaising.RaiseMessage(SeverityLevel.Info, "BCC-0312",
                                                        String.Format("Can't check oil GCV because MID '{0}' is not defined in the monitoring plan. Fuel '{1}' is an ignition fuel.", mid, gcvBreezeRec.FuelType),
                                                        New String() {"Key=" & gcvBreezeRec.ItemName})
                        Else
                            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0034",
                                                        String.Format("Can't check oil GCV because MID {0} is not defined in the monitoring plan.", mid),
                                                        New String() {"Key=" & gcvBreezeRec.ItemName})
                            success = False
                        End If

                        ' Continue For moves to the next hour, leaving this hour's limits null. In
                        ' the collapsed single-index case, that leaves the whole quarter
                        ' unlimited.
                        Continue For
                    End If
                    If Not MonSystem.IsOilFlowSystem_ Then
                        MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0035",
                                                    String.Format("Can't check oil GCV because '{0}' is not an oil flow monitoring system.", mid),
                                                    New String() {"Key=" & gcvBreezeRec.ItemName})
                        success = False
                        Continue For
                    End If

                    ' must have active data record
                    Dim fuelFlowData As MonitoringSystemFuelFlowData
                    ' The fuel flow record must be active at this hour's timestamp, because its
                    ' unit code decides which GCV units and limits apply.
                    fuelFlowData = MonSystem.FindMSFuelFlowData_(dpaFuelMID.TimestampForIndex(i))
                    If fuelFlowData Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0036",
                                                    String.Format("Can't check oil GCV because no MonitoringSystemFuelFlowData is active at '{1}' for mon system {0}.", mid, dpaFuelMID.TimestampForIndex(i)),
                                                    New String() {"Key=" & gcvBreezeRec.ItemName})
                        success = False
                        Continue For
                    End If

                    ' get min and max
                    Dim dpaUOM As String = Nothing
                    Dim gcvUOM As SystemFuelFlowUOMCodeType
                    ' The unit starts as the system's fuel flow unit. It is overridden to lb/hr
                    ' when IsOilMassFlowReported_ holds for this fuel between the MID DPA's first
                    ' and last timestamps, so the btu/lb limits are used in that case.
                    gcvUOM = fuelFlowData.SystemFuelFlowUOMCode
                    ' oil mass flow is reported: use the lb/hr min and max
                    If USP.IsOilMassFlowReported_(gcvBreezeRec.FuelType, dpaFuelMID.BeginDate, dpaFuelMID.EndDate) Then
                        gcvUOM = SystemFuelFlowUOMCodeType.Lb_hr
                    End If
                    Dim oilGCVMin As Decimal
                    Dim oilGCVMax As Decimal
                    ' Each flow unit maps to a pair of GCV limits and a matching units label. For
                    ' example, Gal_hr selects the btu/gal limits.
                    Select Case gcvUOM
                        Case SystemFuelFlowUOMCodeType.Lb_hr
                            oilGCVMin = MinValue_OilGCV_BtuLB
                            oilGCVMax = MaxValue_OilGCV_BtuLB
                            dpaUOM = "btu/lb"
                        Case SystemFuelFlowUOMCodeType.Gal_hr
                            oilGCVMin = MinValue_OilGCV_BtuGAL
                            oilGCVMax = MaxValue_OilGCV_BtuGAL
                            dpaUOM = "btu/gal"
                        Case SystemFuelFlowUOMCodeType.Bbl_hr
                            oilGCVMin = MinValue_OilGCV_BtuBBL
                            oilGCVMax = MaxValue_OilGCV_BtuBBL
                            dpaUOM = "btu/bbl"
                        Case SystemFuelFlowUOMCodeType.Scf_hr
                            oilGCVMin = MinValue_OilGCV_BtuSCF
                            oilGCVMax = MaxValue_OilGCV_BtuSCF
                            dpaUOM = "btu/scf"
                        Case SystemFuelFlowUOMCodeType.M3_hr
                            oilGCVMin = MinValue_OilGCV_BtuM3
                            oilGCVMax = MaxValue_OilGCV_BtuM3
                            dpaUOM = "btu/m^3"
                        ' An unknown unit clears success. Continue For moves to the next hour,
                        ' since the For loop is the innermost loop around this Select. dpaUOM
                        ' stays Nothing, so nothing is written for that hour.
                        Case Else
                            success = False
                            Continue For
                    End Select

                    If Not dpaUOM Is Nothing Then
                        ' In the collapsed case index 0 stands for the whole quarter, so its
                        ' limits fill every hour. Otherwise only this hour's slot is set.
                        If lastIndex = 0 Then
                            dpaMinExpected.SetAllValues(oilGCVMin, False)
                            dpaMaxExpected.SetAllValues(oilGCVMax, False)
                            dpaMeasUnits.SetAllValues(dpaUOM, False)
                        Else
                            dpaMinExpected.SetValue(i, oilGCVMin)
                            dpaMaxExpected.SetValue(i, oilGCVMax)
                            dpaMeasUnits.SetValue(i, dpaUOM)
                        End If
                    End If

                End If

            Next

            Return success

        End If

    End Function


    ' check source of data code
    Private Function CheckRange_GCVSODCode(ByVal mp As MonitoringPlan, _
                                           ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                           ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                           ByVal rawHourlyData As DPADictionary, _
                                           ByVal dpaFuelTime As IDPANumeric, _
                                           ByVal fuelUsedDuringQuarter As Boolean, _
                                           ByVal conflicts As ConflictCollection) As Boolean

        ' Each GCV Source Of Data code is checked against the allowed set for the fuel, and any
        ' invalid code is a Serious conflict. The function returns False only when the config
        ' record or DPA is missing.
        Dim success As Boolean = True

        Dim isGas As Boolean
        Dim sodCodeIsBadMsg As String
        Dim gcvSODCodeRecordKey As String
        If fuelTimeBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
            isGas = True
            sodCodeIsBadMsg = cGCVSODCodeIsBad_Gas
            gcvSODCodeRecordKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, fuelTimeBreezeRec.UnitStackPipeID, _
                                                               BreezeHourlyParameterEnum.Gas_GCVSource, fuelTimeBreezeRec.FuelType)
        Else
            isGas = False
            sodCodeIsBadMsg = cGCVSODCodeIsBad_Oil
            gcvSODCodeRecordKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, fuelTimeBreezeRec.UnitStackPipeID, _
                                                               BreezeHourlyParameterEnum.Oil_GCVSource, fuelTimeBreezeRec.FuelType)
        End If

        Dim gcvSODCodeBreezeRec As BreezeHourlyConfigRecord
        gcvSODCodeBreezeRec = breezeRecords.ItemOrNothing(gcvSODCodeRecordKey)
        If gcvSODCodeBreezeRec Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0038",
                                        "Can't run fuel GCV sample type code conflict check because BreezeHourly record is missing.",
                                        New String() {"Key=" & gcvSODCodeRecordKey})
            Return False
        End If

        ' get data for fuel GCV
        Dim dpaSODCode As IDPANumeric
        dpaSODCode = TryCast(rawHourlyData.ItemOrNothing(gcvSODCodeBreezeRec.ItemName), IDPANumeric)
        If dpaSODCode Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0039",
                                        "Can't run fuel GCV sample type code conflict check because DPA is missing.",
                                        New String() {"Key=" & gcvSODCodeBreezeRec.ItemName})
            Return False
        End If

        ' check GCV for each hour 
        Dim ItemNames() As OneConflict.OneConflictItemName = _
                    {New OneConflict.OneConflictItemName(gcvSODCodeBreezeRec.ItemName, True, False)}
        ' When the code is the same in every hour, only index 0 is checked and a single
        ' quarter-wide conflict is produced. Otherwise every hour with fuel use is checked, which
        ' can yield one conflict per hour.
        Dim lastIndex As Integer = dpaSODCode.Count - 1
        If dpaSODCode.AreAllValuesTheSame Then
            lastIndex = 0
        End If
        For i As Integer = 0 To lastIndex
            ' determine if fuel was used this hour
            ' if there IS no op-time DPA, then assume op-time was called for
            Dim fuelNotUsed As Boolean
            ' A null op-time counts as 0 here, so hours with null or non-positive op-time count as
            ' unused.
            fuelNotUsed = (dpaFuelTime.GetValue_Decimal(i).ValueOrZero <= 0)
            ' Unused hours are skipped only when checking hour by hour. In the collapsed case
            ' index 0 is checked even if the first hour had no fuel use.
            If fuelNotUsed AndAlso lastIndex <> 0 Then
                Continue For
            End If

            ' check it
            Dim gcvSODcode As TermiteDecimal
            gcvSODcode = dpaSODCode.GetValue_Decimal(i)
            ' Null codes are never valid, so a quarter of null source codes produces a conflict.
            If Not IsGCVSODCodeValid(gcvSODcode, isGas) Then
                Dim tstamp As DateTime
                tstamp = dpaSODCode.TimestampForIndex(i)
                ' In the collapsed case the timestamp is cleared to Nothing, so the conflict
                ' applies to the quarter rather than to the first hour.
                If lastIndex = 0 Then
                    tstamp = Nothing
                End If
                conflicts.Add("BCC-0040",
                                String.Format(sodCodeIsBadMsg, gcvSODCodeBreezeRec.UserFriendlyItemName, _
                                                            gcvSODcode.ToString), _
                                ConflictSeverity.Serious, _
                                tstamp, _
                                ItemNames)
            End If
        Next

        ' Once the record and DPA are found the method returns True, because every problem in the
        ' data is reported as a conflict.
        Return success

    End Function

    Private Function IsGCVSODCodeValid(ByVal code As TermiteDecimal, ByVal isGas As Boolean) As Boolean

        ' Null is never valid. The gas and oil sets differ: for example, code 3 passes for gas but
        ' fails for oil, and code 5 fails for gas but passes for oil. The numbers are compared
        ' after the null test, so the comparisons never see a null value.
        If isGas Then
            ' 0,2,3,4,6,7,8
            Return ( _
                    (Not code.IsNull) AndAlso _
                        (code = 0 OrElse _
                         code = 2 OrElse _
                         code = 3 OrElse _
                         code = 4 OrElse _
                         code = 6 OrElse _
                         code = 7 OrElse _
                         code = 8) _
                    )
        Else
            ' 1,2,5,6,7,8
            Return ( _
                    (Not code.IsNull) AndAlso _
                        (code = 1 OrElse _
                         code = 2 OrElse _
                         code = 5 OrElse _
                         code = 6 OrElse _
                         code = 7 OrElse _
                         code = 8) _
                    )
        End If

    End Function

    ' check for consistency: gas GCV SOD codes 3 (monthly sampling) and 0 (continuous sampling)
    ' are VBR, but if the facility reports GCV hour by hour, then we check for the overall
    ' number of changes in the quarter.
    Private Function CheckConsistency_GasGCV(ByVal mp As MonitoringPlan, _
                                             ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                             ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                             ByVal rawHourlyData As DPADictionary, _
                                             ByVal dpaFuelTime As IDPANumeric, _
                                             ByVal fuelUsedDuringQuarter As Boolean, _
                                             ByVal conflicts As ConflictCollection) As Boolean

        ' For the monthly (3) and continuous (0) gas GCV codes, the GCV value changes over the
        ' quarter are counted and the count is compared with the limits above. The check is
        ' skipped when fuel was not used, when the source code varies across hours, or when the
        ' code is any other value.
        Dim success As Boolean = True

        ' only check if fuel was used
        If Not fuelUsedDuringQuarter Then Return success

        ' get gcvsrc
        Dim gcvsrcBreezeRec As BreezeHourlyConfigRecord
        Dim gcvsrcDpaName As String
        gcvsrcDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                  fuelTimeBreezeRec.UnitStackPipeID, _
                                                                  BreezeHourlyParameterEnum.Gas_GCVSource, _
                                                                  fuelTimeBreezeRec.FuelType)
        gcvsrcBreezeRec = breezeRecords.ItemOrNothing(gcvsrcDpaName)
        If gcvsrcBreezeRec Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0041",
                                        "Can't run gas GCV consistency check because BreezeHourly record is missing.",
                                        New String() {"Key=" & gcvsrcDpaName})
            Return False
        End If

        ' get data for fuel GCV
        Dim dpaGCVSrc As IDPANumeric
        dpaGCVSrc = TryCast(rawHourlyData.ItemOrNothing(gcvsrcBreezeRec.ItemName), IDPANumeric)
        If dpaGCVSrc Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0042",
                                        "Can't run gas GCV consistency check because DPA is missing.",
                                        New String() {"Key=" & gcvsrcBreezeRec.ItemName})
            Return False
        End If

        ' The check applies only when one source code covers the whole quarter. Mixed codes return
        ' True with no conflict, because no single expected change count exists.
        If Not dpaGCVSrc.AreAllValuesTheSame Then Return True

        ' get the gcvsrc code
        Dim gcvSODCode As TermiteDecimal
        ' Because every value is the same, the first hour's code stands for the quarter. The
        ' source DPA reference is then cleared, since nothing below reads it again.
        gcvSODCode = dpaGCVSrc.GetValue_Decimal(0)
        dpaGCVSrc = Nothing

        ' Invalid codes are left to CheckRange_GCVSODCode to report. Valid codes other than 3 and
        ' 0 have no expected change count, so the check returns True.
        If Not IsGCVSODCodeValid(gcvSODCode, True) Then Return True
        If gcvSODCode <> cGasGCVSampleCode_MonthlySampling AndAlso gcvSODCode <> cGasGCVSampleCode_Continuous Then Return True

        ' GCV is reported for all gas monitoring systems
        ' get data from 1 of them (all should be the same because they are using it off the same pipe)
        Dim gcvBreezeRec As BreezeHourlyConfigRecord
        Dim gcvKey As String
        gcvKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                           fuelTimeBreezeRec.UnitStackPipeID, _
                                                           BreezeHourlyParameterEnum.Gas_GCV, _
                                                           fuelTimeBreezeRec.FuelType)
        gcvBreezeRec = breezeRecords.ItemOrNothing(gcvKey)
        If gcvBreezeRec Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0043",
                                        "Can't run gas GCV consistency check because BreezeHourly record is missing.",
                                        New String() {"Key=" & gcvKey})
            Return False
        End If

        ' get values
        Dim dpaValue As IDPANumeric
        dpaValue = TryCast(rawHourlyData.ItemOrNothing(gcvBreezeRec.ItemName), IDPANumeric)
        If dpaValue Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0044",
                                        "Can't run gas GCV consistency check because DPA is missing.",
                                        New String() {"Key=" & gcvBreezeRec.ItemName})
            Return False
        End If

        ' OK
        Dim ItemNames() As OneConflict.OneConflictItemName = _
            {New OneConflict.OneConflictItemName(gcvsrcBreezeRec.ItemName, True, False), _
             New OneConflict.OneConflictItemName(gcvBreezeRec.ItemName, True, False)}

        ' step through GCV values to see if it changes enough
        Dim currentValue As TermiteDecimal
        ' Counting starts from the first hour's value. For example, the values 0, 0, 1020, 1020,
        ' 1030, null, 1030, 1025 give two changes: 1020 only sets the baseline, 1030 counts one,
        ' the null is skipped, the repeated 1030 is equal, and 1025 counts two.
        currentValue = dpaValue.GetValue_Decimal(0)
        Dim numberOfChanges As Integer = 0
        For i As Integer = 1 To dpaValue.Count - 1
            ' get next value
            Dim nextVal As TermiteDecimal
            nextVal = dpaValue.GetValue_Decimal(i)
            ' Null and zero readings are skipped without becoming the current value, so gaps in
            ' the data neither count as changes nor reset the comparison baseline.
            If nextVal.IsNullOrZero Then
                ' not null-null or null-zero or zero-zero
                Continue For
            ElseIf nextVal.IsEqual(currentValue, 1) Then
                ' not any-null or any-zero or zero-any or x-x
                Continue For
            Else
                ' first change, zero to value
                If currentValue.IsNullOrZero Then
                    ' don't count
                Else
                    ' yes - second or later change
                    numberOfChanges += 1
                End If
                currentValue = nextVal
            End If
        Next

        ' The count is written as a debug message whether or not a conflict follows, so it can be
        ' seen even when the count is within limits.
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BCC-0045", _
            String.Format("Gas({0}) GCV changed {1} times during the quarter.", gcvBreezeRec.FuelType, numberOfChanges), _
            {"gcvSampleCode=" & gcvSODCode, _
             "GCVKey=" & gcvBreezeRec.ItemName})

        Dim severity As ConflictSeverity = ConflictSeverity.OnlineWarning
        If Not fuelUsedDuringQuarter Then
            severity = ConflictSeverity.OfflineWarning
        End If

        ' monthly package - 3 (and quarterly?)
        Select Case gcvSODCode
            ' Monthly sampling is expected to change GCV a few times a quarter. More than 6
            ' changes, or no change at all, raises a conflict with no timestamp, since the count
            ' covers the whole quarter.
            Case cGasGCVSampleCode_MonthlySampling
                If numberOfChanges > cMaxGCVChanges_MonthlySampling Then

                    conflicts.Add("BCC-0046",
                                    String.Format(cGCVChangesTooMuch_MonthlySampling, _
                                                  gcvBreezeRec.UserFriendlyItemName, _
                                                  numberOfChanges, _
                                                  cGasGCVSampleCode_MonthlySampling), _
                                    severity, _
                                    Nothing, _
                                    ItemNames)

                ElseIf numberOfChanges = 0 Then

                    conflicts.Add("BCC-0047",
                                    String.Format(cGCVNeverChanges_MonthlySampling, _
                                                  gcvBreezeRec.UserFriendlyItemName, _
                                                  cGasGCVSampleCode_MonthlySampling), _
                                    severity, _
                                    Nothing, _
                                    ItemNames)

                End If

            ' Continuous sampling is expected to change GCV very often. Fewer than 200 counted
            ' changes raises BCC-0048 with the count in the message.
            Case cGasGCVSampleCode_Continuous
                If numberOfChanges < cMaxGCVChanges_ContinuousSampling Then

                    conflicts.Add("BCC-0048",
                                    String.Format(cGCVChangesTooLittle_GCH, _
                                                  gcvBreezeRec.UserFriendlyItemName, _
                                                  numberOfChanges, _
                                                  cGasGCVSampleCode_Continuous), _
                                    severity, _
                                    Nothing, _
                                    ItemNames)

                ElseIf numberOfChanges = 0 Then

                    conflicts.Add("BCC-0049",
                                    String.Format(cGCVNeverChanges_GCH, _
                                                  gcvBreezeRec.UserFriendlyItemName, _
                                                  cGasGCVSampleCode_Continuous), _
                                    severity, _
                                    Nothing, _
                                    ItemNames)

                End If

        End Select

        Return success

    End Function


    ' gas GCV SOD code continuous requires GC, monthly requires no GC
    Private Function CheckConsistency_GCVGasChromatograph(ByVal mp As MonitoringPlan, _
                                                          ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                                          ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                                          ByVal rawHourlyData As DPADictionary, _
                                                          ByVal dpaFuelTime As IDPANumeric, _
                                                          ByVal dpaGasMID As DPA(Of String), _
                                                          ByVal fuelUsedDuringQuarter As Boolean, _
                                                          ByVal conflicts As ConflictCollection) As Boolean

        ' The GCV sampling code is compared, hour by hour, with whether the hour's MID system
        ' contains a gas chromatograph component. The work for each hour is done by
        ' CheckConsistency_GCVGasChromatograph_OneHour. The check is skipped when fuel was not
        ' used during the quarter.
        Dim success As Boolean = True

        ' only check if fuel was used
        If Not fuelUsedDuringQuarter Then Return success

        ' get gcvsrc
        Dim gcvsrcBreezeRec As BreezeHourlyConfigRecord
        Dim gcvsrcDpaName As String
        gcvsrcDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                  fuelTimeBreezeRec.UnitStackPipeID, _
                                                                  BreezeHourlyParameterEnum.Gas_GCVSource, _
                                                                  fuelTimeBreezeRec.FuelType)
        gcvsrcBreezeRec = breezeRecords.ItemOrNothing(gcvsrcDpaName)
        If gcvsrcBreezeRec Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0050",
                                        "Can't run GCV/gas chromatograph consistency check because BreezeHourly record is missing.",
                                        New String() {"Key=" & gcvsrcDpaName})
            Return False
        End If

        ' get data for gcvsrc
        Dim dpaGCVSrc As IDPANumeric
        dpaGCVSrc = TryCast(rawHourlyData.ItemOrNothing(gcvsrcBreezeRec.ItemName), IDPANumeric)
        If dpaGCVSrc Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0051",
                                        "Can't run GCV/gas chromatograph consistency check because DPA is missing.",
                                        New String() {"Key=" & gcvsrcBreezeRec.ItemName})
            Return False
        End If

        ' get gas mid
        Dim gcvMIDBreezeRec As BreezeHourlyConfigRecord
        Dim gcvMIDDpaName As String
        gcvMIDDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                  fuelTimeBreezeRec.UnitStackPipeID, _
                                                                  BreezeHourlyParameterEnum.Gas_MID, _
                                                                  fuelTimeBreezeRec.FuelType)
        gcvMIDBreezeRec = breezeRecords.ItemOrNothing(gcvMIDDpaName)
        ' The MID config record must exist even though the MID DPA arrives as a parameter. Its
        ' item name is used for the message key when that DPA is Nothing.
        If gcvMIDBreezeRec Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0052",
                                        "Can't run GCV/gas chromatograph consistency check because BreezeHourly record is missing.",
                                        New String() {"Key=" & gcvMIDDpaName})
            Return False
        End If

        ' get data for gas mid
        If dpaGasMID Is Nothing Then
            ' dpaGasMID is the MID DPA Run fetched. It can be Nothing only if Run called this
            ' check with fuelUsedInMID False.
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0053",
                                        "Can't run GCV/gas chromatograph consistency check because DPA is missing.",
                                        New String() {"Key=" & gcvMIDBreezeRec.ItemName})
            Return False
        End If

        Dim USP As IUnitStackPipe
        ' The unit-stack-pipe comes from the source-code record, which shares its unit with the
        ' op-time record because both keys are built from the same ORIS and unit-stack-pipe.
        USP = mp.FindUnitStackPipe_(gcvsrcBreezeRec.UnitStackPipeID)
        If USP Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0054",
                                        String.Format("Can't run GCV/gas chromatograph consistency check because '{0}' is not a unit.", gcvsrcBreezeRec.UnitStackPipeID),
                                        New String() {"Key=" & gcvsrcBreezeRec.ItemName})
            Return False
        End If

        ' for all combinations where gas is reported
        Dim ItemNames() As OneConflict.OneConflictItemName = _
            {New OneConflict.OneConflictItemName(gcvsrcBreezeRec.ItemName, True, False)}
        Dim lastIndex As Integer = dpaGCVSrc.Count - 1
        ' The check collapses to index 0 only when both the source code and the MID are constant.
        ' A change in either one needs a per-hour check, because the GC result depends on the MID.
        If dpaGCVSrc.AreAllValuesTheSame AndAlso dpaGasMID.AreAllValuesTheSame() Then
            lastIndex = 0
        End If
        For i As Integer = 0 To lastIndex
            ' check for GC system
            Dim gcvCode As TermiteDecimal = dpaGCVSrc.GetValue_Decimal(i)
            Dim mid As String = dpaGasMID.GetValue(i)
            Dim tstamp As DateTime = dpaGCVSrc.TimestampForIndex(i)
            If lastIndex = 0 Then
                tstamp = Nothing
            End If
            ' determine if fuel was used this hour
            ' if there IS no usage DPA, then assume usage was called for
            Dim fuelUsed As Boolean
            ' In the collapsed case fuel counts as used, so any quarter-wide conflict gets
            ' OnlineWarning severity.
            fuelUsed = (dpaFuelTime.GetValue_Decimal(i).ValueOrZero > 0) OrElse lastIndex = 0
            ' The hour's own timestamp is passed for the component lookup, while the conflict
            ' timestamp is Nothing in the collapsed case. Components are therefore always found as
            ' of a real hour.
            success = success And CheckConsistency_GCVGasChromatograph_OneHour(mp, USP, gcvsrcBreezeRec, ItemNames, _
                                         fuelUsed, dpaGCVSrc.TimestampForIndex(i), tstamp, gcvCode, mid, conflicts)
        Next

        Return success

    End Function

    Private Function CheckConsistency_GCVGasChromatograph_OneHour(ByVal mp As MonitoringPlan, _
                                                                  ByVal USP As IUnitStackPipe, _
                                                                  ByVal gcvsrcBreezeRec As BreezeHourlyConfigRecord, _
                                                                  ByVal affectedItemNames() As OneConflict.OneConflictItemName, _
                                                                  ByVal fuelUsedThisHour As Boolean, _
                                                                  ByVal tstamp As DateTime, _
                                                                  ByVal conflictTStamp As DateTime, _
                                                                  ByVal gcvCode As TermiteDecimal, _
                                                                  ByVal mid As String, _
                                                                  ByVal conflicts As ConflictCollection) As Boolean

        ' Invalid source codes are skipped here, since CheckRange_GCVSODCode reports them.
        ' Skipping them is not a failure.
        If Not IsGCVSODCodeValid(gcvCode, True) Then Return True

        Dim monSystem As MonitoringSystemData = Nothing
        ' The MID must be defined in the plan and must be a gas flow system. Otherwise the hour is
        ' reported as a program error and False is returned. The caller combines results with And,
        ' so the remaining hours are still checked.
        monSystem = USP.FindMonSystem_(mid)
        If monSystem Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0055",
                                        "Can't run GCV/gas chromatograph consistency check because MID is not defined in the monitoring plan.",
                                        {"Key=" & gcvsrcBreezeRec.ItemName, "MID=" & mid})
            Return False
        End If
        If Not monSystem.IsGasFlowSystem_ Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0056",
                                        String.Format("Can't run GCV/gas chromatograph consistency check because '{0}' is not a gas flow monitoring system.", mid),
                                        {"Key=" & gcvsrcBreezeRec.ItemName})
            Return False
        End If

        ' check for gas chromatograph
        Dim hasGasChromatograph As Boolean = False
        Dim comps() As ComponentData
        ' The search covers the components assigned to the MID's system at the given hour, and
        ' stops at the first one whose type is GC.
        comps = USP.FindComponentsInMonSystem_(mid, tstamp)
        For Each comp As ComponentData In comps
            If comp.ComponentTypeCode = ComponentTypeCodeType.GC Then
                hasGasChromatograph = True
                Exit For
            End If
        Next

        Dim conflictMessage As String = Nothing
        Dim conflictCode As String = Nothing
        ' The three rules are checked in order. Code 3 with a GC gives BCC-0057. Any other code
        ' except 0 with a GC gives BCC-0058, for example code 2. Code 0 without a GC gives
        ' BCC-0059. Code 0 with a GC, or any code other than 0 without a GC, gives no conflict.
        If gcvCode.Value = cGasGCVSampleCode_MonthlySampling AndAlso hasGasChromatograph Then
            conflictCode = "BCC-0057"
            conflictMessage = String.Format(cGasChromatographExists_1, gcvsrcBreezeRec.UserFriendlyItemName, gcvCode, mid)
        ElseIf hasGasChromatograph AndAlso Not gcvCode.Value = cGasGCVSampleCode_Continuous Then
            conflictCode = "BCC-0058"
            conflictMessage = String.Format(cGasChromatographExists_2, gcvsrcBreezeRec.UserFriendlyItemName, gcvCode, mid)
        ElseIf Not hasGasChromatograph AndAlso gcvCode.Value = cGasGCVSampleCode_Continuous Then
            conflictCode = "BCC-0059"
            conflictMessage = String.Format(cGasChromatographDoesNotExist, gcvsrcBreezeRec.UserFriendlyItemName, gcvCode, mid)
        End If
        If Not conflictMessage Is Nothing Then
            ' Severity depends on whether fuel was used in this hour: OnlineWarning for used hours
            ' and OfflineWarning otherwise.
            Dim severity As ConflictSeverity = ConflictSeverity.OfflineWarning
            If fuelUsedThisHour Then
                severity = ConflictSeverity.OnlineWarning
            End If

            conflicts.Add(conflictCode, conflictMessage, severity, _
                          conflictTStamp, _
                          affectedItemNames)
        End If

        ' The method returns True once the system was resolved, whether or not a conflict was
        ' added.
        Return True

    End Function


    '' FUEL SO2

    ' gas SO2 default emission rates
    ' - must be any value in range 0.0006 <= x <= 1
    Private Function CheckRange_GasSO2DefaultEmissionRate(ByVal mp As MonitoringPlan, _
                                                          ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                                          ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                                          ByVal rawHourlyData As DPADictionary, _
                                                          ByVal dpaFuelTime As IDPANumeric, _
                                                          ByVal fuelUsedDuringQuarter As Boolean, _
                                                          ByVal conflicts As ConflictCollection) As Boolean

        ' The SO2 default emission rate is checked against fixed limits in lb/mmbtu for every
        ' hour. The function returns False only when the config record exists but its DPA is
        ' missing.
        Dim success As Boolean = True

        ' get info for fuel SO2 default emission rate
        '  - there is no so2 default emission rate (it is an emission rate constant)
        ' - so any value in range 0.0006 <= value <= 1 is acceptable
        Dim so2DERBreezeRec As BreezeHourlyConfigRecord
        Dim so2DERDpaName As String
        so2DERDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                fuelTimeBreezeRec.UnitStackPipeID, _
                                                                BreezeHourlyParameterEnum.Gas_SO2DefaultRate, _
                                                                fuelTimeBreezeRec.FuelType)
        so2DERBreezeRec = breezeRecords.ItemOrNothing(so2DERDpaName)
        If so2DERBreezeRec Is Nothing Then
            ' no value returned might be version of the flat file.
            ' treat as if did report but all nulls returned
            Return True
        End If

        ' get data for gas SO2 DER
        Dim dpaSO2DER As IDPANumeric
        dpaSO2DER = TryCast(rawHourlyData.ItemOrNothing(so2DERBreezeRec.ItemName), IDPANumeric)
        If dpaSO2DER Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0060",
                                        "Can't run gas default SO2 emission rate conflict check because DPA is missing.",
                                        New String() {"Key=" & so2DERBreezeRec.ItemName})
            Return False
        End If

        ' get max expected DER DPAs
        Dim ItemNames() As OneConflict.OneConflictItemName = _
                    {New OneConflict.OneConflictItemName(so2DERBreezeRec.ItemName, True, False)}
        ' The limits and units are the same for every hour. The DPAs are sized from the op-time
        ' DPA so that CheckValue can line them up by index with the rate and op-time data.
        Dim dpaMinExpectedDER As New DPANumeric(Of TermiteDecimal)("[BCC-0061]", dpaFuelTime.BeginDate, dpaFuelTime.Count, dpaFuelTime.Interval, Nothing)
        dpaMinExpectedDER.SetAllValues(MinValue_GasDefaultSO2Rate, False)
        Dim dpaMaxExpectedDER As New DPANumeric(Of TermiteDecimal)("[BCC-0062]", dpaFuelTime.BeginDate, dpaFuelTime.Count, dpaFuelTime.Interval, Nothing)
        dpaMaxExpectedDER.SetAllValues(MaxValue_GasDefaultSO2Rate, False)
        Dim dpaDERUOM As New DPA(Of String)("[BCC-0063]", dpaFuelTime.BeginDate, dpaFuelTime.Count, dpaFuelTime.Interval, Nothing)
        dpaDERUOM.SetAllValues("lb/mmbtu", False)

        ' check range
        RangeCheck.CheckValue(so2DERBreezeRec, dpaSO2DER, dpaFuelTime, _
                              ItemNames, dpaMinExpectedDER, dpaMaxExpectedDER, dpaDERUOM, _
                              conflicts, "BCC-0064", False, False, False)

        Return success

    End Function


    '' FUEL SULFUR CONTENT

    ' fuel sulfur content
    Private Function CheckRange_SulfurContent(ByVal mp As MonitoringPlan, _
                                              ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                              ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                              ByVal rawHourlyData As DPADictionary, _
                                              ByVal dpaFuelTime As IDPANumeric, _
                                              ByVal fuelUsedDuringQuarter As Boolean, _
                                              ByVal conflicts As ConflictCollection) As Boolean

        ' Sulfur content is checked against fixed limits chosen by fuel: grains/100scf for gas and
        ' percent for oil. The function returns False only when the config record exists but its
        ' DPA is missing.
        Dim success As Boolean = True

        ' get info for fuel sulfur content
        '  - see cfr.ecfr.gov ?Appendix A to Part 75 Default SO2 Emission Rates 
        ' - so any value in range 0.0001 <= value <= 5
        Dim sulfurBreezeRec As BreezeHourlyConfigRecord
        Dim sulfurDpaName As String
        If fuelTimeBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
            ' gas version - 0.1 <= gra <= 500
            sulfurDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                        fuelTimeBreezeRec.UnitStackPipeID, _
                                                                        BreezeHourlyParameterEnum.Gas_Sulfur, _
                                                                        fuelTimeBreezeRec.FuelType)
        Else
            ' oil - 0.0001 <=  wt% <= 5
            sulfurDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                    fuelTimeBreezeRec.UnitStackPipeID, _
                                                                    BreezeHourlyParameterEnum.Oil_Sulfur, _
                                                                    fuelTimeBreezeRec.FuelType)
        End If
        ' A missing sulfur config record returns True, while a missing DPA under an existing
        ' record is a program error.
        sulfurBreezeRec = breezeRecords.ItemOrNothing(sulfurDpaName)
        If sulfurBreezeRec Is Nothing Then
            ' no breeze config for gas sulfur content record
            ' - the most likely way this happens is a flat file that was created before this
            '   parameter was supported by CEM-EIS.
            ' - treat this as if this check was defined, but returned only nulls
            Return True
        End If

        ' get data for fuel sulfur content
        Dim dpaSulfurContent As IDPANumeric
        dpaSulfurContent = TryCast(rawHourlyData.ItemOrNothing(sulfurBreezeRec.ItemName), IDPANumeric)
        If dpaSulfurContent Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0065",
                                        "Can't run fuel sulfur content conflict check because DPA is missing.",
                                        New String() {"Key=" & sulfurBreezeRec.ItemName})
            Return False
        End If

        ' get max expected sulfur content DPAs
        Dim ItemNames() As OneConflict.OneConflictItemName = _
                    {New OneConflict.OneConflictItemName(sulfurBreezeRec.ItemName, True, False)}
        ' The limit and unit DPAs are aligned with the op-time DPA and filled with the same value
        ' for every hour.
        Dim dpaMinExpectedSulfur As New DPANumeric(Of TermiteDecimal)("[BCC-0066]", dpaFuelTime.BeginDate, dpaFuelTime.Count, dpaFuelTime.Interval, Nothing)
        Dim dpaMaxExpectedSulfur As New DPANumeric(Of TermiteDecimal)("[BCC-0067]", dpaFuelTime.BeginDate, dpaFuelTime.Count, dpaFuelTime.Interval, Nothing)
        Dim dpaSulfurUOM As New DPA(Of String)("[BCC-0068]", dpaFuelTime.BeginDate, dpaFuelTime.Count, dpaFuelTime.Interval, Nothing)
        ' set min, max ranges and uoms
        Dim isGas As Boolean = False
        If fuelTimeBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
            ' gas range values
            dpaMinExpectedSulfur.SetAllValues(MinValue_GasSulfurContent, False)
            dpaMaxExpectedSulfur.SetAllValues(MaxValue_GasSulfurContent, False)
            dpaSulfurUOM.SetAllValues("grains/100scf", False)
            ' isGas is passed to CheckValue in the argument position where other checks pass False
            ' or the minimum-in-effect flag, so gas and oil sulfur are treated differently there.
            isGas = True
        Else
            ' oil range values
            dpaMinExpectedSulfur.SetAllValues(MinValue_OilSulfurContent, False)
            dpaMaxExpectedSulfur.SetAllValues(MaxValue_OilSulfurContent, False)
            dpaSulfurUOM.SetAllValues("%", False)
        End If

        ' check range
        RangeCheck.CheckValue(sulfurBreezeRec, dpaSulfurContent, dpaFuelTime, _
                              ItemNames, dpaMinExpectedSulfur, dpaMaxExpectedSulfur, dpaSulfurUOM, _
                              conflicts, "BCC-0069", False, isGas, False)

        Return success

    End Function

    ' check source of data code
    Private Function CheckRange_SulfurContentSODCode(ByVal mp As MonitoringPlan, _
                                                     ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                                     ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                                     ByVal rawHourlyData As DPADictionary, _
                                                     ByVal dpaFuelTime As IDPANumeric, _
                                                     ByVal fuelUsedDuringQuarter As Boolean, _
                                                     ByVal conflicts As ConflictCollection) As Boolean

        ' Each sulfur Source Of Data code is checked against the allowed set for the fuel, with
        ' the same collapse-and-skip logic as CheckRange_GCVSODCode. Invalid codes become Serious
        ' conflicts.
        Dim success As Boolean = True

        Dim isGas As Boolean
        Dim sodCodeIsBadMsg As String
        Dim sulfurSODCodeRecordKey As String
        If fuelTimeBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
            isGas = True
            sodCodeIsBadMsg = cSulfurContentSODCodeIsBad_Gas
            sulfurSODCodeRecordKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, fuelTimeBreezeRec.UnitStackPipeID, _
                                                               BreezeHourlyParameterEnum.Gas_SulfurSource, fuelTimeBreezeRec.FuelType)
        Else
            isGas = False
            sodCodeIsBadMsg = cSulfurContentSODCodeIsBad_Oil
            sulfurSODCodeRecordKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, fuelTimeBreezeRec.UnitStackPipeID, _
                                                               BreezeHourlyParameterEnum.Oil_SulfurSource, fuelTimeBreezeRec.FuelType)
        End If

        Dim sulfurSODCodeBreezeRec As BreezeHourlyConfigRecord
        sulfurSODCodeBreezeRec = breezeRecords.ItemOrNothing(sulfurSODCodeRecordKey)
        If sulfurSODCodeBreezeRec Is Nothing Then
            ' no breeze config for gas sulfur content record
            ' - the most likely way this happens is a flat file that was created before this
            '   parameter was supported by CEM-EIS.
            ' - treat this as if this check was defined, but returned only nulls
            Return True
        End If

        ' get data for fuel sulfur source code
        Dim dpaSODCode As IDPANumeric
        dpaSODCode = TryCast(rawHourlyData.ItemOrNothing(sulfurSODCodeBreezeRec.ItemName), IDPANumeric)
        If dpaSODCode Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0212",
                                        "Can't run fuel sulfur source SOD code conflict check because DPA is missing.",
                                        New String() {"Key=" & sulfurSODCodeBreezeRec.ItemName})
            Return False
        End If

        ' check GCV for each hour 
        Dim ItemNames() As OneConflict.OneConflictItemName = _
                    {New OneConflict.OneConflictItemName(sulfurSODCodeBreezeRec.ItemName, True, False)}
        ' When the code is constant, one quarter-wide check is made at index 0. Otherwise only
        ' hours with positive op-time are checked.
        Dim lastIndex As Integer = dpaSODCode.Count - 1
        If dpaSODCode.AreAllValuesTheSame Then
            lastIndex = 0
        End If
        For i As Integer = 0 To lastIndex
            ' determine if fuel was used this hour
            ' if there IS no op-time DPA, then assume op-time was called for
            Dim fuelNotUsed As Boolean
            fuelNotUsed = (dpaFuelTime.GetValue_Decimal(i).ValueOrZero <= 0)
            If fuelNotUsed AndAlso lastIndex <> 0 Then
                Continue For
            End If

            Dim sulfurSODcode As TermiteDecimal
            sulfurSODcode = dpaSODCode.GetValue_Decimal(i)
            ' Invalid codes, including null, produce a conflict that prints the code. In the
            ' collapsed case the timestamp is cleared to Nothing.
            If Not IsSulfurContentSODCodeValid(sulfurSODcode, isGas) Then
                Dim tstamp As DateTime
                tstamp = dpaSODCode.TimestampForIndex(i)
                If lastIndex = 0 Then
                    tstamp = Nothing
                End If
                conflicts.Add("BCC-0213",
                                String.Format(sodCodeIsBadMsg, sulfurSODCodeBreezeRec.UserFriendlyItemName, _
                                                            sulfurSODcode.ToString), _
                                ConflictSeverity.Serious, _
                                tstamp, _
                                ItemNames)
            End If
        Next

        Return success

    End Function

    Private Function IsSulfurContentSODCodeValid(ByVal code As TermiteDecimal, ByVal isGas As Boolean) As Boolean

        ' The gas sulfur set differs from the gas GCV set. For example, code 3 is valid for gas
        ' GCV but invalid for gas sulfur, and code 5 is the reverse. The oil set matches the oil
        ' GCV set.
        If isGas Then
            ' 0,2,4,5,6,7,8
            Return ( _
                    (Not code.IsNull) AndAlso _
                        (code = 0 OrElse _
                         code = 2 OrElse _
                         code = 4 OrElse _
                         code = 5 OrElse _
                         code = 6 OrElse _
                         code = 7 OrElse _
                         code = 8) _
                    )
        Else
            ' 1,2,5,6,7,8
            Return ( _
                    (Not code.IsNull) AndAlso _
                        (code = 1 OrElse _
                         code = 2 OrElse _
                         code = 5 OrElse _
                         code = 6 OrElse _
                         code = 7 OrElse _
                         code = 8) _
                    )
        End If

    End Function

    '' OIL DENSITY

    ' fuel oil density max, min range check
    Private Function CheckRange_OilDensity(ByVal mp As MonitoringPlan, _
                                           ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                           ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                           ByVal rawHourlyData As DPADictionary, _
                                           ByVal dpaFuelTime As IDPANumeric, _
                                           ByVal dpaFuelMID As DPA(Of String), _
                                           ByVal fuelUsedDuringQuarter As Boolean, _
                                           ByVal conflicts As ConflictCollection) As Boolean

        ' Oil density is checked against limits taken from the MID system's fuel flow units. Only
        ' gal/hr has defined limits. A missing density record returns True, and a missing DPA
        ' returns False.
        Dim success As Boolean = True

        ' get info for fuel oil density
        Dim densityBreezeRec As BreezeHourlyConfigRecord
        Dim densityDpaName As String
        densityDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                    fuelTimeBreezeRec.UnitStackPipeID, _
                                                                    BreezeHourlyParameterEnum.Oil_Density, _
                                                                    fuelTimeBreezeRec.FuelType)
        densityBreezeRec = breezeRecords.ItemOrNothing(densityDpaName)
        If densityBreezeRec Is Nothing Then
            ' no breeze config for density record - means the cycle type
            ' (and likely the flat file version) is so old that CEM-EIS
            ' didn't support the density record.
            ' Treat like nothing reported.
            Return True
        End If

        ' get data for fuel oil density
        Dim dpaDensity As IDPANumeric
        dpaDensity = TryCast(rawHourlyData.ItemOrNothing(densityBreezeRec.ItemName), IDPANumeric)
        If dpaDensity Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0070",
                                        "Can't run oil density conflict check because DPA is missing.",
                                        New String() {"Key=" & densityBreezeRec.ItemName})
            Return False
        End If

        ' get max expected fuel oil density DPAs
        Dim ItemNames() As OneConflict.OneConflictItemName = _
                    {New OneConflict.OneConflictItemName(densityBreezeRec.ItemName, True, False)}
        Dim dpaMinExpectedDensity As IDPANumeric = Nothing
        Dim dpaMaxExpectedDensity As IDPANumeric = Nothing
        Dim dpaDensityUOM As DPA(Of String) = Nothing
        ' The helper replaces all three ByRef DPAs. CheckValue then receives limits that are null
        ' for hours with no gal/hr fuel flow record.
        success = success And GetMinMaxExpectedOilDensity(mp, densityBreezeRec, dpaFuelMID, dpaMinExpectedDensity, dpaMaxExpectedDensity, dpaDensityUOM)

        ' min and max density check
        RangeCheck.CheckValue(densityBreezeRec, dpaDensity, dpaFuelTime, _
                              ItemNames, dpaMinExpectedDensity, dpaMaxExpectedDensity, dpaDensityUOM, _
                              conflicts, "BCC-0071", False, False, False)

        Return success

    End Function


    ' get min expected value
    Private Function GetMinMaxExpectedOilDensity(ByVal mp As MonitoringPlan, _
                                                 ByVal densityBreezeRec As BreezeHourlyConfigRecord, _
                                                 ByVal dpaFuelMID As DPA(Of String), _
                                                 ByRef dpaMinExpected As IDPANumeric, _
                                                 ByRef dpaMaxExpected As IDPANumeric, _
                                                 ByRef dpaMeasUnits As DPA(Of String)) As Boolean

        Dim success As Boolean = True

        ' The outputs are cleared so that the early return for a missing unit-stack-pipe leaves
        ' Nothing rather than the caller's earlier values.
        dpaMinExpected = Nothing
        dpaMaxExpected = Nothing
        dpaMeasUnits = Nothing

        Dim USP As IUnitStackPipe
        USP = mp.FindUnitStackPipe_(densityBreezeRec.UnitStackPipeID)
        If USP Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0072",
                                        String.Format("Can't get max expected fuel flow because '{0}' is not a unit.", densityBreezeRec.UnitStackPipeID),
                                        New String() {"Key=" & densityBreezeRec.ItemName})
            Return False
        End If

        Dim dpaSystemData As DPA(Of MonitoringSystemData)
        ' Each hour's MID is resolved to its monitoring system. The output DPAs are sized from the
        ' MID DPA, so both are expected to share layout.
        dpaSystemData = USP.FindMonSystemsDPA_(dpaFuelMID)

        ' get system data in a DPA
        dpaMinExpected = New DPANumeric(Of TermiteDecimal)("[BCC-0073]", dpaFuelMID.BeginDate, dpaFuelMID.Count, dpaFuelMID.Interval, Nothing)
        dpaMaxExpected = New DPANumeric(Of TermiteDecimal)("[BCC-0074]", dpaFuelMID.BeginDate, dpaFuelMID.Count, dpaFuelMID.Interval, Nothing)
        dpaMeasUnits = New DPA(Of String)("[BCC-0075]", dpaFuelMID.BeginDate, dpaFuelMID.Count, dpaFuelMID.Interval, Nothing)
        Dim cantDoThis As Boolean = False
        ' For each hour with a system, every fuel flow record active at that hour sets the units.
        ' Only gal/hr records also set the density limits.
        For i As Integer = 0 To dpaSystemData.Count - 1
            Dim monSystem As MonitoringSystemData = dpaSystemData.GetValue(i)
            If Not monSystem Is Nothing Then
                Dim hr As DateTime = dpaSystemData.TimestampForIndex(i)

                ' get the max fuel flow, and the UOM
                For Each monFuelFlowData As MonitoringSystemFuelFlowData In monSystem.MonitoringSystemFuelFlowData
                    If hr >= monFuelFlowData.BeginDateHour_ AndAlso hr <= monFuelFlowData.EndDateHour_ Then

                        ' set uom
                        dpaMeasUnits.SetValue(i, UOMCodes.SystemFuelFlowUOMCodeToString(monFuelFlowData.SystemFuelFlowUOMCode))

                        ' set values for uom
                        Select Case monFuelFlowData.SystemFuelFlowUOMCode
                            ' gal/hr is the only unit with density limits, set from the lb/gal
                            ' constants.
                            Case SystemFuelFlowUOMCodeType.Gal_hr
                                ' set 6.6 to 7.5 lb/gal
                                dpaMinExpected.SetValue(i, MinValue_OilDensity_LbGal)
                                dpaMaxExpected.SetValue(i, MaxValue_OilDensity_LbGal)
                            ' Any other unit clears success. The program-error message is raised
                            ' once per call, tracked by cantDoThis. Continue For here moves to the
                            ' next fuel flow record, because the For Each is the innermost loop,
                            ' and later hours with the same problem add no further messages.
                            Case Else
                                ' can't check (not gal/hr)
                                If cantDoThis Then
                                    Continue For
                                End If
                                cantDoThis = True
                                MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0076",
                                                            String.Format("Can't check oil density because min/max density values are not defined for fuel flow measured in '{0}'.", dpaMeasUnits.GetValue(i)),
                                                            New String() {"Key=" & densityBreezeRec.ItemName})
                                success = False
                        End Select
                    End If
                Next
            End If
        Next

        Return success

    End Function


    ' check source of data code
    Private Function CheckRange_OilDensitySODCode(ByVal mp As MonitoringPlan, _
                                                  ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                                  ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                                  ByVal rawHourlyData As DPADictionary, _
                                                  ByVal dpaFuelTime As IDPANumeric, _
                                                  ByVal fuelUsedDuringQuarter As Boolean, _
                                                  ByVal conflicts As ConflictCollection) As Boolean

        ' Each oil density Source Of Data code is checked against the allowed set, with the same
        ' collapse logic as the other source-code checks. Invalid codes become Serious conflicts.
        Dim success As Boolean = True

        Dim densitySODCodeRecordKey As String
        densitySODCodeRecordKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, fuelTimeBreezeRec.UnitStackPipeID, _
                                                           BreezeHourlyParameterEnum.Oil_DensitySource, fuelTimeBreezeRec.FuelType)

        Dim densitySODCodeBreezeRec As BreezeHourlyConfigRecord
        densitySODCodeBreezeRec = breezeRecords.ItemOrNothing(densitySODCodeRecordKey)
        If densitySODCodeBreezeRec Is Nothing Then
            ' no breeze config for oil density record
            ' - the most likely way this happens is a flat file that was created before this
            '   parameter was supported by CEM-EIS.
            ' - treat this as if this check was defined, but returned only nulls
            Return True
        End If

        ' get data for density source code
        Dim dpaSODCode As IDPANumeric
        dpaSODCode = TryCast(rawHourlyData.ItemOrNothing(densitySODCodeBreezeRec.ItemName), IDPANumeric)
        If dpaSODCode Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0077",
                                        "Can't run oil density data source code conflict check because DPA is missing.",
                                        New String() {"Key=" & densitySODCodeBreezeRec.ItemName})
            Return False
        End If

        ' check SODCode for each hour 
        Dim ItemNames() As OneConflict.OneConflictItemName = _
                    {New OneConflict.OneConflictItemName(densitySODCodeBreezeRec.ItemName, True, False)}
        Dim lastIndex As Integer = dpaSODCode.Count - 1
        If dpaSODCode.AreAllValuesTheSame Then
            lastIndex = 0
        End If
        For i As Integer = 0 To lastIndex
            ' determine if fuel was used this hour
            ' if there IS no op-time DPA, then assume op-time was called for
            Dim fuelUsed As Boolean
            fuelUsed = (dpaFuelTime.GetValue_Decimal(i).ValueOrZero > 0)
            ' One condition combines both rules: every hour is checked in the collapsed case, and
            ' otherwise only hours with positive op-time. This message template names only the
            ' item and does not include the offending code.
            If (fuelUsed OrElse lastIndex = 0) AndAlso Not IsOilDensitySODCodeValid(dpaSODCode.GetValue_Decimal(i)) Then
                Dim tstamp As DateTime
                tstamp = dpaSODCode.TimestampForIndex(i)
                If lastIndex = 0 Then
                    tstamp = Nothing
                End If
                conflicts.Add("BCC-0078",
                                String.Format(cOilDensitySODCodeIsBad, densitySODCodeBreezeRec.UserFriendlyItemName), _
                                ConflictSeverity.Serious, _
                                tstamp, _
                                ItemNames)
            End If
        Next

        Return success

    End Function

    Private Function IsOilDensitySODCodeValid(ByVal code As TermiteDecimal) As Boolean

        ' 1,2,5,6,7,8
        Return ( _
                (Not code.IsNull) AndAlso _
                    (code = 1 OrElse _
                     code = 2 OrElse _
                     code = 5 OrElse _
                     code = 6 OrElse _
                     code = 7 OrElse _
                     code = 8) _
                )

    End Function


    '' APPENDIX E PARAMETER STATUS

    ' appendix E parameter status
    Private Function CheckRange_AEParamStatus(ByVal mp As MonitoringPlan, _
                                              ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                              ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                              ByVal rawHourlyData As DPADictionary, _
                                              ByVal dpaFuelTime As IDPANumeric, _
                                              ByVal fuelUsedDuringQuarter As Boolean, _
                                              ByVal conflicts As ConflictCollection) As Boolean

        ' Each Appendix E parameter status letter is checked against the allowed set. Invalid
        ' letters become OnlineWarning conflicts. Unlike the numeric source codes, the status DPA
        ' is read as DPA(Of String).
        Dim success As Boolean = True

        ' get info for fuel AE param status
        Dim paramStatusBreezeRec As BreezeHourlyConfigRecord
        Dim paramStatusDpaName As String
        If fuelTimeBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
            paramStatusDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                          fuelTimeBreezeRec.UnitStackPipeID, _
                                                                          BreezeHourlyParameterEnum.Gas_AEParamStatus, _
                                                                          fuelTimeBreezeRec.FuelType)
        Else
            paramStatusDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                                fuelTimeBreezeRec.UnitStackPipeID, _
                                                                                BreezeHourlyParameterEnum.Oil_AEParamStatus, _
                                                                                fuelTimeBreezeRec.FuelType)
        End If
        paramStatusBreezeRec = breezeRecords.ItemOrNothing(paramStatusDpaName)
        If paramStatusBreezeRec Is Nothing Then
            ' no breeze config for param status
            ' - the most likely way this happens is a flat file that was created before this
            '   parameter was supported by CEM-EIS.
            ' - treat this as if this check was defined, but returned only nulls
            Return True
        End If

        ' get data for param status
        Dim dpaParamStatus As DPA(Of String)
        ' TryCast to DPA(Of String) returns Nothing for a DPA stored with another element type,
        ' and that case is reported as a missing DPA.
        dpaParamStatus = TryCast(rawHourlyData.ItemOrNothing(paramStatusBreezeRec.ItemName), DPA(Of String))
        If dpaParamStatus Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0079",
                                        "Can't run Appendix E parameter status conflict check because DPA is missing.",
                                        New String() {"Key=" & paramStatusBreezeRec.ItemName})
            Return False
        End If

        ' check param status for each hour 
        Dim itemNames() As OneConflict.OneConflictItemName = _
                    {New OneConflict.OneConflictItemName(paramStatusBreezeRec.ItemName, True, False)}
        ' A constant status gives one quarter-wide check. Otherwise each hour with positive
        ' op-time is checked.
        Dim lastIndex As Integer = dpaParamStatus.Count - 1
        If dpaParamStatus.AreAllValuesTheSame Then
            lastIndex = 0
        End If
        For i As Integer = 0 To lastIndex
            ' determine if fuel was used this hour
            ' if there IS no op-time DPA, then assume op-time was called for
            Dim fuelNotUsed As Boolean
            fuelNotUsed = (dpaFuelTime.GetValue_Decimal(i).ValueOrZero <= 0)
            If fuelNotUsed AndAlso lastIndex <> 0 Then
                Continue For
            End If

            ' check it
            Dim paramStatus As String
            paramStatus = dpaParamStatus.GetValue(i)
            ' The offending status string is written into the message. A null status prints as an
            ' empty string in String.Format.
            If Not IsAEParamStatusValid(paramStatus) Then
                Dim tstamp As DateTime
                tstamp = dpaParamStatus.TimestampForIndex(i)
                If lastIndex = 0 Then
                    tstamp = Nothing
                End If
                conflicts.Add("BCC-0080",
                                String.Format(cAEParamStatusIsBad, paramStatusBreezeRec.UserFriendlyItemName, paramStatus), _
                                ConflictSeverity.OnlineWarning, _
                                tstamp, _
                                itemNames)
            End If
        Next

        Return success

    End Function

    Private Function IsAEParamStatusValid(ByVal status As String) As Boolean

        ' Valid statuses are the eight single letters listed in cAEParamStatusIsBad. The message
        ' template and this list must change together.
        Return ( _
                Not StringRoutines.IsStringNZ(status) AndAlso _
                    (status = "Z" OrElse _
                     status = "Y" OrElse _
                     status = "N" OrElse _
                     status = "X" OrElse _
                     status = "W" OrElse _
                     status = "U" OrElse _
                     status = "E" OrElse _
                     status = "M") _
                )

    End Function

    Private Function IsAEParamStatusRelatedToHI(ByVal status As String) As Boolean

        ' Only Z and W relate to heat input. The consistency check skips every other status,
        ' including other valid letters.
        Return ( _
                Not StringRoutines.IsStringNZ(status) AndAlso _
                    (status = "Z" OrElse _
                     status = "W") _
                )

    End Function

    ' check  Appendix E param status for consistency with heat input and test data
    ' - if MC indicates MEC approach and param status is Z and heat input < low point,
    '   conflict
    ' - if MC indicates MEC approach and param status is W and heat input > high point,
    '   conflict
    Private Function CheckConsistency_AEParamStatusAgainstHIAndCurve(ByVal mp As MonitoringPlan, _
                                                                     ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                                                     ByVal fuelTimeBreezeRec As BreezeHourlyConfigRecord, _
                                                                     ByVal rawHourlyData As DPADictionary, _
                                                                     ByVal dpaFuelTime As IDPANumeric, _
                                                                     ByVal fuelUsedDuringQuarter As Boolean, _
                                                                     ByVal unitFolder As String, _
                                                                     ByVal conflicts As ConflictCollection) As Boolean

        ' For hours with Z or W status, the hourly heat input rate is computed from flow, GCV and,
        ' for oil mass flow, density. It is then compared with the lowest or highest heat input
        ' among the Appendix E test runs in the hour's QA test summary. The check needs official
        ' QA data under unitFolder and is skipped when fuel was not used.
        Dim success As Boolean = True

        ' only check if fuel was used
        If Not fuelUsedDuringQuarter Then Return success

        ' get info for param status
        Dim paramStatusBreezeRec As BreezeHourlyConfigRecord
        Dim paramStatusDpaName As String
        If fuelTimeBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
            paramStatusDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                          fuelTimeBreezeRec.UnitStackPipeID, _
                                                                          BreezeHourlyParameterEnum.Gas_AEParamStatus, _
                                                                          fuelTimeBreezeRec.FuelType)
        Else
            paramStatusDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                                fuelTimeBreezeRec.UnitStackPipeID, _
                                                                                BreezeHourlyParameterEnum.Oil_AEParamStatus, _
                                                                                fuelTimeBreezeRec.FuelType)
        End If
        paramStatusBreezeRec = breezeRecords.ItemOrNothing(paramStatusDpaName)
        If paramStatusBreezeRec Is Nothing Then
            ' no breeze config for param status
            ' - the most likely way this happens is a flat file that was created before this
            '   parameter was supported by CEM-EIS.
            ' - treat this as if this check was defined, but returned only nulls
            Return True
        End If

        ' get data for param status
        Dim dpaParamStatus As DPA(Of String)
        dpaParamStatus = TryCast(rawHourlyData.ItemOrNothing(paramStatusBreezeRec.ItemName), DPA(Of String))
        If dpaParamStatus Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0082",
                                        "Can't run consistency check (Appendix E parameter status / heat input rate) because DPA is missing.",
                                        New String() {"Key=", paramStatusBreezeRec.ItemName})
            Return False
        End If

        ' get GCV (used with fuel flow to get the heat input rate)
        Dim gcvBreezeRec As BreezeHourlyConfigRecord
        Dim gcvKey As String
        If fuelTimeBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
            gcvKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                      fuelTimeBreezeRec.UnitStackPipeID, _
                                                                      BreezeHourlyParameterEnum.Gas_GCV, _
                                                                      fuelTimeBreezeRec.FuelType)
        Else
            gcvKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                      fuelTimeBreezeRec.UnitStackPipeID, _
                                                                      BreezeHourlyParameterEnum.Oil_GCV, _
                                                                      fuelTimeBreezeRec.FuelType)
        End If
        ' GCV is one factor of the heat input, so a missing GCV record or DPA stops the whole
        ' check.
        gcvBreezeRec = breezeRecords.ItemOrNothing(gcvKey)
        If gcvBreezeRec Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0083",
                                        "Can't run consistency check (Appendix E parameter status / heat input rate) because BreezeHourly record is missing.",
                                        New String() {"Key=" & gcvKey})
            Return False
        End If

        ' get data for GCV
        Dim dpaGCV As IDPANumeric
        dpaGCV = TryCast(rawHourlyData.ItemOrNothing(gcvBreezeRec.ItemName), IDPANumeric)
        If dpaGCV Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0084",
                                        "Can't run consistency check (Appendix E parameter status / heat input rate) because DPA is missing.",
                                        New String() {"Key=" & gcvBreezeRec.ItemName})
            Return False
        End If

        ' check 4: if gcvDpaMC = 12 (Appendix E approach), paramStatusDpa = Z, heatInput < "lowest point", conflict
        ' check 5: if gcvDpaMC = 12 (Appendix E approach), paramStatusDpa = W, heatInput > "highest point", conflict

        ' get oil density, if necessary
        Dim densityBreezeRec As BreezeHourlyConfigRecord = Nothing
        ' The density variables are used only when oil is reported by mass flow. In every other
        ' case requiresDensity stays False and no density is applied.
        Dim densityDpaName As String = Nothing
        Dim requiresDensity As Boolean = False
        Dim dpaDensity As IDPANumeric = Nothing

        ' get fuel flow DPA
        ' get surrogate for gas flow
        Dim flowKey As String
        ' Gas flow follows the same rule as CheckRange_FuelFlow: the surrogate record first, then
        ' Gas_FlowVMC.
        If fuelTimeBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_Time Then
            flowKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                fuelTimeBreezeRec.UnitStackPipeID, _
                                                                BreezeHourlyParameterEnum.GasFlowSurrogate, _
                                                                fuelTimeBreezeRec.FuelType)
            Dim flowBreezeRec As BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(flowKey)
            If flowBreezeRec Is Nothing Then
                flowKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                        fuelTimeBreezeRec.UnitStackPipeID, _
                                                                        BreezeHourlyParameterEnum.Gas_FlowVMC, _
                                                                        fuelTimeBreezeRec.FuelType)
                flowBreezeRec = breezeRecords.ItemOrNothing(flowKey)
            End If
            If flowBreezeRec Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0085",
                                            "Can't run consistency check (Appendix E parameter status / heat input rate) because BreezeHourly record is missing.",
                                            New String() {"Key=" & flowKey})
                Return False
            End If
        Else
            ' fuel oil flow
            flowKey = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                fuelTimeBreezeRec.UnitStackPipeID, _
                                                                BreezeHourlyParameterEnum.Oil_VolFlowVMC, _
                                                                fuelTimeBreezeRec.FuelType)
            Dim flowBreezeRec As BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(flowKey)
            ' For oil, volumetric flow is tried first. Falling back to mass flow sets
            ' requiresDensity and makes the density record and DPA mandatory, because without them
            ' the product computed below would be missing the density factor.
            If flowBreezeRec Is Nothing Then
                ' reports wt
                requiresDensity = True
                Dim massFlowKey As String = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                        fuelTimeBreezeRec.UnitStackPipeID, _
                                                                        BreezeHourlyParameterEnum.Oil_MassFlowVMC, _
                                                                        fuelTimeBreezeRec.FuelType)
                flowBreezeRec = breezeRecords.ItemOrNothing(massFlowKey)
                If flowBreezeRec Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0086",
                                                "Can't run consistency check (Appendix E parameter status / heat input rate) because BreezeHourly record is missing.",
                                                New String() {"Key1=" & flowKey, "Key2=" & massFlowKey})
                    Return False
                End If
                ' flowKey is switched to the mass flow name so that the DPA lookup below reads the
                ' same parameter whose record was found.
                flowKey = massFlowKey
                ' get oil density
                densityDpaName = HourlyParameterFunctions.AssembleItemName(fuelTimeBreezeRec.ORIS, _
                                                                        fuelTimeBreezeRec.UnitStackPipeID, _
                                                                        BreezeHourlyParameterEnum.Oil_Density, _
                                                                        fuelTimeBreezeRec.FuelType)
                densityBreezeRec = breezeRecords.ItemOrNothing(densityDpaName)
                If densityBreezeRec Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0092",
                                                "Can't run consistency check (Appendix E parameter status / heat input rate) because BreezeHourly record is missing. Oil density is needed because GCV is measured in Btu/lb",
                                                {"Key=" & densityDpaName})
                    Return False
                End If
                dpaDensity = TryCast(rawHourlyData.ItemOrNothing(densityBreezeRec.ItemName), IDPANumeric)
                If dpaDensity Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0093",
                                                "Can't run consistency check (Appendix E parameter status / heat input rate) because DPA is missing. Oil density is needed because GCV is measured in Btu/lb",
                                                {"Key=" & densityBreezeRec.ItemName})
                    Return False
                End If
            End If
        End If

        ' get data for fuel flow
        Dim dpaFlow As IDPANumeric
        ' The flow DPA is looked up by key rather than by record item name.
        dpaFlow = TryCast(rawHourlyData.ItemOrNothing(flowKey), IDPANumeric)
        If dpaFlow Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ProgErr, "BCC-0087",
                                        "Can't run consistency check (Appendix E parameter status / heat input rate) because DPA is missing.",
                                        New String() {"Key=" & flowKey})
            Return False
        End If

        ' get QA data for this fuel
        If Not System.IO.Directory.Exists(unitFolder & cOfficialDataFolder) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0091",
                                        "Can't run consistency check (Appendix E parameter status / heat input rate) because QA data is missing.",
                                        {"Key=" & fuelTimeBreezeRec.FuelType})
            Return False
        End If
        Dim hf As New HistoryFolder(unitFolder & cOfficialDataFolder)
        ' A parse failure only raises a debug message and does not stop the check. If no usable
        ' files were parsed, the test-summary lookup below is expected to return Nothing and stop
        ' with BCC-0081.
        If Not hf.ParseFiles Then
            MessageRaising.RaiseMessage(SeverityLevel.Debug, "BCC-0088",
                                        "Unable to find QA data", {" "})
        End If
        Dim certfiles As HistoryQACertFileCollection
        certfiles = New HistoryQACertFileCollection
        certfiles = hf.QACertFiles
        Dim justQuartersDate As DateTime
        ' The first flow timestamp marks the quarter whose Appendix E correlation test summaries
        ' are requested for this unit-stack-pipe and fuel.
        justQuartersDate = dpaFlow.TimestampForIndex(0)

        ' get DPA of test summaries for this fuel
        Dim dpaTestSummaries As DPA(Of TestSummaryData)
        ' The result is a per-hour DPA of test summaries for this fuel, so the curve used can
        ' change within the quarter.
        dpaTestSummaries = certfiles.GetAppECorrelationDPAForQuarter(justQuartersDate, mp, fuelTimeBreezeRec.UnitStackPipeID, fuelTimeBreezeRec.FuelType)
        If dpaTestSummaries Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0081",
                                        "Can't run consistency check (Appendix E parameter status / heat input rate) because QA data is missing.",
                                        {"Key=" & fuelTimeBreezeRec.FuelType})
            Return False
        End If

        Dim ItemNames() As OneConflict.OneConflictItemName = _
                {New OneConflict.OneConflictItemName(paramStatusBreezeRec.ItemName, True, False)}
        ' This loop indexes dpaParamStatus, dpaFlow, dpaGCV and dpaTestSummaries with the
        ' op-time index i. All of them must share the op-time DPA's begin date and interval, or
        ' hours will be matched to the wrong data.
        For i As Integer = 0 To dpaFuelTime.Count - 1
            ' check it
            Dim fuelUsed As Boolean = (dpaFuelTime.GetValue_Decimal(i).ValueOrZero > 0)

            ' if not used, don't check
            If Not fuelUsed Then
                ' Only hours with positive op-time are checked. Null op-time counts as 0.
                Continue For
            End If

            ' get the hour
            Dim hr As DateTime = dpaFuelTime.TimestampForIndex(i)

            ' get param status
            Dim paramStatus As String
            ' The status is read by the op-time index, so the status DPA must cover the same hours
            ' as the op-time DPA.
            paramStatus = dpaParamStatus.GetValue(i)
            ' if hourly param status is not related to hi (z or w) then don't check
            If Not IsAEParamStatusRelatedToHI(paramStatus) Then
                Continue For
            End If

            ' get lowest and highest points on the curve
            Dim lowPoint As Decimal = 999999
            Dim highPoint As Decimal = Nothing
            ' Each hour uses its own test summary. A Nothing summary leaves both points at their
            ' starting values.
            Dim testSummary As TestSummaryData = dpaTestSummaries.GetValue(i)
            If Not testSummary Is Nothing Then

                For Each summaryItem As Object In testSummary.Items
                    Dim appEData As AppECorrelationTestSummaryData
                    appEData = TryCast(summaryItem, AppECorrelationTestSummaryData)
                    ' A test item is used only when it is Appendix E correlation data with the
                    ' operating level, mean reference value, average hourly heat input rate and
                    ' F-factor all present. Only the heat input rate affects the low and high
                    ' points.
                    If appEData Is Nothing Then Continue For
                    If Not appEData.OperatingLevelForRun_.HasValue Then Continue For
                    If Not appEData.MeanReferenceValue_.HasValue Then Continue For
                    If Not appEData.AverageHourlyHeatInputRate_.HasValue Then Continue For
                    If Not appEData.FFactor_.HasValue Then Continue For
                    Dim testHeatInput As Decimal = appEData.AverageHourlyHeatInputRate_.Value
                    If testHeatInput < lowPoint Then
                        lowPoint = testHeatInput
                    End If
                    If testHeatInput > highPoint Then
                        highPoint = testHeatInput
                    End If
                Next

            End If

            ' get heat input value
            Dim flow As TermiteDecimalMC
            ' Flow is read with its monitor code, but only the value is used. A null flow or null
            ' GCV leaves the heat input null and skips both status comparisons for that hour.
            flow = dpaFlow.GetVMC_DecimalMC(i)
            Dim gcv As TermiteDecimal
            gcv = dpaGCV.GetValue_Decimal(i)
            Dim hourlyheatInput As TermiteDecimalMC
            hourlyheatInput = TermiteDecimalMC.Null
            If Not flow.IsNull AndAlso Not gcv.IsNull Then
                ' Heat input equals flow times GCV divided by one million, multiplied by density
                ' when mass flow requires it, then rounded to one decimal place. For example, a
                ' flow of 2,000 and a GCV of 102,000 give 204.0. A null density leaves the product
                ' without the density factor.
                hourlyheatInput.Value = (flow.Value * gcv.Value) / 1000000
                If requiresDensity AndAlso Not dpaDensity Is Nothing Then
                    ' get oil density
                    Dim density As TermiteDecimal
                    density = dpaDensity.GetValue_Decimal(i)
                    If Not density.IsNull Then
                        hourlyheatInput.Value = hourlyheatInput.Value * density.Value
                    End If
                End If
                hourlyheatInput.Value = TermiteDecimalMC.Round(CType(hourlyheatInput.Value, TermiteDecimal), 1).Value

                ' The Z status is compared with lowPoint and the W status with highPoint. Either
                ' conflict carries the hour's op-time timestamp and OnlineWarning severity.
                If paramStatus = "Z" AndAlso hourlyheatInput.Value >= lowPoint Then
                    ' Conflict 4:
                    ' If a unit uses Appendix E to report NOX-diluent, heat input, and EF in (13) mode
                    '   when: Z, hiHR < lowest point of test at same operating level
                    ' ModularAE conflict flag and XSD Doc:
                    '   the Appendix E parameter status indicates that heat input rate is not within 10% of low point (Status Code = "Z").
                    conflicts.Add("BCC-0089",
                                    String.Format(cAEParamStatusZIsInconsistent, _
                                                  paramStatusBreezeRec.UserFriendlyItemName, _
                                                  hourlyheatInput.ToString, _
                                                  lowPoint.ToString), _
                                    ConflictSeverity.OnlineWarning, _
                                    dpaFuelTime.TimestampForIndex(i), _
                                    ItemNames)
                ElseIf paramStatus = "W" AndAlso hourlyheatInput.Value <= highPoint Then
                    ' https://cosummary.epa.gov/cosummary/InquiryDetails.aspx?id=27404
                    ' Conflict 5:
                    ' If a unit uses Appendix E to report NOX-diluent, heat input, and EF in (13) mode
                    '   when: W, hiHR > highest point of test at same operating level
                    ' ModularAE conflict flag and XSD Doc:
                    '   the Appendix E parameter status indicates that heat input rate is not within 10% of high point (Status Code = "W").
                    conflicts.Add("BCC-0090",
                                    String.Format(cAEParamStatusWIsInconsistent, _
                                                  paramStatusBreezeRec.UserFriendlyItemName, _
                                                  hourlyheatInput.ToString, _
                                                  highPoint.ToString), _
                                    ConflictSeverity.OnlineWarning, _
                                    dpaFuelTime.TimestampForIndex(i), _
                                    ItemNames)
                End If
            End If

        Next

        ' After the prerequisites are found the method always returns True, because every hourly
        ' finding is reported as a conflict.
        Return success

    End Function

End Module
