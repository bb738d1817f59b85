Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.DataImport
    Partial Public Class BreezeHourlyConfigLoader

#Region "Check Hourly Data Source Records - PM"

        ''' <summary>
        ''' Checks all Breeze Hourly Parameter Data Source records for CEM PM systems to ensure that they appear 
        ''' to contain the correct and sufficient data. Issues messages for any problems found.
        ''' </summary>
        ''' <returns>Boolean.  True if all of the records appear to be complete and have the correct data.</returns>
        ''' <remarks>IMPORTANT:  the caller should clear all CheckMessages before calling this routine.</remarks>
        Private Shared Function CheckRecords_PM_OneUSP(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, _
                                                       ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime, ByVal usp As IUnitStackPipe, ByVal isPMMonitoredWithCEM As Boolean) _
                                                       As Boolean

            ' Whether PM records are needed comes entirely from the caller's isPMMonitoredWithCEM
            ' flag, not from the monitoring plan lookups used by the other checks.
            Dim result As Boolean = True
            Dim found As Boolean = False
            Dim rec As BreezeHourlyConfigRecord = Nothing

            'PM VMC:
            Dim pmNeeded As Boolean = isPMMonitoredWithCEM
            ' Records are keyed by ORIS code, unit/stack ID and parameter. A Nothing result from
            ' ItemOrNothing is the only test for absence.
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.PMmgscm_VMC)
            found = rec IsNot Nothing
            If Not found And pmNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0513", _
                    "The monitor plan indicates that PM is monitored, but Breeze PMMGSCM.VMC record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                ' Only a missing required record sets the result to False. An extra record is
                ' warned about and ignored but leaves the result True.
                result = False

            ElseIf found And Not pmNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0514", _
                    "A Breeze PMMGSCM.VMC record is defined, but the monitoring plan does not indicate the PM is monitored;  record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                ' Marks the record's parameter unknown rather than taking it out of the
                ' dictionary; this is what the message's "record will be ignored" refers to.
                rec.SetParameterToUnknown()
            End If

            'PM CID:
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.PMmgscm_CID)
            found = rec IsNot Nothing
            If Not found And pmNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0515", _
                    "The monitor plan indicates that PM is monitored, but Breeze PMMGSCM.CID record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not pmNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0516", _
                    "A Breeze PMMGSCM.CID record is defined, but the monitoring plan does not indicate that PM is monitored;  record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'PM MID:
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.PMmgscm_MID)
            found = rec IsNot Nothing
            If Not found And pmNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0517", _
                    "The monitor plan indicates that PM emission rate is monitored, but Breeze PMMGSCM.MID record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not pmNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0518", _
                    "A Breeze PMMGSCM.MID record is defined, but the monitoring plan does not indicate that PM is monitored;  record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'PM MDPStart:
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.PMmgscm_MDPStart)
            found = rec IsNot Nothing
            ' A PM MDPSTART record is never accepted. It is warned about and ignored whether or
            ' not PM is monitored, and it never changes the result.
            If found Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0519", _
                    "PMMGSCM.MDPSTART record is defined but PM does not substitution/availability;  record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            Return result
        End Function

