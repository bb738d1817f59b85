Option Explicit On
Option Strict On

Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.General.UnitStackPipeIDFunctions
Imports Lantarel.Breeze.XmlMonPlan
Imports CommData = Lantarel.Breeze.XmlEmissions.XmlCommonData
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.DataImport
Partial Public Class BreezeHourlyConfigLoader

#Region "Partial Class Structure"
    ' This file contains consistnecy checking routines that are run after the 
    ' BreeezHourly record are read. This part of the partial class handles
    ' checking for emissions gas, moisture, and O2 records.
#End Region

#Region "Check O2 records"
    ''' <summary>
    ''' Checks the O2DRY_PB.VMC and O2DRY_PB.CID records for one unit/stack. They are required only
    ''' when dry O2 is used for NOx rate and a primary bypass NOx system exists. Otherwise a present
    ''' record is reported and demoted. Only a missing record makes the result False.
    ''' </summary>
    Private Shared Function CheckRecords_O2Dry_PB_OneUSP(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As Date, ByVal lastTStamp As Date, _
         ByVal usp As IUnitStackPipe) As Boolean
        Dim success As Boolean = True

        ' A primary bypass NOx system counts if it is present at the first or the last hour of the
        ' period. Hours in between are not probed.
        Dim isO2DryMonitoredAtPrimaryBypass As Boolean = usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstTStamp) IsNot Nothing OrElse _
            usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastTStamp) IsNot Nothing
        Dim o2Usage As O2ConcUsage = usp.GetO2Usage_(firstTStamp, lastTStamp)
        ' Both conditions must hold. Dry O2 for NOx rate without a bypass system, or a bypass
        ' system without dry O2 use, makes these records unneeded.
        Dim isAtPrimaryBypassUsingDryO2ForUsage As Boolean = _
            o2Usage.IsO2DryUsedForNOxRate AndAlso isO2DryMonitoredAtPrimaryBypass


        Dim rec As BreezeHourlyConfigRecord
        Dim recsExists As Boolean

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3E
        ' ERROR: O2 dry records are needed but missing
        ' Variant on BDI-0557
        ' TITLE: O2 dry records are needed but missing
        ' DETAILS: 
        ' The NOx emission rate is monitored at a 'Primary bypass' monitoring system, which analyzes for O2 (instead
        ' of a 'Primary' system). However, an O2DRY_PB.* records for all applicable standard conditions are not defined. 
        ' REMARKS:
        ' ELEMENT: BreezeHourly
        '      This configuration requires these records: O2DRY_PB.VMC/MID/CID. When a NOx emission rate is monitored at a 
        '      'Primary Bypass' system that uses dry diluent, then O2 dry records MUST be defined.
        ' ATTRIBUTES: UnitID, BreezeItemName
        Dim n1 As String = "BDI-0557"
        ' O2DRY_PB.VMC record is defined but not needed
        Dim n1Extra As String = "BDI-0558"
        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_PB_VMC)
        recsExists = rec IsNot Nothing
        If Not recsExists AndAlso isAtPrimaryBypassUsingDryO2ForUsage Then
            RaiseMessage(SeverityLevel.Error, n1, "The monitor plan indicates that NOx emission rate is monitored with a Primary Bypass system using dry O2 diluent, but Breeze O2DRY_PB.VMC record is missing.",
                "ORIS=" & mp.ORISCode_, _
                        "Unit/stack ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso Not isAtPrimaryBypassUsingDryO2ForUsage Then
            RaiseMessage(SeverityLevel.Error, n1Extra, "A Breeze O2DRY_PB.VMC record is defined, but the monitoring plan does not indicate that NOx emission rate is monitored with a Primary Bypass system using dry O2 diluent; record will be ignored.", _
                         "ItemName=" & rec.ItemName)
            ' The extra record is demoted to an unknown parameter rather than removed. success
            ' stays True because an unneeded record does not fail the check.
            rec.SetParameterToUnknown()
        End If

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3F
        ' ERROR: O2 dry records are needed but missing
        ' Variant on BDI-0559
        ' TITLE: O2 dry records are needed but missing
        ' DETAILS: 
        ' The NOx emission rate is monitored at a 'Primary bypass' monitoring system, which analyzes for O2 (instead
        ' of a 'Primary' system). However, an O2DRY_PB.* records for all applicable standard conditions are not defined. 
        ' REMARKS:
        ' ELEMENT: BreezeHourly
        '      This configuration requires these records: O2DRY_PB.VMC/MID/CID. When a NOx emission rate is monitored at a 
        '      'Primary Bypass' system that uses dry diluent, then O2 dry records MUST be defined.
        ' ATTRIBUTES: UnitID, BreezeItemName
        Dim n2 As String = "BDI-0559"
        ' O2DRY_PB.CID record is defined but not needed
        Dim n2Extra As String = "BDI-0560"
        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Dry_PB_CID)
        recsExists = rec IsNot Nothing
        If Not recsExists AndAlso isAtPrimaryBypassUsingDryO2ForUsage Then
            RaiseMessage(SeverityLevel.Error, n2, "The monitor plan indicates that NOx emission rate is monitored with a Primary Bypass system using dry O2 diluent, but Breeze O2DRY_PB.CID record is missing.", _
                         "ORIS=" & mp.ORISCode_, _
                         "Unit/stack ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso Not isAtPrimaryBypassUsingDryO2ForUsage Then
            RaiseMessage(SeverityLevel.Error, n2Extra, "A Breeze O2DRY_PB.CID record is defined, but the monitoring plan does not indicate that NOx emission rate is monitored with a Primary Bypass system using dry O2 diluent; record will be ignored.", _
                         "ItemName=" & rec.ItemName)
            rec.SetParameterToUnknown()
        End If

        Return success
    End Function


    ''' <summary>
    ''' Checks O2WET.VMC, O2WET.CID and O2WET.MID for one unit/stack. It then checks that the plan
    ''' holds the O2 system or wet O2 component the usage needs.
    ''' </summary>
    Private Shared Function CheckRecords_O2Wet_OneUSP(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As Date, ByVal lastTStamp As Date, _
        ByVal usp As IUnitStackPipe) As Boolean
        Dim success As Boolean = True

        Dim o2Usage As O2ConcUsage = usp.GetO2Usage_(firstTStamp, lastTStamp)

        Dim isEnough As Boolean = False
        Dim isEnoughMid As Boolean = False
        Dim rec As BreezeHourlyConfigRecord
        Dim recsExists As Boolean

        ' VMC and CID are needed for any wet O2 use, but MID only for heat input or CO2
        ' concentration. Example: wet O2 used only for NOx rate requires VMC and CID, and a MID
        ' record is reported and demoted.
        isEnough = o2Usage.IsO2WetUsedForNOxRate OrElse o2Usage.IsO2WetUsedForCO2Conc OrElse _
            o2Usage.IsO2WetUsedForHeatInput OrElse o2Usage.IsO2WetUsedForSO2Rate OrElse _
            o2Usage.IsUsedForMoisture
        isEnoughMid = o2Usage.IsO2WetUsedForHeatInput OrElse o2Usage.IsO2WetUsedForCO2Conc

        ' *** VMC 
        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: NoteSN1
        ' ERROR: O2 moisture records are needed but missing
        ' Variant on PDR200801-0306
        ' TITLE: O2 moisture records are needed but missing
        ' DETAILS: 
        ' The monitoring plan indicates that wet O2 is monitored
        ' using a high-span system, but O2WET.VMC records cannot be found 
        ' in the BreezeHourly file. A set of these records is required.
        ' REMARKS:
        ' ELEMENT: 
        '      This configuration requires these records: O2WET.VMC.
        '      If wet O2 is monitored at any time in a the quarter, then all records are required
        '      for the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note As String = "BDI-0118"

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3N1
        ' ERROR: O2 wet records are present but not needed
        ' Variant on PDR200801-0306 
        ' TITLE: O2 wet records are needed but not present
        ' DETAILS: 
        ' The monitoring plan indicates that O2 isn't monitored as a wet  value, while O2WET.VMC records are found
        ' in the BreezeHourly. These records are not expected in this case
        ' REMAKRS:
        ' ELEMENT:
        '      This configuration requires that no O2WET.VMC records exist. If wet O2 is not monitored at any time 
        '      in a the quarter, these records are not needed during the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note2 As String = "BDI-0119"

        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_VMC)
        recsExists = rec IsNot Nothing
        If Not recsExists AndAlso isEnough Then
            RaiseMessage(SeverityLevel.Error, note, "The monitor plan indicates that wet O2 is monitored, but Breeze O2WET.VMC record is missing.", _
                         "ORIS=" & mp.ORISCode_, _
                          "Unit/stack ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso Not isEnough Then
            RaiseMessage(SeverityLevel.Error, note2, "A Breeze O2WET.VMC record is defined, but the monitoring plan does not indicate that wet O2 is monitored; record will be ignored.", _
                         "ItemName=" & rec.ItemName)
            rec.SetParameterToUnknown()
        End If

        ' *** CID 
        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: NoteSN2
        ' ERROR: O2 moisture records are needed but missing
        ' Variant on PDR200801-0306
        ' TITLE: O2 moisture records are needed but missing
        ' DETAILS: 
        ' The monitoring plan indicates that wet O2 is monitored
        ' using a high-span system, but O2WET.CID records cannot be found 
        ' in the BreezeHourly file. A set of these records is required.
        ' REMARKS:
        ' ELEMENT:
        '      This configuration requires these records: O2WET.CID.
        '      If wet O2 is monitored at any time in a the quarter, then all records are required
        '      for the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note3 As String = "BDI-0120"

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3N2
        ' ERROR: O2 wet records are present but not needed
        ' Variant on PDR200801-0306
        ' TITLE: O2 wet records are needed but not present
        ' DETAILS: 
        ' The monitoring plan indicates that O2 isn't monitored as a wet  value, while O2WET.CID records are found
        ' in the BreezeHourly. These records are not expected in this case
        ' REMAKRS:
        ' ELEMENT:
        '      This configuration requires that no O2WET.CID records exist. If wet O2 is not monitored at any time 
        '      in a the quarter, these records are not needed during the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note4 As String = "BDI-0121"

        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_CID)
        recsExists = rec IsNot Nothing
        If Not recsExists AndAlso isEnough Then
            RaiseMessage(SeverityLevel.Error, note3, "The monitor plan indicates that wet O2 is monitored, but Breeze O2WET.CID record is missing.", _
                         "ORIS=" & mp.ORISCode_, _
                          "Unit/stack ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso isEnough = False Then
            RaiseMessage(SeverityLevel.Error, note4, "A Breeze O2WET.CID record is defined, but the monitoring plan does not indicate that wet O2 is monitored; record will be ignored.", _
                         "ItemName=" & rec.ItemName)
            rec.SetParameterToUnknown()
        End If

        ' *** MID 
        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: NoteSN3
        ' ERROR: O2 moisture records are needed but missing
        ' Variant on PDR200801-0306
        ' TITLE: O2 moisture records are needed but missing
        ' DETAILS: 
        ' The monitoring plan indicates that wet O2 is monitored
        ' using a high-span system, but O2WET.MID records cannot be found 
        ' in the BreezeHourly file. A set of these records is required.

        ' REMARKS:
        ' ELEMENT:
        '      This configuration requires these records: O2WET.MID.
        '      If wet O2 is monitored at any time in a the quarter, then all records are required
        '      for the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note5 As String = "BDI-0122"

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3N3
        ' ERROR: O2 wet records are present but not needed
        ' Variant on PDR200801-0306
        ' TITLE: O2 wet records are needed but not present
        ' DETAILS: 
        ' The monitoring plan indicates that O2 isn't monitored as a wet  value, while O2WET.MID records are found
        ' in the BreezeHourly. These records are not expected in this case
        ' REMAKRS:
        ' ELEMENT:
        '      This configuration requires that no O2WET.MID records exist. If wet O2 is not monitored at any time 
        '      in a the quarter, these records are not needed during the entire quarter. A MID record is only required
        '      if heat input short term emission chart is reported.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note6 As String = "BDI-0123"

        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_MID)
        recsExists = rec IsNot Nothing
        ' MID follows isEnoughMid, not isEnough. A wet O2 use for NOx rate, SO2 rate or moisture
        ' alone does not require it.
        If Not recsExists AndAlso isEnoughMid Then
            RaiseMessage(SeverityLevel.Error, note5, "The monitor plan indicates that wet O2 is monitored, but Breeze O2WET.MID record is missing.", _
                         "ORIS=" & mp.ORISCode_, _
                          "Unit/stack ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso isEnoughMid = False Then
            RaiseMessage(SeverityLevel.Error, note6, "A Breeze O2WET.MID record is defined, but the monitoring plan does not indicate that wet O2 MID is needed; record will be ignored.", _
                         "ItemName=" & rec.ItemName)
            rec.SetParameterToUnknown()
        End If

        ' *** Check for missing O2 systems 
        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3N5
        ' ERROR: O2 monitoring system is missing
        ' TITLE: O2 monitoring system is missing
        ' DETAILS: 
        ' The O2 emission chart is reported, but the monitoring plan does not include an O2 monitoring system.
        ' REMAKRS:
        ' ELEMENT:
        '      This configuration requires that all emission chart monitored parameters exist in the monitoring plan.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note8 As String = "BDI-0124"

        ' When heat input is the only wet O2 use, a primary O2 system is required. Any use for NOx
        ' rate instead requires a wet O2 component. Other mixes, such as CO2 concentration without
        ' NOx rate, get neither check.
        If o2Usage.IsO2WetUsedForHeatInput AndAlso Not _
           o2Usage.IsO2WetUsedForCO2Conc AndAlso Not _
           o2Usage.IsO2WetUsedForNOxRate AndAlso Not _
           o2Usage.IsO2WetUsedForSO2Rate AndAlso Not _
           o2Usage.IsUsedForMoisture Then
            ' Note: call FindPrimaryMonSystem_ for O2 to determine if a measured (not component only)
            '   O2 system for wet basis exists. 
            If usp.FindPrimaryMonSystem_(SystemTypeCodeType.O2, firstTStamp) Is Nothing AndAlso
               usp.FindPrimaryMonSystem_(SystemTypeCodeType.O2, lastTStamp) Is Nothing Then
                ' No primary O2 monitor found
                RaiseMessage(SeverityLevel.Error, note8, "An O2 monitoring system is needed, but the monitoring plan does not include an O2 monitoring system for the unit/stack.", _
                             "ORIS=" & mp.ORISCode_, _
                             "Unit/stack ID=" & usp.ID_)
                success = False
            End If
        ElseIf o2Usage.IsO2WetUsedForNOxRate Then
            ' BdiValidationNote 
            ' GROUP: Configuration file consistency
            ' ID: Note3N6
            ' ERROR: Wet O2 emission concentration chart is needed but missing
            ' TITLE: Wet O2 monitoring system is missing
            ' DETAILS: 
            ' The O2WET.MID is reported, so wet O2 must be monitored, but the monitoring plan does not include a wet O2 monitoring system.
            ' REMARKS:
            ' ELEMENT:
            '      This configuration requires that all emission chart monitored parameters exist in the monitoring plan.
            ' ATTRIBUTES: OrisCode, UnitID
            Dim note9 As String = "BDI-0125"

            Dim lstOfComps As ComponentData() ' This test isn't completely correct, it doesn't account for the
            Dim lstOfComps2 As ComponentData() ' component activation/deactivation dates unless only one system/range exists.
            ' A component found at either end of the period is enough. Nothing and an empty array
            ' both count as none.
            lstOfComps = usp.FindComponentsInUse_(firstTStamp, ComponentTypeCodeType.O2, False, True, False)
            lstOfComps2 = usp.FindComponentsInUse_(lastTStamp, ComponentTypeCodeType.O2, False, True, False)
            If (lstOfComps Is Nothing OrElse lstOfComps.Length = 0) AndAlso _
               (lstOfComps2 Is Nothing OrElse lstOfComps2.Length = 0) Then
                RaiseMessage(SeverityLevel.Error, note9, "Wet O2 is needed, but the monitoring plan does not include a wet O2 component for the unit/stack.", _
                             "ORIS=" & mp.ORISCode_, _
                             "Unit/stack ID=" & usp.ID_)
                success = False
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' Wet counterpart of the dry primary bypass check. O2WET_PB.VMC and O2WET_PB.CID are required
    ''' only when wet O2 is used for NOx rate and a primary bypass NOx system exists at the first or
    ''' last hour. Extras are demoted without failing the check.
    ''' </summary>
    Private Shared Function CheckRecords_O2Wet_PB_OneUSP(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As Date, ByVal lastTStamp As Date, _
            ByVal usp As IUnitStackPipe) As Boolean
        Dim success As Boolean = True

        Dim isO2WetMonitoredAtPrimaryBypass As Boolean = usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstTStamp) IsNot Nothing OrElse _
            usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastTStamp) IsNot Nothing
        Dim o2Usage As O2ConcUsage = usp.GetO2Usage_(firstTStamp, lastTStamp)
        Dim isAtPrimaryBypassUsingWetO2ForUsage As Boolean = _
            o2Usage.IsO2WetUsedForNOxRate AndAlso isO2WetMonitoredAtPrimaryBypass


        Dim rec As BreezeHourlyConfigRecord
        Dim recsExists As Boolean

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3N1E
        ' ERROR: O2 wet records are needed but missing
        ' Variant on BDI-0561
        ' TITLE: O2 wet records are needed but missing
        ' DETAILS: 
        ' The NOx emission rate is monitored at a 'Primary bypass' monitoring system, which analyzes for O2 (instead
        ' of a 'Primary' system). However, an O2WET_PB.* records for all applicable standard conditions are not defined. 
        ' REMARKS:
        ' ELEMENT: BreezeHourly
        '      This configuration requires these records: O2WET_PB.VMC/MID/CID. When a NOx emission rate is monitored at a 
        '      'Primary Bypass' system that uses wet diluent, then O2 wet records MUST be defined.
        ' ATTRIBUTES: UnitID, BreezeItemName
        Dim n1 As String = "BDI-0561"
        ' O2WET_PB.VMC record is defined but not needed
        Dim n1Extra As String = "BDI-0562"
        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_PB_VMC)
        recsExists = rec IsNot Nothing
        If Not recsExists AndAlso isAtPrimaryBypassUsingWetO2ForUsage Then
            RaiseMessage(SeverityLevel.Error, n1, "The monitor plan indicates that NOx emission rate is monitored with a Primary Bypass system using wet O2 diluent, but Breeze O2WET_PB.VMC record is missing.",
                "ORIS=" & mp.ORISCode_, _
                        "Unit/stack ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso Not isAtPrimaryBypassUsingWetO2ForUsage Then
            RaiseMessage(SeverityLevel.Error, n1Extra, "A Breeze O2WET_PB.VMC record is defined, but the monitoring plan does not indicate that NOx emission rate is monitored with a Primary Bypass system using wet O2 diluent; record will be ignored.", _
                         "ItemName=" & rec.ItemName)
            rec.SetParameterToUnknown()
        End If

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3N1F
        ' ERROR: O2 wet records are needed but missing
        ' Variant on BDI-0563
        ' TITLE: O2 wet records are needed but missing
        ' DETAILS: 
        ' The NOx emission rate is monitored at a 'Primary bypass' monitoring system, which analyzes for O2 (instead
        ' of a 'Primary' system). However, an O2WET_PB.* records for all applicable standard conditions are not defined. 
        ' REMARKS:
        ' ELEMENT: BreezeHourly
        '      This configuration requires these records: O2WET_PB.VMC/MID/CID. When a NOx emission rate is monitored at a 
        '      'Primary Bypass' system that uses wet diluent, then O2 wet records MUST be defined.
        ' ATTRIBUTES: UnitID, BreezeItemName
        Dim n2 As String = "BDI-0563"
        ' O2WET_PB.CID record is defined but not needed
        Dim n2Extra As String = "BDI-0564"
        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.O2Wet_PB_CID)
        recsExists = rec IsNot Nothing
        If Not recsExists AndAlso isAtPrimaryBypassUsingWetO2ForUsage Then
            RaiseMessage(SeverityLevel.Error, n2, "The monitor plan indicates that NOx emission rate is monitored with a Primary Bypass system using wet O2 diluent, but Breeze O2WET_PB.CID record is missing.", _
                         "ORIS=" & mp.ORISCode_, _
                         "Unit/stack ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso Not isAtPrimaryBypassUsingWetO2ForUsage Then
            RaiseMessage(SeverityLevel.Error, n2Extra, "A Breeze O2WET_PB.CID record is defined, but the monitoring plan does not indicate that NOx emission rate is monitored with a Primary Bypass system using wet O2 diluent; record will be ignored.", _
                         "ItemName=" & rec.ItemName)
            rec.SetParameterToUnknown()
        End If

        Return success

    End Function
#End Region

#Region "Check M records"
    ''' <summary>
    ''' Runs the moisture record check for every unit, stack and pipe in the plan. Measured moisture
    ''' comes from Est_measuring; calculated moisture comes from Est_O2CO2 or Est_sorbent.
    ''' </summary>
    Private Shared Function CheckRecords_Moisture(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean
        Dim success As Boolean = True

        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
            ' Each method category gives one answer for firstTStamp through lastTStamp. Records
            ' are therefore required, or not, for the whole period.
            Dim isMethodAorBUsedForMoisture As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.Est_measuring, firstTStamp, lastTStamp)
            Dim isMethodCorDUsedForMoisture As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.Est_O2CO2, firstTStamp, lastTStamp) OrElse _
                        usp.IsMonMethodDefined_(MonMethodCategory.Est_sorbent, firstTStamp, lastTStamp)

            ' And, not AndAlso, so every unit/stack is still checked and reports its messages
            ' after an earlier one fails.
            success = success And CheckRecords_Moisture_OneUSP(isMethodAorBUsedForMoisture, isMethodCorDUsedForMoisture, records, mp, firstTStamp, lastTStamp, usp)
        Next

        Return success
    End Function

    ''' <summary>
    ''' Checks the MOISTURE.* records for one unit/stack. VMC, MID and MDPSTART are required when
    ''' moisture is used either way, but CID only when it is measured. A record present without need
    ''' is reported and demoted without failing. Only missing records or a missing moisture system
    ''' make the result False.
    ''' </summary>
    Private Shared Function CheckRecords_Moisture_OneUSP(ByVal isMeasured As Boolean, ByVal isCalculated As Boolean, _
            ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As Date, ByVal lastTStamp As Date, _
            ByVal usp As IUnitStackPipe) As Boolean
        Dim success As Boolean = True

        Dim isUsed As Boolean = isMeasured OrElse isCalculated
        Dim isDirect As Boolean = isMeasured

        Dim rec As BreezeHourlyConfigRecord
        Dim recsExists As Boolean

        ' *** VMC 
        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3O1
        ' ERROR: Moisture records are needed but missing
        ' Variant on PDR200801-0306
        ' TITLE: Moisture records are needed but missing
        ' DETAILS: 
        ' The monitoring plan indicates that moisture is monitored, but MOISTURE.VMC records cannot be found 
        ' in the BreezeHourly file. A set of these records is required for each moisture monitoring system.
        ' REMARKS:
        ' ELEMENT:
        '      This configuration requires these records: MOISTURE.VMC.
        '      If moisture is monitored at any time in a the quarter, then all records are required
        '      for the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note9 As String = "BDI-0126"

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3N7 
        ' ERROR: Moisture records are present but not needed
        ' Variant on PDR200801-0306 
        ' TITLE: Moisture records are extra 
        ' DETAILS: 
        ' The monitoring plan indicates that moisture is not monitored, but MOISTURE.VMC records are found
        ' in the BreezeHourly. These records are not expected in this case
        ' REMAKRS:
        ' ELEMENT:
        '      This configuration requires that no MOISTURE.VMC records exist. If moisture is not monitored at any time 
        '      in a the quarter, these records are not needed during the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note10 As String = "BDI-0127"

        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Moisture_VMC)
        recsExists = rec IsNot Nothing
        If Not recsExists AndAlso isUsed Then
            RaiseMessage(SeverityLevel.Error, note9, "The monitor plan indicates that moisture is monitored, but Breeze MOISTURE.VMC record is missing.", _
                         "ORIS=" & mp.ORISCode_, _
                         "Unit ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso Not isUsed Then
            RaiseMessage(SeverityLevel.Error, note10, "A Breeze MOISTURE.VMC record is defined, but the monitoring plan does not indicate that moisture is monitored; record will be ignored.", _
                         "ItemName=" & rec.ItemName)
            rec.SetParameterToUnknown()
        End If


        ' *** MID 
        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: NoteSB2
        ' ERROR: Moisture records are needed but missing
        ' Variant on PDR200801-0306
        ' TITLE: Moisture records are needed but missing
        ' DETAILS: 
        ' The monitoring plan indicates that moisture is monitored, but MOISTURE.MID records cannot be found 
        ' in the BreezeHourly file. A set of these records is required for each moisture monitoring system.
        ' REMARKS:
        ' ELEMENT: 
        ' Breeze code NOTE: BDI-0128
        '      This configuration requires these records: MOISTURE.MID.
        '      If moisture is monitored at any time in a the quarter, then all records are required
        '      for the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note12 As String = "BDI-0128"

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3N8
        ' ERROR: Moisture records are present but not needed
        ' Variant on PDR200801-0306
        ' TITLE: Moisture records are extra
        ' DETAILS: 
        ' The monitoring plan indicates that moisture is not monitored, but MOISTURE.MID records are found
        ' in the BreezeHourly. These records are not expected in this case
        ' REMAKRS:
        ' ELEMENT:
        '      This configuration requires that no MOISTURE.MID records exist. If moisture is not monitored at any time 
        '      in a the quarter, these records are not needed during the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note13 As String = "BDI-0129"

        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Moisture_MID)
        recsExists = rec IsNot Nothing
        If Not recsExists AndAlso isUsed Then
            RaiseMessage(SeverityLevel.Error, note12, "The monitor plan indicates that moisture is monitored, but Breeze MOISTURE.MID record is missing.", _
                       "ORIS=" & mp.ORISCode_, _
                       "Unit ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso Not isUsed Then
            RaiseMessage(SeverityLevel.Error, note13, "A Breeze MOISTURE.MID record is defined, but the monitoring plan does not indicate that moisture is monitored; record will be ignored.", _
                         "ItemName=" & rec.ItemName)
            rec.SetParameterToUnknown()
        End If


        ' *** CID 
        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3N9
        ' ERROR: Moisture records are needed but missing
        ' Variant on PDR200801-0306 
        ' TITLE: Moisture records are needed but missing
        ' DETAILS: 
        ' The monitoring plan indicates that moisture is monitored directly, but MOISTURE.CID records cannot be found 
        ' in the BreezeHourly file. A set of these records is required for each moisture monitoring system.
        ' REMARKS:
        ' ELEMENT:
        '      This configuration requires these records: MOISTURE.CID.
        '      If moisture is monitored at any time in a the quarter, then all records are required
        '      for the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note14 As String = "BDI-0130"

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note3N1A
        ' ERROR: Moisture records are present but not needed
        ' Variant on PDR200801-0306 
        ' TITLE: Moisture records are extra
        ' DETAILS: 
        ' The monitoring plan indicates that moisture is not monitored, but MOISTURE.CID records are found
        ' in the BreezeHourly. These records are not expected in this case
        ' REMAKRS:
        ' ELEMENT:
        '      This configuration requires that no MOISTURE.CID records exist. If moisture is monitored at any time 
        '      in a the quarter, these records are not needed during the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID 
        Dim note15 As String = "BDI-0131"

        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Moisture_CID)
        recsExists = rec IsNot Nothing
        ' CID follows isDirect, not isUsed. A unit/stack with only a calculated moisture method
        ' needs VMC, MID and MDPSTART, and its CID record is demoted.
        If Not recsExists AndAlso isDirect Then
            RaiseMessage(SeverityLevel.Error, note14, "The monitor plan indicates that moisture is monitored directly, but Breeze MOISTURE.CID record is missing.", _
                         "ORIS=" & mp.ORISCode_, _
                         "Unit ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso Not isDirect Then
            RaiseMessage(SeverityLevel.Error, note15, "A Breeze MOISTURE.CID record is defined, but the monitoring plan does not indicate that moisture is monitored directly; record will be ignored.", _
                         "ItemName=" & rec.ItemName)
            rec.SetParameterToUnknown()
        End If


        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note4A2
        ' ERROR: Moisture records are not as expected
        ' Variant on PDR200801-0306
        ' TITLE: A moisture start date is required
        ' DETAILS: 
        ' The monitoring plan indicates that moisture is monitored, but an MOISTURE.MDPSTART record and
        ' monitoring date for the moisture monitoring system is missing.
        ' REMARKS:
        '      Records are required for the configuration and the monitor date range.
        ' ELEMENT:
        '      This configuration requires a MOISTURE.MDPSTART record. The MOISTURE.MDPSTART record must exist
        '      at least once when a wet gas analyzer is used. The record may be duplicated in monitoring quarters
        '      after the initial start date, but then the start dates must match. If moisture is not monitored at any time 
        '      in a the quarter, these records are not needed during the entire quarter.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note_a2 As String = "BDI-0132"

        ' BdiValidationNote 
        ' GROUP: Configuration file consistency
        ' ID: Note4A2
        ' ERROR: Moisture records are not as expected
        ' Variant on PDR200801-0306
        ' TITLE: Moisture start date records not required (but ignored without warning)
        ' DETAILS: 
        ' The monitoring plan indicates that moisture is not monitored, but a MOISTURE.MDPSTART record
        ' for the moisture monitoring system is found in the Breeze data file.
        ' REMARKS:
        '      Records are required for the configuration and the monitor date range.
        ' ELEMENT:
        '      Breeze MOISTURE.MDPSTART date records require a moisture monitoring system in the monitoring plan.
        ' ATTRIBUTES: OrisCode, UnitID
        Dim note_a3 As String = "BDI-0133"

        rec = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Moisture_MDPStart)
        recsExists = rec IsNot Nothing
        If Not recsExists AndAlso isUsed Then
            RaiseMessage(SeverityLevel.Error, _
              note_a2, "The monitor plan indicates that moisture is monitored, but Breeze MOISTURE.MDPSTART record is missing.", _
              "ORIS=" & mp.ORISCode_, _
              "Unit/stack ID=" & usp.ID_)
            success = False
        ElseIf recsExists AndAlso Not isUsed Then
            RaiseMessage(SeverityLevel.Error, _
             note_a3, "A Breeze MOISTURE.MDPSTART record is defined, but the monitoring plan does not indicate that moisture is monitored; record will be ignored." _
             , "ItemName=" + rec.ItemName)
            rec.SetParameterToUnknown()
        ElseIf recsExists And isUsed Then
            ' The start date is kept only when the record exists and moisture is used, so a
            ' demoted record contributes no date.
            usp.MDPStartDates_.Moisture.Add(rec.DataSourceDate)
        End If

        ' Moisture use also requires a primary moisture system of type H2O, H2OM or
        ' H2OT at the first or last hour. The search stops at the first type found.
        If isUsed Then
            ' Check that a moisture system exists
            Dim isMoisture As Boolean = False
            If (usp.FindPrimaryMonSystem_(SystemTypeCodeType.H2O, firstTStamp) IsNot Nothing OrElse _
                usp.FindPrimaryMonSystem_(SystemTypeCodeType.H2O, lastTStamp) IsNot Nothing) Then
                isMoisture = True
            End If

            If Not isMoisture Then
                If usp.FindPrimaryMonSystem_(SystemTypeCodeType.H2OM, firstTStamp) IsNot Nothing OrElse _
                     usp.FindPrimaryMonSystem_(SystemTypeCodeType.H2OM, lastTStamp) IsNot Nothing Then
                    isMoisture = True
                End If
            End If

            If Not isMoisture Then
                If usp.FindPrimaryMonSystem_(SystemTypeCodeType.H2OT, firstTStamp) IsNot Nothing OrElse _
                     usp.FindPrimaryMonSystem_(SystemTypeCodeType.H2OT, lastTStamp) IsNot Nothing Then
                    isMoisture = True
                End If
            End If

            ' BdiValidationNote 
            ' GROUP: Configuration file consistency
            ' ID: NoteSB3
            ' ERROR: Moisture is needed, but no moisture system is in the plan
            ' TITLE: Monitoring plan is missing a moisture monitoring system
            ' DETAILS:
            ' Moisture is used either for stack flow, HI/HRI, SO2 mass, or SO2 rate calculations 
            ' but the monitoring plan does not include a moisture monitoring system for the unit/stack or common stack.
            ' REMARKS:
            ' ELEMENT: 
            ' Any moisture monitoring system that is used in STACKFLOW, HI, HRI, SO2MASS, SO2RATE, CO2MASS,
            ' CO2RATE, NOXMASS, NOXRATE, GLOAD, SLOAD, must have a valid moisture monitoring system in the monitoring plan.
            Dim note11 As String = "BDI-0134"

            If Not isMoisture Then
                RaiseMessage(SeverityLevel.Error, note11, "Moisture is needed, but the monitoring plan does not include a moisture monitoring system for the unit/stack.", _
                          "ORIS=" & mp.ORISCode_, _
                          "Unit/stack ID=" & usp.ID_)
                success = False
            End If
        End If

        Return success
    End Function
