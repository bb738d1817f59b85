' Builds SO2 concentration monitor hourly value records, one for each qualifying operating hour of
' each unit/stack/pipe, and adds them to hourly operating records that already exist.
' CreateRecords combines the per-unit results with a non-short-circuiting And, so every unit is
' processed. For each unit, DataPrep.SO2Conc.ReportKeysAndDPAs loads the cached arrays, and the
' hourly loop uses positions in the op-time array as the shared hour index.
Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
Public Class MHVSO2Conc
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
         returnGood = returnGood And CreateRecords_OneUSP(mp, u, firstDateInQuarter, reportHourlyData, hodRecords)
      Next
      Return returnGood
   End Function 'CreateRecords
#End Region '" Create HodRecords Function "

#Region " Create Records for One USP Function "
   Private Shared Function CreateRecords_OneUSP(ByVal mp As Breeze.XmlMonPlan.MonitoringPlan, _
                                              ByVal usp As Breeze.XmlMonPlan.IUnitStackPipe, _
                                              ByVal firstDateInQuarter As DateTime, _
                                              ByVal reportHourlyData As Common.General.DPADictionary, _
                                              ByVal hodRecords As IList(Of Breeze.XmlEmissions.HourlyOperatingData)) As Boolean
      Dim returnGood As Boolean
      returnGood = True
      Dim lastDateInQuarter As DateTime
      lastDateInQuarter = Common.General.CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim keysAndDPAs As New DataPrep.SO2Conc.ReportKeysAndDPAs
      ' A False result from Setup is kept but does not stop record creation. Setup must run before
      ' any array is read.
      returnGood = returnGood And keysAndDPAs.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step4_RecordPrep)
      If (keysAndDPAs.dpaUnitTime Is Nothing) OrElse (keysAndDPAs.dpaUnitTime.IsAnyValueNonZero = False) Then
         Return returnGood ' This unit/stack/pipe was not active during this quarter.
      End If

      Dim iEnd As Integer
      iEnd = keysAndDPAs.dpaUnitTime.Count - 1
      Dim i As Integer
      For i = 0 To iEnd
         Dim timestamp As DateTime
         timestamp = keysAndDPAs.dpaUnitTime.TimestampForIndex(i)
         If (keysAndDPAs.IsOpHour(i) = False) Then Continue For ' Only creating records for operating hours.
         Dim hodRecord As Breeze.XmlEmissions.HourlyOperatingData
         ' A missing operating record marks the hour as failed without a message, and the loop
         ' continues.
         hodRecord = FindHODRecord(usp.ID_, timestamp, i, hodRecords)
         If (hodRecord Is Nothing) Then
            returnGood = False
            Continue For
         End If

         Dim isSO2ConcMethodDefined As Boolean
         ' Any one of the three SO2 categories defined at this hour qualifies.
         isSO2ConcMethodDefined = usp.IsMonMethodDefined_(Breeze.XmlMonPlan.MonMethodCategory.SO2Conc, timestamp) OrElse _
                                  usp.IsMonMethodDefined_(Breeze.XmlMonPlan.MonMethodCategory.SO2ConcCEM, timestamp) OrElse _
                                  usp.IsMonMethodDefined_(Breeze.XmlMonPlan.MonMethodCategory.SO2RateF23, timestamp)

         'FOR NON-CAMD so2conc must report on NO data hours

         Dim IsSo2ConcFOR_NOR As Boolean
         IsSo2ConcFOR_NOR = False
         If isSO2ConcMethodDefined Then
            ' A record is made only when a method is defined and UseF23ForHour(i) is False. For
            ' example, SO2RateF23 defined with UseF23ForHour True gives no record, while
            ' SO2ConcCEM defined with UseF23ForHour False gives one.
            IsSo2ConcFOR_NOR = Not keysAndDPAs.UseF23ForHour(i)
         End If

         ' skip producing the record for the hour if the application is not CAMD
         ' and the hour is one where F23 comes into play -- because the record
         ' would be for NOR conditions
         If IsSo2ConcFOR_NOR Then

            Dim modc As Breeze.General.MODCFunctions.MODCEnum
            Dim tdModc As Common.General.TermiteDecimal
            tdModc = keysAndDPAs.dpaMODC.GetValue_Decimal(i)
            ' A missing MODC becomes 0, and the rounded integer is cast to the enum without any
            ' range check.
            modc = CType(Convert.ToInt32(tdModc.ValueOrZero), Breeze.General.MODCFunctions.MODCEnum)

            Dim mhv As Breeze.XmlEmissions.MonitorHourlyValueData 'SO2Conc

            ' Create a MonitorHourlyValueData record.
            mhv = New Breeze.XmlEmissions.MonitorHourlyValueData() ' ::SO2C MHV::
            mhv.ParameterCode = Breeze.XmlEmissions.MonitorHourlyParameterCodeType.SO2
            mhv.MODCCode = modc
            ' The unadjusted value is written only for available MODCs. The component ID, system
            ' ID, adjusted value and percent available are read every hour without Nothing checks,
            ' so Setup must have loaded all of those arrays.
            If (Breeze.General.MODCFunctions.IsMODCAvailable(modc) = True) Then
               mhv.UnadjustedHourlyValue_ = keysAndDPAs.dpaValue.GetValue_Decimal(i)
            End If

            mhv.ComponentID = CType(keysAndDPAs.dpaCID.GetValue(i), String)
            mhv.MonitoringSystemID = CType(keysAndDPAs.dpaMID.GetValue(i), String)
            mhv.AdjustedHourlyValue_ = keysAndDPAs.dpaValueAdj.GetValue_Decimal(i)
            mhv.PercentAvailable_ = keysAndDPAs.dpaPMA.GetValue_Decimal(i)

            hodRecord.MonitorHourlyValueData.Add(mhv)
         End If
      Next

      Return returnGood
   End Function 'CreateRecords_OneUSP
#End Region '" Create Records for One USP Function "
End Class ' MHVSO2Conc
End Namespace