#End Region
#Region "Check Hourly Data Source Records - Stack flow"

        ''' <summary>
        ''' Checks all Breeze Hourly Parameter Data Source records for CEM stack flow systems to ensure that they appear 
        ''' to contain the correct and sufficient data. Issues messages for any problems found.
        ''' </summary>
        ''' <returns>Boolean.  True if all of the records appear to be complete and have the correct data.</returns>
        ''' <remarks>IMPORTANT:  the caller should clear all CheckMessages before calling this routine.</remarks>
        Private Shared Function CheckRecords_Flow(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, _
                                                   ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime) As Boolean

            ' Starts True and goes False only when a needed record, system or component is
            ' missing.
            Dim result As Boolean = True

            For Each usp In mp.UnitsStacksPipes_
                ' Flow records count as needed when IsMonMethodDefined_ reports a Flow method
                ' between firstTStamp and lastTStamp for this unit/stack/pipe.
                Dim flowNeeded As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.Flow, firstTStamp, lastTStamp)
                ' Uses And rather than AndAlso so that every unit/stack/pipe is still checked
                ' after one fails. With AndAlso the later calls would be skipped and their
                ' warnings never raised.
                result = result And CheckRecords_Flow_OneUSP(records, mp, firstTStamp, lastTStamp, usp, flowNeeded)
            Next

            Return result
        End Function

        ''' <summary>
        ''' Checks the Breeze Hourly Parameter Data Source records for one unit/stack/pipe's stack flow systems to ensure that they appear 
        ''' to contain the correct and sufficient data. Issues messages for any problems found.
        ''' </summary>
        ''' <param name="isNeeded">Boolean.  A value of True indicates that records for this method are needed. The caller is 
        ''' responsible for determining if the method had been used or will be used.</param>
        ''' <returns>Boolean.  True if all of the records appear to be complete and have the correct data.</returns>
        ''' <remarks>IMPORTANT:  the caller should clear all CheckMessages before calling this routine.</remarks>
        Private Shared Function CheckRecords_Flow_OneUSP(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan,
                                                         ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime, ByVal usp As IUnitStackPipe,
                                                         ByVal isNeeded As Boolean) _
                                                         As Boolean

            Dim result As Boolean = True

            'Stack flow VMC: 
            Dim found As Boolean = False
            Dim rec As BreezeHourlyConfigRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Flow_VMC)
            found = rec IsNot Nothing
            If Not found And isNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0087", _
                    "The monitor plan indicates that stack flow is monitored, but Breeze FLOW.VMC record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not isNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0088", _
                    "A Breeze FLOW.VMC record is defined, but the monitoring plan does not indicate that stack flow is monitored; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'Stack flow MID: 
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Flow_MID)
            found = rec IsNot Nothing
            If Not found And isNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0089", _
                    "The monitor plan indicates that stack flow is monitored, but Breeze FLOW.MID record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not isNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0090", _
                    "A Breeze FLOW.MID record is defined, but the monitoring plan does not indicate that stack flow is monitored; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'Stack flow CID: 
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Flow_CID)
            found = rec IsNot Nothing
            If Not found And isNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0091", _
                    "The monitor plan indicates that stack flow is monitored, but Breeze FLOW.CID record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not isNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0092", _
                    "A Breeze FLOW.CID record is defined, but the monitoring plan does not indicate that stack flow is monitored; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'Stack flow BIAS: 
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Flow_Bias)
            found = rec IsNot Nothing
            If Not found And isNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0093", _
                    "The monitor plan indicates that stack flow is monitored, but Breeze FLOW.BIAS record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not isNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0094", _
                    "A Breeze FLOW.BIAS record is defined, but the monitoring plan does not indicate that stack flow is monitored; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'Stack flow MDPStart:
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Flow_MDPStart)
            found = rec IsNot Nothing
            If Not found And isNeeded Then
                ' FLOW.MDPSTART is required whenever stack flow is needed, unlike the PM MDPSTART
                ' record, which is always rejected.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0095", _
                                            "The monitor plan indicates that stack flow is monitored, but Breeze FLOW.MDPSTART record is missing.", _
                                            "ORIS=" & mp.ORISCode_, _
                                            "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not isNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0096", _
                                            "A Breeze FLOW.MDPSTART record is defined, but the monitoring plan does not indicate that stack flow is monitored; record will be ignored.", _
                                            "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()

            ElseIf found And isNeeded Then
                ' The start date is recorded only when the record exists and stack flow is needed;
                ' an ignored record adds no date.
                usp.MDPStartDates_.Flow.Add(rec.DataSourceDate)
            End If

            'Check for stack flow monitoring system:
            If isNeeded Then
                ' A system active at the first timestamp, or failing that at the last timestamp,
                ' satisfies the check. Only these two instants are tested, not the hours between
                ' them.
                Dim fs As MonitoringSystemData = usp.FindPrimaryMonSystem_(SystemTypeCodeType.FLOW, firstTStamp)
                If fs Is Nothing Then
                    fs = usp.FindPrimaryMonSystem_(SystemTypeCodeType.FLOW, lastTStamp)
                End If
                If fs Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0097", _
                        "Stack flow is needed, but the monitoring plan does not include a stack flow monitoring system for the unit/stack.", _
                        "ORIS=" & mp.ORISCode_, _
                        "Unit/stack ID=" & usp.ID_)
                    result = False
                End If
            End If

            Return result
        End Function