#End Region

#Region "Check Gas"
    ''' <summary>
    ''' Works in two passes. The first walks every GAS record and demotes those whose unit/stack,
    ''' Appendix D fuel flow system or F-21D setup is not in the plan. The second walks every gas
    ''' flow system active in the period, selects its Appendix D SO2 formula and checks its records.
    ''' Every demotion in the first pass also makes the result False.
    ''' </summary>
    Private Shared Function CheckRecords_Gas(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean
        Dim success As Boolean = True

        ' Check that no mystery Gas records exist
        For Each rec As BreezeHourlyConfigRecord In records.Values
            ' Only GAS-group records are checked here; records of other groups are left untouched.
            If rec.ParameterGroup = BreezeHourlyParameterGroupEnum.Gas Then
                Dim usp As IUnitStackPipe = mp.FindUnitStackPipe_(rec.UnitStackPipeID)
                If usp Is Nothing Then
                    ' BdiValidationNote 
                    ' GROUP: Configuration file consistency
                    ' ID: Note3M6
                    ' ERROR: A GAS record is defined with a non-existent fuel flow system
                    ' TITLE: A GAS record is defined with a non-existent fuel flow system
                    ' DETAILS:
                    ' A Breeze GAS({0}).* record is defined for stack/pipe '{1}'. But, no gas fuel flow system was found in the monitoring plan.
                    ' REMARKS:
                    ' ELEMENT: 
                    ' These fuel sampling records are used to define the constants needed 
                    ' for for Appendix D gas fuel calculations.
                    ' Breeze code NOTE: BDI-0135
                    Dim note6 As String = "BDI-0135"
                    RaiseMessage(SeverityLevel.Error, note6, "Can't find unit/pipe.", _
                                "ItemName=" & rec.ItemName)
                    success = False
                    rec.SetParameterToUnknown()

                    ' The record is already demoted and has no unit/stack to test, so the
                    ' remaining checks are skipped.
                    Continue For
                End If

                ' BdiValidationNote 
                ' GROUP: Configuration file consistency
                ' ID: Note3M7
                ' ERROR: A GAS record is defined, but fuel is not used/does not exist in the monitoring plan
                ' TITLE: A GAS record is defined, but fuel is not used/does not exist in the monitoring plan
                ' DETAILS:
                ' A Breeze GAS({0}).* record is defined for stack/pipe '{1}'. But, no Appendix D (I'm using a gas fuel flow system). 
                ' REMARKS:
                ' ELEMENT:
                ' These fuel sampling records are used to define the constants needed 
                ' for for Appendix D gas fuel calculations.
                ' Breeze code NOTE: BDI-0136
                Dim note7 As String = "BDI-0136"
                ' gas fuel, so the systems must be fuel flow systems.
                If usp.IsMonMethodDefined_(MonMethodCategory.Est_gasline, firstTStamp, lastTStamp) OrElse _
                   usp.IsMonMethodDefined_(MonMethodCategory.Est_gasline_Linearity, firstTStamp, lastTStamp) Then
                    ' Appendix D is in use
                    If usp.IsADUsedForFuel_(rec.FuelType, firstTStamp) = False AndAlso _
                        usp.IsADUsedForFuel_(rec.FuelType, lastTStamp) = False Then
                        ' Appendix D IS NOT in use
                        RaiseMessage(SeverityLevel.Error, note7, "Can't find an Appendix D gas fuel flow monitoring system in the monitoring plan.", _
                                    "ItemName=" & rec.ItemName)
                        ' Reached only when a gas-line method is defined for the period and
                        ' Appendix D is not used for this fuel at either the first or last hour.
                        ' Without a gas-line method, the record passes this check.
                        success = False
                        rec.SetParameterToUnknown()
                        Continue For
                    End If
                End If

                ' BdiValidationNote
                ' GROUP: Configuration file consistency
                ' ID: Note3M8
                ' ERROR: A GAS record is defined, but fuel flow isn't used/doesn't exist
                ' TITLE: A GAS record is defined, but fuel flow isn't used/doesn't exist
                ' DETAILS:
                ' A Breeze GAS({0}).* record is defined for stack '{1}'. But, this gas is not used in the monitoring plan's formula F-21b or F-21d. 
                ' REMARKS:
                ' ELEMENT:
                ' These fuel sampling records are used to define the constants needed 
                ' for for Appendix D gas fuel calculations.
                ' Breeze code NOTE: BDI-0329
                ' GROUP: Configuration file consistency
                ' ID: Note3M17
                ' ERROR: A GAS record is defined, but this fuel is not defined in the monitoring plan
                ' TITLE: A GAS record is defined, but this fuel is not defined in the monitoring plan
                ' DETAILS:
                ' A Breeze GAS({0}).* record is defined for stack '{1}'. But, no Appendix D (using Fuel Flow system(s)) 
                ' REMARKS:
                ' ELEMENT: 
                ' Breeze code NOTE: BDI-0330
                If usp.IsMonMethodDefined_(MonMethodCategory.Est_gasline_F21, firstTStamp, lastTStamp) Then
                    Dim note8F2100 As String = "BDI-0329"
                    Dim notef2100 As String = "BDI-0330"
                    ' A unit ID is any ID that is neither a stack ID nor a pipe ID.
                    Dim isUnitID As Boolean = UnitStackPipeIDFunctions.IsStackOrPipeID(usp.ID_) = False
                    Dim isFormulaF21D As Boolean = usp.IsFormulaDefined_(EquationCodeType.F21D, firstTStamp, lastTStamp)
                    ' When an F-21 method is defined, the record must belong to a unit and F-21D
                    ' must be defined for the period. A record on a stack or pipe always fails
                    ' here.
                    If Not (isUnitID AndAlso isFormulaF21D) Then
                        RaiseMessage(SeverityLevel.Error, note8F2100, "Can't find Formula F-21D in the monitoring plan.", _
                                     "ItemName=" & rec.ItemName, _
                                     "UnitID=" & usp.ID_)
                        success = False
                        ' This branch fails and demotes the record without skipping ahead, because
                        ' it is already the last step for the record.
                        rec.SetParameterToUnknown()
                    Else
                        ' The unit's pipes are searched for one that uses Appendix D for this fuel
                        ' at the first or last hour. Pipe IDs with no matching stack/pipe in the
                        ' plan are skipped.
                        Dim pipes As List(Of String) = mp.PipeIDsForUnit_(usp.ID_)
                        Dim gasFuelFlow As Boolean = False
                        For Each p As String In pipes
                            Dim sp As IUnitStackPipe = mp.FindStackPipe_(p)
                            If sp IsNot Nothing Then
                                ' OrElse accumulates, so once True the flag stays True and the
                                ' loop exits at the first match.
                                gasFuelFlow = gasFuelFlow OrElse sp.IsADUsedForFuel_(rec.FuelType, firstTStamp) OrElse sp.IsADUsedForFuel_(rec.FuelType, lastTStamp)
                            End If
                            If gasFuelFlow Then
                                Exit For
                            End If
                        Next
                        If gasFuelFlow = False Then
                            ' Appendix D IS NOT in use
                            RaiseMessage(SeverityLevel.Error, notef2100, "Can't find an Appendix D gas fuel flow monitoring system in the monitoring plan.", _
                                        "ItemName=" & rec.ItemName)
                            success = False
                            rec.SetParameterToUnknown()
                        End If
                    End If

                End If
            End If
        Next

        ' Check for required GAS fields and correct defaults given the monitoring plan configuration 
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
            ' Both flags are computed once per unit/stack and shared by all of its gas flow
            ' systems.
            Dim isADUsedForSO2 As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.Est_AppendixD_SO2, firstTStamp, lastTStamp)
            Dim isAEUsedForNOxRate As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate_AE, firstTStamp, lastTStamp)

            If usp.IsUnit_ Then
                Dim countGasFuelFlow As Integer = mp.PipeIDsForUnit_(usp.ID_, firstTStamp, lastTStamp).Count
            End If

            For Each mss As MonitoringSystemData In usp.MonitoringSystemData
                If mss.IsGasFlowSystem_ Then
                    ' BdiValidationNote 
                    ' GROUP: Configuration file consistency
                    ' ID: Note3M15
                    ' ERROR: Monitoring plan contains gas fuel flow systems,
                    ' TITLE: Monitoring plan contains gas fuel flow systems,
                    ' DETAILS:
                    ' The monitoring plan contains gas fuel flow monitoring system(s) for unit '{0}', 
                    ' but no Breeze GAS({1}).* record(s) is supplied.
                    ' REMARKS:
                    ' ELEMENT: 
                    ' Breeze code NOTE: BDI-0332
                    Dim num1 As String = "BDI-0332"
                    ' BdiValidationNote 
                    ' GROUP: Configuration file consistency
                    ' ID: Note3M16
                    ' Variant on Note3M9
                    ' ERROR: Monitoring plan contains gas fuel flow systems for all units,
                    ' TITLE: Monitoring plan contains gas fuel flow systems for all units,
                    ' DETAILS:
                    ' The monitoring plan contains gas fuel flow monitoring system(s) for all units, 
                    ' but no Breeze GAS({0}).* record(s) is supplied (there MUST be a separate set of records for each gas fuel).
                    ' REMARKS:
                    ' if more than one gas fuel flow monitor measures the same gas type, a separate set
                    ' of records is needed for each fuel flow monitoring system.
                    ' ELEMENT: 
                    ' Breeze code NOTE: BDI-0331
                    Dim num2 As String = "BDI-0331"

                    ' Overlap test with both ends inclusive: the system is checked when it begins
                    ' at or before lastTStamp and ends at or after firstTStamp. Example: a system
                    ' ending at the exact hour of firstTStamp is still checked; one beginning an
                    ' hour after lastTStamp is not.
                    If System.DateTime.Compare(lastTStamp, mss.BeginDateHour_) >= 0 AndAlso System.DateTime.Compare(firstTStamp, mss.EndDateHour_) <= 0 Then
                        ' And, not AndAlso, keeps both checks running after a failure, so all
                        ' messages for the system are raised. The formula flags are set before the
                        ' second check runs.
                        success = success And CheckRecords_Gas_DetermineAppendixDSO2FormulaToUse(records, mp, firstTStamp, lastTStamp, usp, mss, isADUsedForSO2)
                        success = success And CheckRecords_Gas_OneMonSystem(records, mp, firstTStamp, lastTStamp, usp, mss, isAEUsedForNOxRate)
                    End If

                End If
            Next
        Next

        Return success
    End Function


    ''' <summary>
    ''' Chooses the Appendix D SO2 formula for one gas fuel flow system from the GAS records for its
    ''' fuel code, then checks that choice against the plan. D-5 is chosen when an SO2DEFAULTRATE
    ''' record exists, and D-4 when both SULFUR and SULFURSOURCE exist. The flags stay on ms after
    ''' return, and a flag cleared here leaves that system with no formula selected. Returns False
    ''' when any error is raised, and also in the both-formulas warning case.
    ''' </summary>
    Private Shared Function CheckRecords_Gas_DetermineAppendixDSO2FormulaToUse(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal firstTStamp As Date, ByVal lastTStamp As Date, _
         ByVal usp As IUnitStackPipe, ByVal ms As MonitoringSystemData, ByVal isADUsedForSO2 As Boolean) As Boolean
        Dim success As Boolean = True

        ' Both flags are reassigned just below from the records present now, so nothing from an
        ' earlier call survives.
        ms.UseFormulaD4_ = False
        ms.UseFormulaD5_ = False

        ' GAS records are looked up by plant, unit/stack ID, parameter and the system's fuel code.
        ' Two gas flow systems with the same fuel code on one unit/stack therefore read the same
        ' records and get the same flags.
        ms.UseFormulaD5_ = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_SO2DefaultRate, ms.FuelCode_) IsNot Nothing

        Dim isSulfur As Boolean = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_Sulfur, ms.FuelCode_) IsNot Nothing
        Dim isSulfurSource As Boolean = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_SulfurSource, ms.FuelCode_) IsNot Nothing
        ms.UseFormulaD4_ = isSulfur AndAlso isSulfurSource

        ' Exactly one of the pair is present. D-4 was already left False just above, so the lone
        ' record selects nothing. D-5 may still be chosen if SO2DEFAULTRATE exists.
        If isSulfur Xor isSulfurSource Then
            ' BdiValidationNote 
            ' GROUP: Configuration file consistency
            ' ID: Note3M11
            ' ERROR: Breeze GAS record(s) are not as expected for Appendix D SO2 load/mass calculations 
            ' Variant on PDR200801-0304
            ' TITLE: Breeze GAS record(s) are not as expected for Appendix D SO2 load/mass calculations 
            ' DETAILS:
            ' Breeze records defined for GAS({0}).SULFUR or GAS({0}).SULFURSOURCE, but not both. These two
            ' records are required for both Appendix D SO2 calculation methods (formulas D-4 and D-5).
            ' REMARKS:
            ' ELEMENT: 
            ' Breeze code NOTE: BDI-0137
            Dim note_m11 As String = "BDI-0137"
            RaiseMessage(SeverityLevel.Error, note_m11, String.Format("Breeze GAS({0}).SULFUR or GAS({0}).SULFURSOURCE record is missing.", ms.FuelCode_), _
                         "ORIS=" & mp.ORISCode_, _
                         "UnitID=" & usp.ID_, _
                         "FuelType=" & ms.FuelCode_)
            success = False
        End If


        ' isADUsedForSO2 is fixed per unit/stack by the caller, so every gas flow system on that
        ' unit/stack takes the same branch.
        If isADUsedForSO2 Then
            ' Check for missing formula
            Dim formulaD4 As Boolean = usp.IsFormulaDefined_(EquationCodeType.D4, firstTStamp, lastTStamp)
            Dim formulaD5 As Boolean = usp.IsFormulaDefined_(EquationCodeType.D5, firstTStamp, lastTStamp)

            ' Outcomes when Appendix D is used for SO2. Both flags set gives a warning and keeps
            ' both. D-4 alone is cleared if the plan defines D-5 but not D-4. D-5 alone is cleared
            ' if the plan defines D-4 but not D-5. Neither set gives an error. When the plan
            ' defines both formulas or neither, a single chosen flag is kept. Example: SULFUR and
            ' SULFURSOURCE are present and the plan defines D-4 and D-5, so D-4 stays set.
            If (ms.UseFormulaD4_ AndAlso ms.UseFormulaD5_) Then
                ' BdiValidationNote 
                ' GROUP: Configuration file consistency
                ' ID: SN7
                ' Note4Q
                ' ERROR: Breeze GAS record indicates both F-4 and F-5 are used for one SO2 load/mass calculation
                ' Variant on PDR200801-0304 
                ' TITLE: Breeze GAS record indicates both F-4 and F-5 are used
                ' DETAILS:
                ' The datafile's GAS record indicates both formula F-4 and F-5 are use to determine SO2 emissions
                ' REMARKS:
                ' ELEMENT: 
                ' It is highly unusual to have two formulas used concurrently
                ' for SO2 load/mass calculations from Appendix D gas fuel sampling/flow.
                Dim note_14 As String = "BDI-0139"
                ' Although this is raised as a warning at the advanced display level, the result
                ' is still made False and both flags are left set.
                RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Advanced, note_14, String.Format("From the BreezeHourly configuration, it appears that {0} SO2 emissions are being calculated using *both* formula D-4 and D-5. This is very uncommon and may be an error. The two formulas can be used in the same quarter, but for non-overlapping periods of time.", ms.FuelCode_), _
                            "UnitID=" & usp.ID_, _
                            String.Format("BreezeHourly GAS({0}).SO2DEFAULTRATE, GAS({0}).SULFUR, and GAS({0}).SULFURSOURCE records exist. Delete the unnecessary record(s).", ms.FuelCode_))
                            'Breeze code NOTE: BDI-0139
                success = False
            Else
                ' Only one flag can be set here, because the both-set case was handled above.
                If ms.UseFormulaD4_ Then
                    If formulaD5 And Not formulaD4 Then
                        ' BdiValidationNote 
                        ' GROUP: Configuration file consistency
                        ' ID: Note3M12
                        ' ERROR: SULFUR or SULFURSOURCE is not in the monitoring plan.
                        ' Variant on PDR200801-0304
                        ' TITLE: SULFUR or SULFURSOURCE is not in the monitoring plan.
                        ' DETAILS:
                        ' Sulfur and/or Sulfurce are in the BreezeHourly file, but *DEFAULTRATE is not in the
                        ' monitoring plan. All three are required for formula D-4.
                        ' REMARKS:
                        ' ELEMENT:
                        ' Breeze code NOTE: BDI-0140

                        Dim note_m12 As String = "BDI-0140"
                        ' The D-4 calculation methods with default SO2 emission rate is defined. N
                        ' somewhere in the history
                        ' BdiValidationNote 
                        ' GROUP: Configuration file consistency
                        ' ID: Note3M13
                        ' ERROR: *-DEFAULTRATE is not in the monitoring plan.
                        ' Variant on PDR200801-0304
                        ' TITLE: *-DEFAULTRATE is not in the monitoring plan.
                        ' DETAILS:
                        ' Sulfur and/or Sulfurce are in the BreezeHourly file, but *DEFAULTRATE is not in the
                        ' monitoring plan. All three are required for formula D-4.
                        ' REMARKS:
                        ' ELEMENT:
                        ' Breeze code NOTE: BDI-0141
                        Dim note_m13 As String = "BDI-0141"
                        RaiseMessage(SeverityLevel.Error, note_m12, String.Format("The monitoring plan defines formula D-5, but an SO2 default emission rate is not configured for for Breeze. Formula D-5 uses default SO2 emission rate, *not* sulfur content.", ms.FuelCode_), _
                                    "ORIS=" & mp.ORISCode_, _
                                    "UnitID=" & usp.ID_, _
                                    "FuelType=" & ms.FuelCode_)
                        success = False
                        ' D-5 is already False in this branch, so clearing D-4 leaves this system
                        ' with no formula selected.
                        ms.UseFormulaD4_ = False
                    End If

                Else
                    If ms.UseFormulaD5_ Then
                        If formulaD4 And Not formulaD5 Then
                            ' BdiValidationNote 
                            ' GROUP: Configuration file consistency
                            ' ID: Note3M14
                            ' ERROR: SO2DEFAULTRATE is not in the monitoring plan.
                            ' Variant on PDR200801-0304 
                            ' TITLE: SO2DEFAULTRATE is not in the monitoring plan.
                            ' DETAILS:
                            ' SO2DEFAULTRATE is in the BreezeHourly file, but a SO2 default rate is not in the
                            ' monitoring plan. The default rate is not required for formula D-4, but is used by formula D-5.
                            ' REMARKS:
                            ' ELEMENT:
                            ' Breeze code NOTE: BDI-0142
                            Dim note_m14 As String = "BDI-0142"
                            ' The D-5 calculation methods is defined. N somewhere in the history
                            RaiseMessage(SeverityLevel.Error, note_m14, String.Format("The monitoring plan defines formula D-4, but an SO2 default emission rate is configured for for Breeze. Formula D-4 uses sulfur content, *not* an SO2 default emission rate.", ms.FuelCode_), _
                                        "ORIS=" & mp.ORISCode_, _
                                        "UnitID=" & usp.ID_, _
                                        "FuelType=" & ms.FuelCode_)
                            'Breeze code NOTE: BDI-0142
                            ' SO2 default rate configuration is not needed.
                            success = False
                            ' D-4 is already False in this branch, so clearing D-5 leaves this
                            ' system with no formula selected.
                            ms.UseFormulaD5_ = False
                        End If
                    ElseIf Not ms.UseFormulaD4_ And Not ms.UseFormulaD5_ Then
                        ' BdiValidationNote 
                        ' GROUP: Configuration file consistency
                        ' ID: Note3M10
                        ' ERROR: No Appendix D SO2 mass/rate configuration data found, though WebFIRE has it as available
                        ' Variant on PDR200801-0304
                        ' TITLE: No Appendix D SO2 mass/rate configuration data found, though WebFIRE has it as available
                        ' DETAILS:
                        ' The monitoring plan indicates that Appendix D is used to calculate SO2 emissions,
                        ' but no Breeze SO2DEFAULTRATE, SULFUR, or SULFURSOURCE GAS record is found
                        ' for the unit.
                        ' REMARKS:
                        ' ELEMENT:
                        ' Breeze code NOTE: BDI-0144
                        ' One of two input methods (formula D-4 or D5) must be specified for each gas fuel type.
                        ' Breeze code NOTE: BDI-144
                        Dim note_m10 As String = "BDI-0144"
                        ' Reached only when neither flag is set. A lone SULFUR or SULFURSOURCE
                        ' record also ends here, after BDI-0137 was already raised above, so it
                        ' produces two errors.
                        RaiseMessage(SeverityLevel.Error, note_m10, String.Format("The monitor plan indicates that Appendix D is used to calculate {0} SO2 emissions, but Breeze GAS({0}).SO2DEFAULTRATE, GAS({0}).SULFUR, and GAS({0}).SULFURSOURCE records are missing.", ms.FuelCode_), _
                                    "ORIS=" & mp.ORISCode_, _
                                    "UnitID=" & usp.ID_, _
                                    "FuelType=" & ms.FuelCode_)
                        success = False 'Need at least one
                    End If
                End If
            End If 'End config checks for SO2 default/D5 AND SULFUR&SULFURCE/D4

            ' Check for too may of the same important gas sample data
            ' I don't bother checking NHV, density, HV, or carbon coeff because they're just
            ' constants that have no meaning. Couldn't check these things anyway, since the
            ' correct values can vary depending on gas composition.

        Else
            ' BdiValidationNote 
            ' GROUP: Questionable configuration file consistency
            ' ID: NoteSN4
            ' ERROR: Breeze GAS record(s), but neither *-Default or *-Sulfur or Sulfur-Source is in the MP
            ' Variant on PDR200801-0306
            ' TITLE: Ignoring *-Default or *-Sulfur or Sulfur-Source GAS record but this record is present
            ' DETAILS: 
            ' The monitoring plan indicates that appendix d is not used to determine SO2 emissions for a gas
            ' but *-Default or *-Sulfur or Sulfur-Source GAS record is present .
            ' REMARKS:
            ' ELEMENT:
            '      This configuration requires there should not be any *-Default or *-Sulfur or Sulfur-Source GAS record present in breeze data 
            '      in a the quarter and record is repeated for entire quarter.
            ' ATTRIBUTES: OrisCode, UnitID 
            ' Breeze code NOTE: BDI-0138
            Dim note_m14_1 As String = "BDI-0138"
            ' When Appendix D is not used for SO2, any selected formula is an error. Both flags
            ' are cleared, so the sulfur and default-rate records select nothing for this system.
            If ms.UseFormulaD4_ OrElse ms.UseFormulaD5_ Then
                RaiseMessage(SeverityLevel.Error, note_m14_1, "Breeze GAS(*).SO2DEFAULTRATE, GAS(*).SULFUR, and GAS(*).SULFURSOURCE records may not be defined for a unit that doesn't use Appendix D to determine SO2 emissions.", _
                             "ORIS=" & mp.ORISCode_, _
                             "UnitID=" & usp.ID_, _
                             "FuelType=" & ms.FuelCode_)
                success = False
                ms.UseFormulaD4_ = False
                ms.UseFormulaD5_ = False
            End If
        End If


        Return success
    End Function
#End Region

End Class
End Namespace
