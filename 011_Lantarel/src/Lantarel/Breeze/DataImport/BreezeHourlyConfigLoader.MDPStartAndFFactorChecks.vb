' Cross-checks the Breeze hourly configuration records against the monitoring plan over the window
' from firstTStamp to lastTStamp, raising coded BDI warnings through MessageRaising and returning
' False when a check fails. Each check loops over every unit, stack and pipe in the plan. The MDP
' start check compares each element's MDPStartDates_ lists with the methods, gas usages and
' fuel-flow systems the plan defines. The F-factor check works out whether fuel-specific FD/FC
' records are needed and hands each active gas or oil system to a per-fuel helper, while the PID
' check pairs FC and FD records for a shared helper. The functions are Shared and keep no state
' between calls, but the per-fuel helper demotes unwanted records with SetParameterToUnknown, so
' the records dictionary is changed for anything that reads it afterward.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.General.UnitStackPipeIDFunctions
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Common.General.DateAndTimeFunctions

Namespace Lantarel.Breeze.DataImport
  Partial Public Class BreezeHourlyConfigLoader

    ''' <summary>
    ''' For each element and each monitored quantity, requires a non-empty MDP start-date list when
    ''' the plan defines the matching method, and warns when a list exists without that method.
    ''' Every warning here also clears retVal, so True means no mismatch was found. The loop never
    ''' stops early, so all mismatches are reported in one pass.
    ''' </summary>
    Private Shared Function CheckRecords_MDPStartDates(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As DateTime, ByVal lastTStamp As Date) As Boolean
      Dim retVal As Boolean = True
      Dim co2Usage As CO2ConcUsage
      Dim isUnitMonitoringGasOrOil As Boolean

      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

        ' Each block follows the same two-way pattern: a method with an empty list raises the
        ' odd-numbered code, and a list with no method raises the even-numbered code that follows
        ' it.
        If usp.IsMonMethodDefined_(MonMethodCategory.NOxMassRATO, firstTStamp, lastTStamp) Then
          If usp.MDPStartDates_.NOxConc.Count = 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0217", "The monitor plan indicates that NOx mass is monitored, but Breeze NOXPPM.MDPSTART record is missing.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        Else
          If usp.MDPStartDates_.NOxConc.Count > 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0218", "A Breeze NOXPPM.MDPSTART record is only needed for a unit that calculates NOx mass using stack flow times NOx ppm.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        End If

        If usp.IsMonMethodDefined_(MonMethodCategory.NOxRATE, firstTStamp, lastTStamp) Then
          If usp.MDPStartDates_.NOxRate.Count = 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0219", "The monitor plan indicates that NOx emission rate is monitored, but Breeze NOXRATE.MDPSTART record is missing.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        Else
          If usp.MDPStartDates_.NOxRate.Count > 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0220", "A Breeze NOXRATE.MDPSTART record is only needed for a unit that monitors NOx emission rate.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        End If

        ' Any one of the three SO2 method categories is enough to require the SO2 list; only when
        ' none of them is defined does an existing list draw BDI-0222.
        If usp.IsMonMethodDefined_(MonMethodCategory.SO2RTom, firstTStamp, lastTStamp) OrElse usp.IsMonMethodDefined_(MonMethodCategory.SO2R, firstTStamp, lastTStamp) OrElse usp.IsMonMethodDefined_(MonMethodCategory.SO2LTom7, firstTStamp, lastTStamp) Then
          If usp.MDPStartDates_.SO2Conc.Count = 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0221", "The monitor plan indicates that SO2 is monitored, but Breeze SO2PPM.MDPSTART record is missing.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        Else
          If usp.MDPStartDates_.SO2Conc.Count > 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0222", "A Breeze SO2PPM.MDPSTART record is only needed for a unit that monitors SO2.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        End If

        If usp.IsMonMethodDefined_(MonMethodCategory.FlowRATO, firstTStamp, lastTStamp) Then
          If usp.MDPStartDates_.Flow.Count = 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0223", "The monitor plan indicates that stack flow is monitored, but Breeze FLOW.MDPSTART record is missing.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        Else
          If usp.MDPStartDates_.Flow.Count > 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0224", "A Breeze FLOW.MDPSTART record is only needed for a unit that monitors stack flow.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        End If

        ' The CO2 list is required if CO2 feeds either heat input or CO2 mass. The message for an
        ' extra list mentions only heat input, but it fires only when neither use applies.
        co2Usage = usp.GetCO2Usage_(firstTStamp, lastTStamp)
        If co2Usage.IsUsedForHeatInput Or co2Usage.IsUsedForCO2Mass Then
          If usp.MDPStartDates_.CO2Conc.Count = 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0225", "The monitor plan indicates that CO2 is used to calculate heat input and/or CO2 mass emissions, but Breeze CO2.MDPSTART record is missing.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        Else
          If usp.MDPStartDates_.CO2Conc.Count > 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0226", "A Breeze CO2.MDPSTART record is only needed for a unit that calculates heat input using CO2.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        End If

        ' Only O2 use for heat input counts here; any other O2 use is treated as not needing the
        ' list.
        If usp.GetO2Usage_(firstTStamp, lastTStamp).IsUsedForHeatInput Then
          If usp.MDPStartDates_.O2Conc.Count = 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0227", "The monitor plan indicates that O2 is used to calculate heat input, but Breeze O2.MDPSTART record is missing.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        Else
          If usp.MDPStartDates_.O2Conc.Count > 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0228", "A Breeze O2.MDPSTART record is only needed for a unit that calculates heat input using O2.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        End If

        ' A measured moisture method requires the record; a default moisture has no missing data.
        If usp.IsMonMethodDefined_(MonMethodCategory.MoistureMeas, firstTStamp, lastTStamp) Then
          If usp.MDPStartDates_.Moisture.Count = 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0229", "The monitor plan indicates that moisture is monitored, but Breeze MOISTURE.MDPSTART record is missing.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        Else
          If usp.MDPStartDates_.Moisture.Count > 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0230", "A Breeze MOISTURE.MDPSTART record is only needed for a unit that monitors moisture.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
        End If

        ' Needs both a gas/oil fuel-flow method in the window and a primary gas or oil system at
        ' the first or last hour. This flag gates only the oil warning; the gas warning below is
        ' unconditional.
        isUnitMonitoringGasOrOil = (usp.IsMonMethodDefined_(MonMethodCategory.FuelFlowAppD, firstTStamp, lastTStamp) OrElse usp.IsMonMethodDefined_(MonMethodCategory.FuelFlowDefaultGasOil, firstTStamp, lastTStamp) _
          OrElse usp.IsMonMethodDefined_(MonMethodCategory.FuelFlowLTFF, firstTStamp, lastTStamp)) AndAlso {SystemTypeCodeType.GAS, SystemTypeCodeType.OILM, SystemTypeCodeType.OILV}.Any(Function(t) usp.FindPrimaryMonSystem_(t, firstTStamp) IsNot Nothing OrElse usp.FindPrimaryMonSystem_(t, lastTStamp) IsNot Nothing)
        ' A system counts when it overlaps the window: it begins at or before lastTStamp and ends
        ' at or after firstTStamp. For example, a system starting midway through the window still
        ' qualifies. The F-factor check below instead tests activity only at the first and last
        ' hour.
        For Each mss As MonitoringSystemData In usp.MonitoringSystemData
          If lastTStamp >= mss.BeginDateHour_ AndAlso firstTStamp <= mss.EndDateHour_ Then
            If mss.IsGasFlowSystem_ Then
              ' The fuel list is looked up by the system's own fuel code. Two gas systems with the
              ' same fuel code share one list, so if it is empty each raises its own BDI-0231.
              If usp.MDPStartDates_.Fuel(mss.FuelCode_, False).Count = 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0231", String.Format("The monitor plan indicates that gas flow is monitored, but Breeze GAS({0}).MDPSTART record is missing.", mss.FuelCode_), "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
            ElseIf mss.IsOilFlowSystem_ Then
              If isUnitMonitoringGasOrOil AndAlso usp.MDPStartDates_.Fuel(mss.FuelCode_, False).Count = 0 Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0232", String.Format("The monitor plan indicates that oil flow is monitored, but Breeze OIL({0}).MDPSTART record is missing.", mss.FuelCode_), "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
            End If
          End If
        Next

      Next

      Return retVal
    End Function

    ''' <summary>
    ''' Derives per element whether fuel-specific FD and FC records are needed and reads the
    ''' element's own FDFACTOR/FCFACTOR records into a three-state value. It then lets
    ''' CheckRecords_FFactorsFromFuels_One judge the fuel records of every gas or oil system active
    ''' at the window's first or last hour.
    ''' </summary>
    Private Shared Function CheckRecords_FFactorsFromFuels(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As DateTime, ByVal lastTStamp As Date) As Boolean
      Dim retVal As Boolean = True
      Dim isSystemMeasuringFD As Boolean
      Dim isUnitFDFACTORdefined, isUnitFDFACTORsomeOther As Boolean
      Dim isUnitFCFACTORdefined, isUnitFCFACTORsomeOther As Boolean
      Dim fdFromFuel As FFactorFromFuelEnum = FFactorFromFuelEnum.FFactorNotDefined
      Dim fcFromFuel As FFactorFromFuelEnum = FFactorFromFuelEnum.FFactorNotDefined
      Dim fdFactorRecord, fcFactorRecord As BreezeHourlyConfigRecord
      Dim relatedIDs As List(Of String)
      Dim relUnitID, relStackID, pipeID As String
      Dim unit As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe

      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

        ' The element's own test also accepts the default gas/oil fuel-flow method, whereas the
        ' related-element tests below accept only the measured gas and oil methods.
        isSystemMeasuringFD = usp.IsMonMethodDefined_(MonMethodCategory.FuelFlowDefaultGasOil, firstTStamp, lastTStamp) OrElse usp.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasOil, firstTStamp, lastTStamp) _
                OrElse usp.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasGas, firstTStamp, lastTStamp)

        isUnitFDFACTORdefined = usp.IsFormulaDefined_(FormulaCategory.FDfactor, firstTStamp, lastTStamp)
        isUnitFCFACTORdefined = usp.IsFormulaDefined_(FormulaCategory.FCfactor, firstTStamp, lastTStamp)

        'First, if simplex, then
        'See if this unit uses FD for its HI calculations.  If so, then FD is controlled by this unit.
        'See if this unit uses FC for its HI calculations.  If so, then FC is controlled by this unit.
        If mp.IsSimplex_ Then
          ' Every branch starts from this same base, the element's own formula together with a
          ' fuel-flow method; the branches differ only in which related elements can further turn
          ' the flags on.
          isUnitFDFACTORsomeOther = isUnitFDFACTORdefined AndAlso isSystemMeasuringFD
          isUnitFCFACTORsomeOther = isUnitFCFACTORdefined AndAlso isSystemMeasuringFD

        ElseIf IsCommonPipeID(usp.ID_) Then
          isUnitFDFACTORsomeOther = isUnitFDFACTORdefined AndAlso isSystemMeasuringFD
          isUnitFCFACTORsomeOther = isUnitFCFACTORdefined AndAlso isSystemMeasuringFD
          'See if this pipe gets controlled by its units.
          relatedIDs = mp.UnitIDsForStackPipe_(usp.ID_)
          ' The flags only ever turn on in this loop (OrElse), so one related unit with a measured
          ' gas or oil method and the formula is enough. FindUnit_'s result is used without a
          ' Nothing test, so every ID from UnitIDsForStackPipe_ must resolve to a unit or a
          ' NullReferenceException follows.
          For Each relUnitID In relatedIDs
            unit = mp.FindUnit_(relUnitID)
            isUnitFDFACTORsomeOther = isUnitFDFACTORsomeOther OrElse ((unit.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasGas, firstTStamp, lastTStamp) OrElse unit.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasOil, firstTStamp, lastTStamp)) AndAlso unit.IsFormulaDefined_(FormulaCategory.FDfactor, firstTStamp, lastTStamp))
            isUnitFCFACTORsomeOther = isUnitFCFACTORsomeOther OrElse ((unit.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasGas, firstTStamp, lastTStamp) OrElse unit.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasOil, firstTStamp, lastTStamp)) AndAlso unit.IsFormulaDefined_(FormulaCategory.FCfactor, firstTStamp, lastTStamp))
          Next

          'Else if usp is a common stack,
          'then a stack FD or FC can be controlled by the FDs or FCs of its units.

        ElseIf IsCommonStackID(usp.ID_) Then
          ' For a common stack, a defined FD or FC formula makes the fuel-specific record needed
          ' only together with a fuel-flow method.
          isUnitFDFACTORsomeOther = isUnitFDFACTORdefined AndAlso isSystemMeasuringFD
          isUnitFCFACTORsomeOther = isUnitFCFACTORdefined AndAlso isSystemMeasuringFD
          'See if this stack gets controlled by its units.
          relatedIDs = mp.UnitIDsForStackPipe_(usp.ID_)
          ' Same accumulation as for a common pipe: any related unit with a measured gas or oil
          ' method plus the formula sets the matching flag.
          For Each relUnitID In relatedIDs
            unit = mp.FindUnit_(relUnitID)
            isUnitFDFACTORsomeOther = isUnitFDFACTORsomeOther OrElse ((unit.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasGas, firstTStamp, lastTStamp) OrElse unit.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasOil, firstTStamp, lastTStamp)) AndAlso unit.IsFormulaDefined_(FormulaCategory.FDfactor, firstTStamp, lastTStamp))
            isUnitFCFACTORsomeOther = isUnitFCFACTORsomeOther OrElse ((unit.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasGas, firstTStamp, lastTStamp) OrElse unit.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasOil, firstTStamp, lastTStamp)) AndAlso unit.IsFormulaDefined_(FormulaCategory.FCfactor, firstTStamp, lastTStamp))
          Next

        ElseIf IsStackOrPipeID(usp.ID_) = False Then
          'Else if usp is a unit,
          'the unit can control the FD and FC of its stacks and pipes.

          isUnitFDFACTORsomeOther = isUnitFDFACTORdefined AndAlso isSystemMeasuringFD
          isUnitFCFACTORsomeOther = isUnitFCFACTORdefined AndAlso isSystemMeasuringFD
          'See if the unit's stacks get controlled individually.
          relatedIDs = mp.StackIDsForUnit_(usp.ID_)
          ' For a unit, a related stack sets only the FD flag, and it does so on an FD formula
          ' alone, without any fuel-flow method test on the stack.
          For Each relStackID In relatedIDs
            unit = mp.FindStackPipe_(relStackID)
            isUnitFDFACTORsomeOther = isUnitFDFACTORsomeOther OrElse unit.IsFormulaDefined_(FormulaCategory.FDfactor, firstTStamp, lastTStamp)
          Next
          'See if the unit's pipes get controlled individually.
          relatedIDs = mp.PipeIDsForUnit_(usp.ID_)
          ' Related pipes set only the FC flag, and only when the pipe has a measured gas or oil
          ' method plus an FC formula.
          For Each pipeID In relatedIDs
            unit = mp.FindStackPipe_(pipeID)
            isUnitFCFACTORsomeOther = isUnitFCFACTORsomeOther OrElse ((unit.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasGas, firstTStamp, lastTStamp) OrElse unit.IsMonMethodDefined_(MonMethodCategory.FuelFlowMeasOil, firstTStamp, lastTStamp)) AndAlso unit.IsFormulaDefined_(FormulaCategory.FCfactor, firstTStamp, lastTStamp))
          Next

        Else
          'Else usp is a stack or pipe.
          isUnitFDFACTORsomeOther = isUnitFDFACTORdefined AndAlso isSystemMeasuringFD
          isUnitFCFACTORsomeOther = isUnitFCFACTORdefined AndAlso isSystemMeasuringFD
        End If

        ' Reset for every element so a previous element's FD/FC state cannot carry over.
        fdFromFuel = FFactorFromFuelEnum.FFactorNotDefined
        fcFromFuel = FFactorFromFuelEnum.FFactorNotDefined
        ' The FDFACTOR and FCFACTOR records are keyed only by ORIS and element ID, with no fuel code.
        fdFactorRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_FdFactor, Nothing)
        If fdFactorRecord IsNot Nothing Then
          ' Any DataSourceConstant other than FromFuel counts as not FROMFUEL. FFactorNotDefined
          ' survives only when no record exists, which the per-fuel helper treats differently for
          ' common pipes.
          If fdFactorRecord.DataSourceConstant = DataSourceConstantEnum.FromFuel Then
            fdFromFuel = FFactorFromFuelEnum.FFactorIsFROMFUEL
          Else
            fdFromFuel = FFactorFromFuelEnum.FFactorIsNotFROMFUEL
          End If
        End If
        fcFactorRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_FcFactor, Nothing)
        If fcFactorRecord IsNot Nothing Then
          If fcFactorRecord.DataSourceConstant = DataSourceConstantEnum.FromFuel Then
            fcFromFuel = FFactorFromFuelEnum.FFactorIsFROMFUEL
          Else
            fcFromFuel = FFactorFromFuelEnum.FFactorIsNotFROMFUEL
          End If
        End If

        ' Only units are tested for non-gas, non-oil fuels, and only at the first and last
        ' timestamps. The DirectCast relies on IsUnit_ meaning the element is a UnitData;
        ' otherwise it throws InvalidCastException.
        If usp.IsUnit_ Then
          If DirectCast(usp, UnitData).IsNonGasOilFuelDefined_(firstTStamp) OrElse DirectCast(usp, UnitData).IsNonGasOilFuelDefined_(lastTStamp) Then
            If fdFromFuel = FFactorFromFuelEnum.FFactorIsFROMFUEL Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0234", "UNIT.FDFACTOR may not be FROMFUEL for a unit that burns a non-gas, non-oil fuel. FROMFUEL is only allowed for Appendix D units.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
            If fcFromFuel = FFactorFromFuelEnum.FFactorIsFROMFUEL Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0235", "UNIT.FCFACTOR may not be FROMFUEL for a unit that burns a non-gas, non-oil fuel. FROMFUEL is only allowed for Appendix D units.", "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
          End If
        End If

        For Each mss As MonitoringSystemData In usp.MonitoringSystemData
          ' Activity is tested at two instants only, so a system active solely between firstTStamp
          ' and lastTStamp is skipped here.
          If mss.IsSystemActive(firstTStamp) OrElse mss.IsSystemActive(lastTStamp) Then

            If mss.IsGasFlowSystem_ Then
              ' And rather than AndAlso keeps every helper call running after an earlier failure,
              ' so all warnings are raised. The "d"/"c" letter only shapes the message text.
              retVal = retVal And CheckRecords_FFactorsFromFuels_One(records, mp, firstTStamp, lastTStamp, usp, BreezeHourlyParameterEnum.Gas_FdFactor, mss.FuelCode_, fdFromFuel, isUnitFDFACTORsomeOther, "d")
              retVal = retVal And CheckRecords_FFactorsFromFuels_One(records, mp, firstTStamp, lastTStamp, usp, BreezeHourlyParameterEnum.Gas_FcFactor, mss.FuelCode_, fcFromFuel, isUnitFCFACTORsomeOther, "c")
            ElseIf mss.IsOilFlowSystem_ Then
              retVal = retVal And CheckRecords_FFactorsFromFuels_One(records, mp, firstTStamp, lastTStamp, usp, BreezeHourlyParameterEnum.Oil_FdFactor, mss.FuelCode_, fdFromFuel, isUnitFDFACTORsomeOther, "d")
              retVal = retVal And CheckRecords_FFactorsFromFuels_One(records, mp, firstTStamp, lastTStamp, usp, BreezeHourlyParameterEnum.Oil_FcFactor, mss.FuelCode_, fcFromFuel, isUnitFCFACTORsomeOther, "c")
            End If

          End If
        Next

      Next

      Return retVal
    End Function

    ''' <summary>
    ''' Judges one fuel-specific F-factor record (param plus fuelCode) against whether it is needed
    ''' and whether the element's own factor is FROMFUEL. Unwanted records are not removed but
    ''' demoted with SetParameterToUnknown, and those warnings leave retVal True. Only a FROMFUEL
    ''' factor with a missing fuel record returns False.
    ''' </summary>
    Private Shared Function CheckRecords_FFactorsFromFuels_One(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As DateTime, ByVal lastTStamp As Date, ByVal usp As IUnitStackPipe, ByVal param As BreezeHourlyParameterEnum, ByVal fuelCode As String, ByVal unitFFactorFromFuel As FFactorFromFuelEnum, ByVal isFuelSpecificFFactorNeeded As Boolean, ByVal FSubscriptLetter As String) As Boolean
      Dim retVal As Boolean = True
      Dim foundRecord As BreezeHourlyConfigRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, param, fuelCode)
      Dim foundFuelSpecificFFactorRecord As Boolean = foundRecord IsNot Nothing
      ' The short item name is used only in message text; unlike the missing-record messages, the
      ' found-record messages cite the record's own ItemName.
      Dim itemShortName As String = HourlyParameterFunctions.AssembleShortItemName(param, fuelCode)

      If foundFuelSpecificFFactorRecord Then
        ' A record that is not needed is demoted, but retVal is left unchanged.
        If isFuelSpecificFFactorNeeded = False Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0236", String.Format("A Breeze hourly {0} record is only needed for Appendix D units that use F{1}-factor; record will be ignored.", itemShortName, FSubscriptLetter), "ItemName=" & foundRecord.ItemName) : foundRecord.SetParameterToUnknown() : End If
        ' Example: for a common pipe with no unit-level record (FFactorNotDefined), the condition
        ' is True AndAlso (False OrElse False), which is False, so no warning is raised. The same
        ' state on a unit gives True AndAlso (True OrElse False) and warns. This check and the one
        ' above can both fire on one record, demoting it twice.
        If unitFFactorFromFuel <> FFactorFromFuelEnum.FFactorIsFROMFUEL _
                AndAlso (IsCommonPipeID(usp.ID_) = False OrElse unitFFactorFromFuel <> FFactorFromFuelEnum.FFactorNotDefined) _
                Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0237", String.Format("A Breeze hourly {0} record exists, but UNIT.F{1}FACTOR is not FROMFUEL; record will be ignored.", itemShortName, FSubscriptLetter.ToUpper), "ItemName=" & foundRecord.ItemName) : foundRecord.SetParameterToUnknown() : End If
      Else
        ' A needed but missing record is only reported; retVal stays True.
        If isFuelSpecificFFactorNeeded Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0238", String.Format("A Breeze hourly {0} record is needed for Appendix D units that use F{1}-factor; but record is missing from the Breeze hourly config records.", itemShortName, FSubscriptLetter), "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : End If
        ' {1} is upper-cased so the text reads FDFACTOR or FCFACTOR, matching the element-level
        ' record names.
        If unitFFactorFromFuel = FFactorFromFuelEnum.FFactorIsFROMFUEL Then : MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0239", String.Format("The UNIT.F{1}FACTOR record is FROMFUEL, but {0} record is missing from the Breeze hourly config records.", itemShortName, FSubscriptLetter.ToUpper), "ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_) : retVal = False : End If
      End If

      Return retVal
    End Function

    ''' <summary>
    ''' For each element, passes the element-level FC/FD pair to CheckRecords_FFactorPIDs_OnePair,
    ''' then the gas or oil pair for each system's fuel code. Results are combined with And so every
    ''' pair is checked, and an absent record reaches the helper as Nothing.
    ''' </summary>
    Private Shared Function CheckRecords_FFactorPIDs(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As DateTime, ByVal lastTStamp As Date) As Boolean
      Dim retVal As Boolean = True
      Dim foundFc As BreezeHourlyConfigRecord
      Dim foundFd As BreezeHourlyConfigRecord


      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

        foundFc = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_FcFactor, Nothing)
        foundFd = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_FdFactor, Nothing)
        retVal = retVal And CheckRecords_FFactorPIDs_OnePair(foundFc, foundFd)

        ' Unlike the two checks above, systems are not filtered by date here, so records for
        ' systems outside the window are paired too.
        For Each mss As MonitoringSystemData In usp.MonitoringSystemData
          If mss.IsGasFlowSystem_ Then
            foundFc = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_FcFactor, mss.FuelCode_)
            foundFd = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_FdFactor, mss.FuelCode_)
            retVal = retVal And CheckRecords_FFactorPIDs_OnePair(foundFc, foundFd)
          ElseIf mss.IsOilFlowSystem_ Then
            foundFc = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_FcFactor, mss.FuelCode_)
            foundFd = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_FdFactor, mss.FuelCode_)
            retVal = retVal And CheckRecords_FFactorPIDs_OnePair(foundFc, foundFd)
          End If
        Next

      Next

      Return retVal
    End Function

  End Class

End Namespace