#End Region
#Region "Check Hourly Data Source Records - CO2"

        ''' <summary>
        ''' Checks all Breeze Hourly Parameter Data Source records for CO2 to ensure that they appear 
        ''' to contain the correct and sufficient data. Issues messages for any problems found.
        ''' </summary>
        ''' <returns>Boolean.  True if all of the records appear to be complete and have the correct data.</returns>
        ''' <remarks>IMPORTANT:  the caller should clear all CheckMessages before calling this routine.</remarks>
        Private Shared Function CheckRecords_CO2(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, _
                                                  ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime) As Boolean

            Dim result As Boolean = True

            For Each usp In mp.UnitsStacksPipes_
                ' Both checks use And, not AndAlso, so the primary bypass check still runs and
                ' raises its warnings even when the main CO2 check has already returned False.
                result = result And CheckRecords_CO2_OneUSP(records, mp, firstTStamp, lastTStamp, usp)
                result = result And CheckRecords_CO2_PB_OneUSP(records, mp, firstTStamp, lastTStamp, usp)
            Next

            Return result
        End Function

        ''' <summary>
        ''' Checks the Breeze Hourly Parameter Data Source records for one unit/stack/pipe's CO2 systems to ensure that they appear 
        ''' to contain the correct and sufficient data. Issues messages for any problems found.
        ''' </summary>
        ''' <returns>Boolean.  True if all of the records appear to be complete and have the correct data.</returns>
        ''' <remarks>IMPORTANT:  the caller should clear all CheckMessages before calling this routine.</remarks>
        Private Shared Function CheckRecords_CO2_OneUSP(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, _
                                                       ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime, ByVal usp As IUnitStackPipe) _
                                                       As Boolean

            Dim result As Boolean = True

            ' Usage is taken over the whole period, and every need flag below is derived from this
            ' one object.
            Dim co2Usage As CO2ConcUsage = usp.GetCO2Usage_(firstTStamp, lastTStamp)
            Dim co2Used As Boolean = co2Usage.IsUsedForCO2Mass OrElse co2Usage.IsUsedForHeatInput OrElse _
                                     co2Usage.IsUsedForNOxRate OrElse co2Usage.IsUsedForSO2Rate
            ' MID is needed for CO2 mass, or for heat input only when CO2 is not also used for NOx
            ' rate. Example: heat input True with NOx rate True gives False; heat input True with
            ' NOx rate False gives True.
            Dim co2MIDNeeded As Boolean = co2Usage.IsUsedForCO2Mass OrElse (Not co2Usage.IsUsedForNOxRate AndAlso co2Usage.IsUsedForHeatInput)
            ' CID is needed for every CO2 use except CO2 mass computed from O2 for the entire
            ' period. Example: CO2 mass only, with IsCO2ConcFromO2ConcEntirePeriod True, gives
            ' co2CIDNeeded False: there is no CO2 analyzer, so no VMC record either.
            Dim co2CIDNeeded As Boolean = (co2Usage.IsUsedForCO2Mass AndAlso Not co2Usage.IsCO2ConcFromO2ConcEntirePeriod) OrElse _
                                          (co2Usage.IsUsedForHeatInput OrElse co2Usage.IsUsedForNOxRate OrElse co2Usage.IsUsedForSO2Rate)
            ' NOx rate alone does not require a CO2 MDPSTART record; CO2 mass, heat input or SO2
            ' rate each do.
            Dim co2MDPStartNeeded As Boolean = co2Usage.IsUsedForCO2Mass OrElse co2Usage.IsUsedForHeatInput OrElse co2Usage.IsUsedForSO2Rate

            'CO2 VMC: 
            Dim found As Boolean = False
            Dim rec As BreezeHourlyConfigRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_VMC)
            found = rec IsNot Nothing
            If Not found And co2CIDNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0098", _
                    "The monitor plan indicates that CO2 is monitored, but Breeze CO2.VMC record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not co2Used Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0099", _
                    "A Breeze CO2.VMC record is defined, but the monitoring plan does not indicate that CO2 is monitored; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'CO2 MID: 
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_MID)
            found = rec IsNot Nothing
            If Not found And co2MIDNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0100", _
                    "The monitor plan indicates that CO2 is monitored, but Breeze CO2.MID record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not co2MIDNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0101", _
                    "A Breeze CO2.MID record is defined, but the monitoring plan does not indicate that CO2 MID is needed; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'CO2 CID: 
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_CID)
            found = rec IsNot Nothing
            If Not found And co2CIDNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0102", _
                    "The monitor plan indicates that CO2 is monitored, but Breeze CO2.CID record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not co2CIDNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0103", _
                    "A Breeze CO2.CID record is defined, but the monitoring plan does not indicate that CO2 is monitored (or monitored directly); record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'CO2 MDPSTART: 
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_MDPStart)
            found = rec IsNot Nothing
            If Not found And co2MDPStartNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0104", _
                    "The monitor plan indicates that CO2 is monitored and used to determine heat input, but Breeze CO2.MDPSTART record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not co2MDPStartNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0105", _
                    "A Breeze CO2.MDPSTART record is defined, but the monitoring plan does not indicate that CO2 is used to determine heat input; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()

            ElseIf found Then
                If co2MDPStartNeeded Then usp.MDPStartDates_.CO2Conc.Add(rec.DataSourceDate)
            End If

            'Check for a CO2 monitoring system:
            If co2MIDNeeded Then
                Dim c As MonitoringSystemData = usp.FindPrimaryMonSystem_(SystemTypeCodeType.CO2, firstTStamp)
                If c Is Nothing Then c = usp.FindPrimaryMonSystem_(SystemTypeCodeType.CO2, lastTStamp)
                If c Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0106", _
                        "CO2 is needed, but the monitoring plan does not include a CO2 monitoring system for the unit/stack.", _
                        "ORIS=" & mp.ORISCode_, _
                        "Unit/stack ID=" & usp.ID_)
                    result = False
                End If
            End If

            'Check for a CO2 component:
            If co2CIDNeeded Then
                ' Falls back to the last timestamp when no CO2 component is found at the first.
                ' The warning lists both timestamps so the period searched can be seen.
                Dim c As ComponentData = usp.FindComponent_(ComponentTypeCodeType.CO2, firstTStamp)
                If c Is Nothing Then c = usp.FindComponent_(ComponentTypeCodeType.CO2, lastTStamp)
                If c Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0107", _
                        "CO2 is needed, but the monitoring plan does not include a CO2 component for the unit/stack.", _
                        "ORIS=" & mp.ORISCode_, _
                        "Unit/stack ID=" & usp.ID_, _
                        "FirstTstamp=" & firstTStamp.ToString, _
                        "LastTstamp=" & lastTStamp.ToString)
                    result = False
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Checks the Breeze Hourly Parameter Data Source records for one unit/stack/pipe's CO2 Primary Bypass systems (i.e. PB_CO2) 
        ''' to ensure that they appear 
        ''' to contain the correct and sufficient data. Issues messages for any problems found.
        ''' </summary>
        ''' <returns>Boolean.  True if all of the records appear to be complete and have the correct data.</returns>
        ''' <remarks>IMPORTANT:  the caller should clear all CheckMessages before calling this routine.</remarks>
        Private Shared Function CheckRecords_CO2_PB_OneUSP(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, _
                                                       ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime, ByVal usp As IUnitStackPipe) _
                                                       As Boolean

            Dim result As Boolean = True

            ' The primary bypass test looks for a NOX system type, not a CO2 one. A system found
            ' at either the first or the last timestamp counts.
            Dim pbSystemDefined As Boolean = (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstTStamp) IsNot Nothing) OrElse _
                                             (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastTStamp) IsNot Nothing)
            Dim co2Usage As CO2ConcUsage = usp.GetCO2Usage_(firstTStamp, lastTStamp)
            ' Both conditions must hold: CO2 used for NOx rate and a primary bypass NOX system
            ' present. With no such system, any CO2_PB record is warned about and ignored even
            ' when CO2 feeds NOx rate.
            Dim pbNeeded As Boolean = co2Usage.IsUsedForNOxRate AndAlso pbSystemDefined

            'CO2_PB VMC: 
            Dim found As Boolean = False
            Dim rec As BreezeHourlyConfigRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_PB_VMC)
            found = rec IsNot Nothing
            If Not found And pbNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0553", _
                    "The monitor plan indicates that NOx emission rate is monitored with a Primary Bypass system using CO2 diluent, but Breeze CO2_PB.VMC record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not pbNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0554", _
                    "A Breeze CO2_PB.VMC record is defined, but the monitoring plan does not indicate that NOx emission rate is monitored with a Primary Bypass system using CO2 diluent; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'CO2_PB CID: 
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_PB_CID)
            found = rec IsNot Nothing
            If Not found And pbNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0555", _
                    "The monitor plan indicates that NOx emission rate is monitored with a Primary Bypass system using CO2 diluent, but Breeze CO2_PB.CID record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not pbNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0556", _
                    "A Breeze CO2_PB.CID record is defined, but the monitoring plan does not indicate that NOx emission rate is monitored with a Primary Bypass system using CO2 diluent; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            Return result
        End Function

#End Region
#Region "Check Hourly Data Source Records - O2"

        ''' <summary>
        ''' Checks all Breeze Hourly Parameter Data Source records for O2 to ensure that they appear 
        ''' to contain the correct and sufficient data. Issues messages for any problems found.
        ''' </summary>
        ''' <returns>Boolean.  True if all of the records appear to be complete and have the correct data.</returns>
        ''' <remarks>IMPORTANT:  the caller should clear all CheckMessages before calling this routine.</remarks>
        Private Shared Function CheckRecords_O2(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, _
                                                ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime) As Boolean

            Dim result As Boolean = True

            For Each usp In mp.UnitsStacksPipes_
                ' Each check is joined with And rather than AndAlso so that all five run for every
                ' unit/stack/pipe and all warnings are raised. The result is False if any one of
                ' them returns False.
                result = result And CheckRecords_O2_OneUSP(records, mp, firstTStamp, lastTStamp, usp)
                result = result And CheckRecords_O2Dry_OneUSP(records, mp, firstTStamp, lastTStamp, usp)
                result = result And CheckRecords_O2Dry_PB_OneUSP(records, mp, firstTStamp, lastTStamp, usp)
                result = result And CheckRecords_O2Wet_OneUSP(records, mp, firstTStamp, lastTStamp, usp)
                result = result And CheckRecords_O2Wet_PB_OneUSP(records, mp, firstTStamp, lastTStamp, usp)
            Next

            Return result
        End Function

        ''' <summary>
        ''' Checks the Breeze Hourly Parameter Data Source records for one unit/stack/pipe's O2 systems to ensure that they appear 
        ''' to contain the correct and sufficient data. Issues messages for any problems found.
        ''' </summary>
        ''' <returns>Boolean.  True if all of the records appear to be complete and have the correct data.</returns>
        ''' <remarks>IMPORTANT:  the caller should clear all CheckMessages before calling this routine.</remarks>
        Private Shared Function CheckRecords_O2_OneUSP(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, _
                                                       ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime, ByVal usp As IUnitStackPipe) _
                                                       As Boolean

            Dim result As Boolean = True

            ' Only the O2 MDPSTART record is checked here. It is required exactly when O2 is used
            ' for heat input, and otherwise it is warned about and ignored.
            Dim o2Usage As O2ConcUsage = usp.GetO2Usage_(firstTStamp, lastTStamp)

            'O2 MDPSTART: 
            Dim found As Boolean = False
            Dim rec As BreezeHourlyConfigRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2_MDPStart)
            found = rec IsNot Nothing
            If Not found And o2Usage.IsUsedForHeatInput Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0108", _
                    "The monitor plan indicates that O2 is monitored and used to determine heat input, but Breeze O2.MDPSTART record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not o2Usage.IsUsedForHeatInput Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0109", _
                    "A Breeze O2.MDPSTART record is defined, but the monitoring plan does not indicate that O2 is used to determine heat input; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()

            ElseIf found AndAlso o2Usage.IsUsedForHeatInput Then
                ' The date is added only for a found record while O2 is used for heat input; a
                ' record ignored above adds nothing.
                usp.MDPStartDates_.O2Conc.Add(rec.DataSourceDate)
            End If

            Return result
        End Function
        ''' <summary>
        ''' Checks one unit/stack/pipe's dry O2 records (VMC, CID, MID) against O2 usage over the
        ''' period, then checks for a diluent system or an O2 component. Returns False if a needed
        ''' record, system or component is missing; unneeded records are warned about and ignored
        ''' without affecting the result.
        ''' </summary>
        Private Shared Function CheckRecords_O2Dry_OneUSP(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, _
                                                          ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime, ByVal usp As IUnitStackPipe) _
                                                           As Boolean
            Dim result As Boolean = True

            Dim o2Usage As O2ConcUsage = usp.GetO2Usage_(firstTStamp, lastTStamp)
            ' Moisture use counts toward needing the O2DRY VMC and CID records even though it is
            ' not one of the O2Dry flags.
            Dim o2DryUsed As Boolean = o2Usage.IsO2DryUsedForNOxRate OrElse o2Usage.IsO2DryUsedForCO2Conc OrElse _
                                        o2Usage.IsO2DryUsedForHeatInput OrElse o2Usage.IsO2DryUsedForSO2Rate OrElse _
                                        o2Usage.IsUsedForMoisture
            ' MID is needed only for heat input or CO2 conc. NOx rate, SO2 rate and moisture need
            ' VMC and CID but no MID.
            Dim o2DryMidNeeded As Boolean = o2Usage.IsO2DryUsedForHeatInput OrElse o2Usage.IsO2DryUsedForCO2Conc

            'O2DRY VMC: 
            Dim found As Boolean = False
            Dim rec As BreezeHourlyConfigRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_VMC)
            found = rec IsNot Nothing
            If Not found And o2DryUsed Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0110", _
                    "The monitor plan indicates that dry O2 is monitored, but Breeze O2DRY.VMC record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not o2DryUsed Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0111", _
                    "A Breeze O2DRY.VMC record is defined, but the monitoring plan does not indicate that dry O2 is monitored; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'O2DRY CID: 
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_CID)
            found = rec IsNot Nothing
            If Not found And o2DryUsed Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0112", _
                    "The monitor plan indicates that dry O2 is monitored, but Breeze O2DRY.CID record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not o2DryUsed Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0113", _
                    "A Breeze O2DRY.CID record is defined, but the monitoring plan does not indicate that dry O2 is monitored; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'O2DRY MID: 
            rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_MID)
            found = rec IsNot Nothing
            If Not found And o2DryMidNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0114", _
                    "The monitor plan indicates that dry O2 is monitored, but Breeze O2DRY.MID record is missing.", _
                    "ORIS=" & mp.ORISCode_, _
                    "Unit/stack ID=" & usp.ID_)
                result = False

            ElseIf found And Not o2DryMidNeeded Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0115", _
                    "A Breeze O2DRY.MID record is defined, but the monitoring plan does not indicate that dry O2 MID is needed; record will be ignored.", _
                    "ItemName=" & rec.ItemName)
                rec.SetParameterToUnknown()
            End If

            'Check For an O2 DRY monitoring system:
            If o2Usage.IsO2DryUsedForHeatInput AndAlso Not o2Usage.IsO2DryUsedForCO2Conc AndAlso Not o2Usage.IsO2DryUsedForNOxRate AndAlso _
               Not o2Usage.IsO2DryUsedForSO2Rate AndAlso Not o2Usage.IsUsedForMoisture Then
                ' Looks for an O2 system type at the first timestamp, then at the last one if
                ' none is found.
                Dim monSys = usp.FindPrimaryMonSystem_(SystemTypeCodeType.O2, firstTStamp)
                If monSys Is Nothing Then monSys = usp.FindPrimaryMonSystem_(SystemTypeCodeType.O2, lastTStamp)
                If monSys Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0116", _
                        "An O2 monitoring system is needed, but the monitoring plan does not include an O2 monitoring system for the unit/stack.", _
                        "ORIS=" & mp.ORISCode_, _
                        "Unit/stack ID=" & usp.ID_)
                    result = False
                End If
            Else
                'Only NOx:
                If o2Usage.IsO2DryUsedForNOxRate Then
                    ' Components in use are looked up at both ends of the period, and either end
                    ' having one satisfies the check.
                    Dim c1() As ComponentData = usp.FindComponentsInUse_(firstTStamp, ComponentTypeCodeType.O2, True, False, False)
                    Dim c2() As ComponentData = usp.FindComponentsInUse_(lastTStamp, ComponentTypeCodeType.O2, True, False, False)
                    ' Nothing and an empty array both count as no component. The warning is raised
                    ' only when no O2 component is in use at either the first or the last
                    ' timestamp.
                    If (c1 Is Nothing OrElse c1.Length = 0) AndAlso (c2 Is Nothing OrElse c2.Length = 0) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0117", _
                                                   "Dry O2 is needed, but the monitoring plan does not include a dry O2 component for the unit/stack.", _
                                                   "ORIS=" & mp.ORISCode_, _
                                                   "Unit/stack ID=" & usp.ID_)
                        result = False
                    End If
                End If
            End If

            Return result
        End Function
#End Region

    End Class
End Namespace
