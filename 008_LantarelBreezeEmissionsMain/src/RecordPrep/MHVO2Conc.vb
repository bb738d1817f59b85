' Builds O2 concentration monitor hourly value records for each unit/stack/pipe and adds them to
' the matching hourly operating records. CreateRecords runs the per-unit builder twice for each
' unit, once for normal data and once for primary bypass data, and both passes may add O2 records
' to the same hour. For each operating hour, O2ConcUsage decides whether a dry and/or wet record
' is needed, and a chain of MODC checks can cancel either one. Each record that survives carries
' its value, system and component IDs, availability and, when moisture is involved, its moisture
' basis.
Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
Public Class MHVO2Conc
#Region " Constructor - Declarations - Properties "
   Private Sub New()
      ' Do nothing.
      ' This is a static class.
   End Sub
#End Region '" Constructor - Declarations - Properties "

#Region " Create HodRecords Function "
   Public Shared Function CreateRecords(ByVal mp As Breeze.XmlMonPlan.MonitoringPlan, _
                                        ByVal firstDateInQuarter As DateTime, _
                                        ByVal reportHourlyData As Common.General.DPADictionary, _
                                        ByVal hodRecords As IList(Of Breeze.XmlEmissions.HourlyOperatingData)) As Boolean
      Dim returnGood As Boolean
      returnGood = True
      Dim lastDateInQuarter As DateTime
      lastDateInQuarter = Common.General.CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim u As Breeze.XmlMonPlan.IUnitStackPipe
      For Each u In mp.UnitsStacksPipes_
         ' The first pass uses normal data, and the second, announced by an INFO message, uses
         ' primary bypass data. Using And means the second pass runs even when the first one
         ' fails.
         returnGood = returnGood And CreateRecords_OneUSP(mp, u, firstDateInQuarter, reportHourlyData, hodRecords, False)
         Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.INFO, _
            "BEM-1176", _
               String.Format("Checking for {0} Primary Bypass NOx ppm (associated with O2 concentration reporting)...", u.ID_))
         returnGood = returnGood And CreateRecords_OneUSP(mp, u, firstDateInQuarter, reportHourlyData, hodRecords, True)
      Next
      Return returnGood
   End Function 'CreateRecords
#End Region '" Create HodRecords Function "

