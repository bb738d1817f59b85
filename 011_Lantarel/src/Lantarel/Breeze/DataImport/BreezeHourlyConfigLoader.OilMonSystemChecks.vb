' Checks, for one oil fuel of one unit or stack, which Breeze hourly configuration records must or
' must not exist under the monitoring plan for a period, and raises a coded message for each
' mismatch. Each group of parameters depends on a flag taken from the unit's plan: a general
' oil-flow flag for TIME, MID, GCV, their sources and MDPSTART; that flag together with the SO2
' flag for sulfur; mass or volumetric flow system definitions for the flow records; and a density
' flag derived from those. A missing required record makes the result False, while a surplus
' record is reported and set to an unknown parameter but leaves the result unchanged. A present
' MDPSTART record is also added to the unit's MDP start dates, so a call changes the unit object
' as well as the records.
Option Explicit On
Option Strict On

Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions

Namespace Lantarel.Breeze.DataImport
Partial Public Class BreezeHourlyConfigLoader

    ''' <summary>
    ''' Returns False when at least one required record is missing or the plan and the records
    ''' conflict, and True otherwise. Records in the dictionary may be changed in place. The
    ''' ignition-only flag relaxes the flow-system and flow-record checks and makes a VOLFLOWUOM
    ''' record required.
    ''' </summary>
    Private Shared Function CheckRecords_Oil_OneMonSystem(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, _
                                                          ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime, _
                                                          ByVal usp As IUnitStackPipe, ByVal fuelCode As String, _
                                                          ByVal isADUsedForSO2 As Boolean, ByVal isAEUsedForNOxRate As Boolean, _
                                                          Optional isIgnitionFuelWithoutMonSystem As Boolean = False) As Boolean
        ' Only ever set to False from here on, so one failing check decides the result; messages
        ' about surplus records do not change it.
        Dim ok As Boolean = True

        ' Reused for each parameter lookup below, so it must be read right after its own lookup.
        Dim record As BreezeHourlyConfigRecord
        Dim hasRecord As Boolean
        Dim hasMonSystem As Boolean
        Dim hasPartCLauseAD As Boolean

        ' Looks only at the two ends of the period. Use of the fuel at either end is enough: used
        ' at firstTStamp but not at lastTStamp still gives True.
        hasMonSystem = (usp.IsADUsedForFuel_(fuelCode, firstTStamp) OrElse usp.IsADUsedForFuel_(fuelCode, lastTStamp))

        'BDI-0161 (?)
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_Time, fuelCode)
        ' Every block follows the same pattern. The lookup, keyed by ORIS code, unit/stack ID,
        ' parameter and fuel code, gives Nothing when no record exists. A missing record is an
        ' error when the flag requires it, and a present record is reported and ignored when the
        ' flag does not. A record that is present and required needs no action.
        hasRecord = (record IsNot Nothing)
        If (Not hasRecord) And hasMonSystem Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0161", _
                            String.Format("The monitor plan indicates that oil flow is monitored, but Breeze OIL({0}).TIME record is missing.", fuelCode), _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                            "Unit/stack ID=" & usp.ID_})
            ok = False
        ElseIf hasRecord And (Not hasMonSystem) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0162", _
                           "A Breeze OIL(*).TIME record is defined, but the monitoring plan does not indicate that oil flow is used; record will be ignored.", _
                           New String() {"ItemName=" & record.ItemName})
            ' Marks the record inside the shared dictionary so that later stages treat it as
            ' unknown; it is not removed.
            record.SetParameterToUnknown()
        End If

        'BDI-0163 (?)
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_MID, fuelCode)
        hasRecord = (record IsNot Nothing)
        If (Not hasRecord) And hasMonSystem Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0163", _
                            String.Format("The monitor plan indicates that oil flow is monitored, but Breeze OIL({0}).MID record is missing.", fuelCode), _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                            "Unit/stack ID=" & usp.ID_})
            ok = False
        ElseIf hasRecord And (Not hasMonSystem) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0164", _
                           "A Breeze OIL(*).MID record is defined, but the monitoring plan does not indicate that oil flow is used; record will be ignored.", _
                           New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()
        End If

        'BDI-0165
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_GCV, fuelCode)
        hasRecord = (record IsNot Nothing)
        If (Not hasRecord) And hasMonSystem Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0165", _
                            String.Format("The monitor plan indicates that oil flow is monitored, but Breeze OIL({0}).GCV record is missing.", fuelCode), _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                            "Unit/stack ID=" & usp.ID_})
            ok = False
        ElseIf hasRecord And (Not hasMonSystem) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0166", _
                           "A Breeze OIL(*).GCV record is defined, but the monitoring plan does not indicate that oil flow is used; record will be ignored.", _
                           New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()
        End If

        'BDI-0167
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_GCVSource, fuelCode)
        hasRecord = (record IsNot Nothing)
        If (Not hasRecord) And hasMonSystem Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0167", _
                            String.Format("The monitor plan indicates that oil flow is monitored, but Breeze OIL({0}).GCVSOURCE record is missing.", fuelCode), _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                            "Unit/stack ID=" & usp.ID_})
            ok = False
        ElseIf hasRecord And (Not hasMonSystem) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0168", _
                           "A Breeze OIL(*).GCVSOURCE record is defined, but the monitoring plan does not indicate that oil flow is used; record will be ignored.", _
                           New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()
        End If

        ' Sulfur records are required only when the oil-flow flag and isADUsedForSO2 are both
        ' True. With oil flow monitored but isADUsedForSO2 False, a SULFUR or SULFURSOURCE record
        ' is reported and ignored, even though the message text speaks only of oil flow.
        hasPartCLauseAD = (hasMonSystem AndAlso isADUsedForSO2)

        'BDI-0169
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_Sulfur, fuelCode)
        hasRecord = (record IsNot Nothing)
        If (Not hasRecord) And hasPartCLauseAD Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0169", _
                            String.Format("The monitor plan indicates that oil flow is monitored, but Breeze OIL({0}).SULFUR record is missing.", fuelCode), _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                            "Unit/stack ID=" & usp.ID_})
            ok = False
        ElseIf hasRecord And (Not hasPartCLauseAD) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0170", _
                           "A Breeze OIL(*).SULFUR record is defined, but the monitoring plan does not indicate that oil flow is used; record will be ignored.", _
                           New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()
        End If

        'BDI-0171
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_SulfurSource, fuelCode)
        hasRecord = (record IsNot Nothing)
        If (Not hasRecord) And hasPartCLauseAD Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0171", _
                            String.Format("The monitor plan indicates that oil flow is monitored, but Breeze OIL({0}).SULFURSOURCE record is missing.", fuelCode), _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                            "UnitID=" & usp.ID_})
            ok = False
        ElseIf hasRecord And (Not hasPartCLauseAD) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0172", _
                           "A Breeze OIL(*).SULFURSOURCE record is defined, but the monitoring plan does not indicate that oil flow is used; record will be ignored.", _
                           New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()
        End If

        ' Unlike hasMonSystem, these checks pass the whole period from firstTStamp to lastTStamp
        ' in a single call.
        Dim isMassFlow As Boolean = usp.IsMonitoringSystemDefined_(SystemTypeCodeType.OILM, fuelCode, firstTStamp, lastTStamp)
        Dim isVolFlow As Boolean = usp.IsMonitoringSystemDefined_(SystemTypeCodeType.OILV, fuelCode, firstTStamp, lastTStamp)
        ' Informational only and does not touch ok. The same flag is what suppresses the
        ' missing-system error below and keeps flow records that have no matching system.
        If isIgnitionFuelWithoutMonSystem Then
            RaiseMessage(SeverityLevel.Information, "BDI-0389", _
                         String.Format("Oil '{0}' is used for ignition only. No fuel flow monitoring system is defined in the monitor plan for '{0}'.", fuelCode), _
                         New String() {"UnitID=" & usp.ID_, _
                                       "Fuel=" & fuelCode})
        End If
        ' The ElseIf runs only when this condition is False, so the mass-and-volumetric conflict
        ' is still caught when hasMonSystem is False.
        If hasMonSystem AndAlso (Not isMassFlow) AndAlso (Not isVolFlow) AndAlso (Not isIgnitionFuelWithoutMonSystem) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0173", _
                         "A Breeze hourly record is defined for oil flow, but the monitoring plan does not include an oil flow monitoring system for the unit.", _
                         New String() {"UnitID=" & usp.ID_, _
                                       "Fuel=" & fuelCode})
            ok = False
        ElseIf isMassFlow Then
            If isVolFlow Then
                RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0174", _
                             "The monitoring plan defines both mass and volumetric oil flow monitoring systems for the unit; software is not prepared to handle this.", _
                             New String() {"UnitID=" & usp.ID_, _
                                           "Fuel=" & fuelCode})
                ' With both flags cleared, neither MASSFLOWVMC nor VOLFLOWVMC is required below.
                ' Any such record is reported and ignored unless the fuel is ignition-only.
                isMassFlow = False
                isVolFlow = False
                ok = False
            End If
        End If

        'BDI-0175
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_MassFlowVMC, fuelCode)
        hasRecord = (record IsNot Nothing)
        ' Holds presence as found, before any SetParameterToUnknown, so the checks below treat an
        ' ignored record as defined.
        Dim hasMassFlowRecord As Boolean = hasRecord
        If (Not hasRecord) AndAlso isMassFlow Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0175", _
                            String.Format("The monitor plan indicates that mass oil flow is monitored, but Breeze OIL({0}).MASSFLOWVMC record is missing.", fuelCode), _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                            "Unit/stack ID=" & usp.ID_})
            ok = False
        ElseIf hasRecord AndAlso (Not isMassFlow) AndAlso (Not isIgnitionFuelWithoutMonSystem) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0176", _
                           "A Breeze OIL(*).MASSFLOWVMC record is defined, but the monitoring plan does not indicate that mass oil flow is monitored; record will be ignored.", _
                           New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()
        End If

        'BDI-0177 (Removed)

        'BDI-0178
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_VolFlowVMC, fuelCode)
        hasRecord = (record IsNot Nothing)
        ' Like hasMassFlowRecord, this stays True even when the record is set to unknown just
        ' below, and it also drives the VOLFLOWUOM and density checks.
        Dim hasVolFlowRecord As Boolean = hasRecord
        If (Not hasRecord) AndAlso isVolFlow Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0178", _
                            String.Format("The monitor plan indicates that volumetric oil flow is monitored, but Breeze OIL({0}).VOLFLOWVMC record is missing.", fuelCode), _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                            "Unit/stack ID=" & usp.ID_})
            ok = False

        ElseIf hasRecord AndAlso (Not isVolFlow) AndAlso (Not isIgnitionFuelWithoutMonSystem) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0179", _
                           "A Breeze OIL(*).VOLFLOWVMC record is defined, but the monitoring plan does not indicate that volumetric oil flow is monitored; record will be ignored.", _
                           New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()

        End If

        ' Uses raw presence. With both records present and only a mass flow system defined,
        ' BDI-0179 ignores the volumetric record, and this check still makes the result False.
        If hasMassFlowRecord AndAlso hasVolFlowRecord Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0390", String.Format("Breeze OIL({0}).MASSFLOWVMC and OIL({0}).VOLFLOWVMC records are both defined.", fuelCode), _
                                       New String() {"ORIS=" & mp.ORISCode_, _
                                                       "Unit/stack ID=" & usp.ID_})
            ok = False
        End If

        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_VolFlowUOM, fuelCode)
        hasRecord = (record IsNot Nothing)
        ' VOLFLOWUOM is required only for an ignition-only fuel that has a VOLFLOWVMC record. For
        ' any other fuel a present record is ignored because the plan supplies the units. An
        ' ignition-only fuel with VOLFLOWUOM but no VOLFLOWVMC passes without a message and keeps
        ' the record.
        If (Not hasRecord) AndAlso hasVolFlowRecord AndAlso (isIgnitionFuelWithoutMonSystem) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0392", String.Format("The monitor plan indicates that ignition oil flow is required, and a Breeze OIL({0}).VOLFLOWVMC record is defined, but OIL({0}).VOLFLOWUOM record is missing.", fuelCode), _
                                       New String() {"ORIS=" & mp.ORISCode_, _
                                                       "Unit/stack ID=" & usp.ID_})
            ok = False
        ElseIf (hasRecord) AndAlso (Not isIgnitionFuelWithoutMonSystem) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0393", _
                          "A Breeze OIL(*).VOLFLOWUOM record is defined, but the oil flow units are defined in the monitoring plan; record will be ignored.", _
                          New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()
        End If

        ' Density is needed when volumetric flow comes from the plan or from a record, even an
        ' ignored one, and the unit reports oil mass flow in the period. With an OILV system and
        ' mass flow reported this is True, so DENSITY and DENSITYSOURCE are required. With only an
        ' OILM system it is False, so any density records are ignored.
        Dim isDensityRequired As Boolean = (isVolFlow OrElse hasVolFlowRecord) AndAlso usp.IsOilMassFlowReported_(fuelCode, firstTStamp, lastTStamp)

        'BDI-0180
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_Density, fuelCode)
        hasRecord = (record IsNot Nothing)
        If (Not hasRecord) And isDensityRequired Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0180", _
                            String.Format("The monitor plan indicates that oil density is required, but Breeze OIL({0}).DENSITY record is missing.", fuelCode), _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                            "Unit/stack ID=" & usp.ID_})
            ok = False
        ElseIf hasRecord And (Not isDensityRequired) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0181", _
                           "A Breeze OIL(*).DENSITY record is defined, but the monitoring plan does not indicate that oil density is required; record will be ignored.", _
                           New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()
        End If

        'BDI-0182 
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_DensitySource, fuelCode)
        hasRecord = (record IsNot Nothing)
        If (Not hasRecord) And isDensityRequired Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0182", _
                            String.Format("The monitor plan indicates that oil density is required, but Breeze OIL({0}).DENSITYSOURCE record is missing.", fuelCode), _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                            "Unit/stack ID=" & usp.ID_})
            ok = False
        ElseIf hasRecord And (Not isDensityRequired) Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0183", _
                           "A Breeze OIL(*).DENSITYSOURCE record is defined, but the monitoring plan does not indicate that oil density is required; record will be ignored.", _
                           New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()
        End If

        'BDI-0184
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_MDPStart, fuelCode)
        hasRecord = (record IsNot Nothing)
        ' Follows the general oil-flow flag like TIME and MID. A third branch handles the case
        ' where the record is both present and required.
        If Not hasRecord AndAlso hasMonSystem Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0184", _
                        String.Format("The monitor plan indicates that oil flow is monitored, but Breeze OIL({0}).MDPSTART record is missing.", fuelCode), _
                        New String() {"ORIS=" & mp.ORISCode_, _
                                        "Unit/stack ID=" & usp.ID_})
            ok = False

        ElseIf hasRecord AndAlso Not hasMonSystem Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0185", _
                        String.Format("A Breeze OIL({0}).MDPSTART record is defined, but the monitoring plan does not indicate that oil flow is used; record will be ignored.", fuelCode), _
                        New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()

        ElseIf hasRecord AndAlso hasMonSystem Then
            ' The only step that writes to the unit object: it adds the record's DataSourceDate to
            ' the unit's MDP start dates for this fuel.
            usp.MDPStartDates_().Fuel(fuelCode, True).Add(record.DataSourceDate)

        End If

        'BDI-0186
        record = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_AEParamStatus, fuelCode)
        hasRecord = (record IsNot Nothing)
        ' Depends only on isAEUsedForNOxRate and not on hasMonSystem. A plan that uses it for NOx
        ' rate therefore requires AEPARAMSTATUS even when no oil flow is indicated.
        If hasRecord AndAlso Not isAEUsedForNOxRate Then
            RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0186", _
                          String.Format("A Breeze OIL({0}).AEPARAMSTATUS record is defined, but the monitoring plan does not indicate that Appendix E is used; record will be ignored", fuelCode), _
                          New String() {"ItemName=" & record.ItemName})
            record.SetParameterToUnknown()
        ElseIf (Not hasRecord) Then
            If isAEUsedForNOxRate Then
                RaiseMessage(SeverityLevel.Error_NoEmissions, "BDI-0187", _
                             String.Format("The monitor plan indicates that oil flow is monitored, but Breeze OIL({0}).AEPARAMSTATUS record is missing.", fuelCode), _
                                           New String() {"ORIS=" & mp.ORISCode_, _
                                                           "Unit ID=" & usp.ID_})
                ok = False
            End If
        End If

        ' True here means no block set ok to False, although surplus records may still have been
        ' reported and changed to unknown.
        Return ok
    End Function

End Class
End Namespace