#Region " Create Records for One USP Function "
   Private Shared Function CreateRecords_OneUSP(ByVal mp As Breeze.XmlMonPlan.MonitoringPlan, _
                                              ByVal usp As Breeze.XmlMonPlan.IUnitStackPipe, _
                                              ByVal firstDateInQuarter As DateTime, _
                                              ByVal reportHourlyData As Common.General.DPADictionary, _
                                              ByVal hodRecords As IList(Of Breeze.XmlEmissions.HourlyOperatingData), _
                                              ByVal usePBData As Boolean) As Boolean
      Dim returnGood As Boolean
      returnGood = True
      Dim lastDateInQuarter As DateTime
      lastDateInQuarter = Common.General.CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
      ' The primary bypass NOx system is looked up only at the quarter's first and last
      ' date-times.
      Dim hasPrimaryBypassNOxSystem As Boolean = usp.FindPrimaryBypassMonSystem_(Breeze.XmlMonPlan.SystemTypeCodeType.NOX, firstDateInQuarter) IsNot Nothing OrElse _
                                         usp.FindPrimaryBypassMonSystem_(Breeze.XmlMonPlan.SystemTypeCodeType.NOX, lastDateInQuarter) IsNot Nothing
      ' In the bypass pass, a unit with no such system gets an INFO message and returns True
      ' without adding records.
      If (usePBData = True) AndAlso (hasPrimaryBypassNOxSystem = False) Then
         Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.INFO, _
            "BEM-1192", _
            "Primary Bypass NOX rate system not defined.")
         Return returnGood
      End If
      Dim keysAndDPAs As DataPrep.O2.ReportKeysAndDPAs
      keysAndDPAs = New DataPrep.O2.ReportKeysAndDPAs
      ' usePBData is passed to Setup together with the record-prep step. The hourly code below is
      ' the same for both passes.
      returnGood = returnGood And keysAndDPAs.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step4_RecordPrep, usePBData)
      If (keysAndDPAs.dpaUnitTime Is Nothing) OrElse (keysAndDPAs.dpaUnitTime.IsAnyValueNonZero = False) Then
         Return returnGood ' This unit/stack/pipe was not active during this quarter.
      End If

      Dim iEnd As Integer
      iEnd = keysAndDPAs.dpaUnitTime.Count - 1
      Dim i As Integer
      For i = 0 To iEnd
         Dim timestamp As DateTime
         timestamp = keysAndDPAs.dpaUnitTime.TimestampForIndex(i)
         If (keysAndDPAs.IsOpHour(i) = False) Then Continue For
         Dim hodRecord As Breeze.XmlEmissions.HourlyOperatingData
         hodRecord = FindHODRecord(usp.ID_, timestamp, i, hodRecords)
         If (hodRecord Is Nothing) Then
            returnGood = False
            Continue For
         End If
         ' Usage is rebuilt for each hour because it is evaluated at that timestamp.
         Dim o2ConcUsage As New Breeze.XmlMonPlan.O2ConcUsage(usp, timestamp)
         Dim dryO2 As Boolean = False
         Dim wetO2 As Boolean = False
         ' Use for moisture turns on both the dry and the wet record.
         If (o2ConcUsage.IsO2DryUsedForNOxRate = True) OrElse _
            (o2ConcUsage.IsO2DryUsedForCO2Conc = True) OrElse _
            (o2ConcUsage.IsO2DryUsedForHeatInput = True) OrElse _
            (o2ConcUsage.IsUsedForMoisture = True) OrElse _
            (o2ConcUsage.IsO2DryUsedForSO2Rate = True) Then
            dryO2 = True
         End If
         If (o2ConcUsage.IsO2WetUsedForNOxRate = True) OrElse _
            (o2ConcUsage.IsO2WetUsedForCO2Conc = True) OrElse _
            (o2ConcUsage.IsO2WetUsedForHeatInput = True) OrElse _
            (o2ConcUsage.IsUsedForMoisture = True) OrElse _
            (o2ConcUsage.IsO2WetUsedForSO2Rate = True) Then
            wetO2 = True
         End If
         ' Check for NOx Rate MOD. If value is 23 then we don't use O2Conc record for NOx Rate.
         Dim tdModc As Common.General.TermiteDecimal
         ' The check applies only when dry O2 serves the NOx rate and nothing else. In that case a
         ' NOx rate MODC of MPCMERBypass23 drops the dry record. For example, if dry O2 also feeds
         ' heat input, this check is skipped and the record is kept even with that MODC.
         If ((dryO2 = True) AndAlso (o2ConcUsage.IsO2DryUsedForNOxRate = True) AndAlso _
             (o2ConcUsage.IsO2DryUsedForCO2Conc = False) AndAlso _
             (o2ConcUsage.IsO2DryUsedForHeatInput = False) AndAlso _
             (o2ConcUsage.IsUsedForMoisture = False) AndAlso _
             (o2ConcUsage.IsO2DryUsedForSO2Rate = False)) AndAlso _
             (keysAndDPAs.dpaNOxRateMODC IsNot Nothing) Then
            tdModc = keysAndDPAs.dpaNOxRateMODC.GetValue_Decimal(i)
            If (Convert.ToInt32(tdModc.ValueOrZero) = Breeze.General.MODCFunctions.MODCEnum.MPCMERBypass23) Then
               dryO2 = False
            End If
         End If
         If ((wetO2 = True) AndAlso (o2ConcUsage.IsO2WetUsedForNOxRate = True) AndAlso _
             (o2ConcUsage.IsO2WetUsedForCO2Conc = False) AndAlso _
             (o2ConcUsage.IsO2WetUsedForHeatInput = False) AndAlso _
             (o2ConcUsage.IsUsedForMoisture = False) AndAlso _
             (o2ConcUsage.IsO2WetUsedForSO2Rate = False)) AndAlso _
             (keysAndDPAs.dpaNOxRateMODC IsNot Nothing) Then
            tdModc = keysAndDPAs.dpaNOxRateMODC.GetValue_Decimal(i)
            If (Convert.ToInt32(tdModc.ValueOrZero) = Breeze.General.MODCFunctions.MODCEnum.MPCMERBypass23) Then
               wetO2 = False
            End If
         End If

         ''check for PMB
         If (usePBData = True) And (dryO2 = True) Then
            tdModc = keysAndDPAs.dpaDryMODC.GetValue_Decimal(i)
            If (Convert.ToInt32(tdModc.ValueOrZero) = Breeze.General.MODCFunctions.MODCEnum.DoNotReport_StackNotInUse992) Then
               dryO2 = False
            End If
         End If
         If (usePBData = True) And (wetO2 = True) Then
            tdModc = keysAndDPAs.dpaWetMODC.GetValue_Decimal(i)
            If (Convert.ToInt32(tdModc.ValueOrZero) = Breeze.General.MODCFunctions.MODCEnum.DoNotReport_StackNotInUse992) Then
               wetO2 = False
            End If
         End If

         If (dryO2 = True) Then
            tdModc = keysAndDPAs.dpaDryMODC.GetValue_Decimal(i)
            Dim modc As Breeze.General.MODCFunctions.MODCEnum = CType(Convert.ToInt32(tdModc.ValueOrZero), Breeze.General.MODCFunctions.MODCEnum)

            ' MODCs O2_DRY99 and O2_DRY00 are never reported as records.
            If (modc = Breeze.General.MODCFunctions.MODCEnum.O2_DRY99) OrElse _
               (modc = Breeze.General.MODCFunctions.MODCEnum.O2_DRY00) Then ' ::MODC invalid for reported data::
               dryO2 = False
            End If
            If (dryO2 = True) Then
               ' Create a MonitorHourlyValueData record.
               Dim mhv As New Breeze.XmlEmissions.MonitorHourlyValueData()
               mhv.ParameterCode = Breeze.XmlEmissions.MonitorHourlyParameterCodeType.O2
               mhv.MODCCode = modc
               Dim tdValue As Common.General.TermiteDecimal = keysAndDPAs.dpaDryValue.GetValue_Decimal(i)
               ' The value stays blank when the array has none for this hour or when the MODC is
               ' O2_DRY46, even if a value is stored.
               If (tdValue.HasValue = True) AndAlso (modc <> Breeze.General.MODCFunctions.MODCEnum.O2_DRY46) Then
                  mhv.UnadjustedHourlyValue_ = tdValue.Value
               End If
               ' The system ID and percent available are optional, but the component ID array is
               ' read unconditionally and must exist.
               If (keysAndDPAs.dpaDryMID Is Nothing = False) Then
                  mhv.MonitoringSystemID = CType(keysAndDPAs.dpaDryMID.GetValue(i), String)
               End If
               mhv.ComponentID = CType(keysAndDPAs.dpaDryCID.GetValue(i), String)
               If keysAndDPAs.dpaDryPMA IsNot Nothing Then
                  mhv.PercentAvailable_ = keysAndDPAs.dpaDryPMA.GetValue_Decimal(i)
               End If
               ' The moisture basis is set only when O2 is used for moisture: D on the dry record
               ' here and W on the wet one below.
               If (o2ConcUsage.IsUsedForMoisture = True) Then
                  mhv.MoistureBasis = Breeze.XmlEmissions.MoistureBasisType.D 'This is supposed to be from Moisture basis independent DPA
               End If
               hodRecord.MonitorHourlyValueData.Add(mhv)
            End If
         End If
         If (wetO2 = True) Then
            tdModc = keysAndDPAs.dpaWetMODC.GetValue_Decimal(i)
            Dim modc As Breeze.General.MODCFunctions.MODCEnum = CType(Convert.ToInt32(tdModc.ValueOrZero), Breeze.General.MODCFunctions.MODCEnum)
            ' The wet record mirrors the dry one, using the wet MODC codes O2_WET99, O2_WET00 and
            ' O2_WET46.
            If (modc = Breeze.General.MODCFunctions.MODCEnum.O2_WET99) OrElse _
               (modc = Breeze.General.MODCFunctions.MODCEnum.O2_WET00) Then ' ::MODC invalid for reported data::
               wetO2 = False
            End If
            If (wetO2 = True) Then
               ' Create a MonitorHourlyValueData record.
               Dim mhv As New Breeze.XmlEmissions.MonitorHourlyValueData()
               mhv.ParameterCode = Breeze.XmlEmissions.MonitorHourlyParameterCodeType.O2
               mhv.MODCCode = modc
               Dim tdValue As Common.General.TermiteDecimal = keysAndDPAs.dpaWetValue.GetValue_Decimal(i)
               If (tdValue.HasValue = True) AndAlso (modc <> Breeze.General.MODCFunctions.MODCEnum.O2_WET46) Then
                  mhv.UnadjustedHourlyValue_ = tdValue.Value
               End If
               If (keysAndDPAs.dpaWetMID Is Nothing = False) Then
                  mhv.MonitoringSystemID = CType(keysAndDPAs.dpaWetMID.GetValue(i), String)
               End If
               mhv.ComponentID = CType(keysAndDPAs.dpaWetCID.GetValue(i), String)
               If keysAndDPAs.dpaWetPMA IsNot Nothing Then
                  mhv.PercentAvailable_ = keysAndDPAs.dpaWetPMA.GetValue_Decimal(i)
               End If
               If (o2ConcUsage.IsUsedForMoisture = True) Then
                  mhv.MoistureBasis = Breeze.XmlEmissions.MoistureBasisType.W
               End If
               hodRecord.MonitorHourlyValueData.Add(mhv)
            End If
         End If
      Next

      Return returnGood
   End Function 'CreateRecords_OneUSP
#End Region '" Create Records for One USP Function "
End Class ' MHVO2Conc
End Namespace
