' Adds monitored H2O values to the hourly operating records already built for the quarter.
' CreateRecords passes each unit/stack/pipe to CreateRecords_OneUSP, which loads the moisture DPAs
' through the DataPrep moisture key-and-DPA holder at the record prep step. For each hour the
' holder accepts, it finds the matching record and appends one monitor hourly value when a
' moisture method is in effect for that hour.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.Common
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.EmissionsMain.UtilityFuncs
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Imports Lantarel.Breeze.General.MODCFunctions
Imports System.Reflection


Namespace Lantarel.Breeze.EmissionsMain.RecordPrep

  Public Class MHVMoisture

#Region "Constructors"

    Private Sub New()
    End Sub


#End Region


    Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, _
                                         ByVal firstDateInQuarter As DateTime, _
                                         ByVal reportHourlyData As DPADictionary, _
                                         ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) _
            As Boolean

      Dim success As Boolean = True

      Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      '' Loop over all unit/stack/pipes.
      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

        ' And keeps processing the remaining unit/stack/pipes after a failure; the overall result
        ' is true only if all of them succeed.
        success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords)

      Next

      Return success

    End Function

    Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan, _
                                                 ByVal usp As IUnitStackPipe, _
                                                 ByVal firstDateInQuarter As Date, _
                                                 ByVal reportHourlyData As DPADictionary, _
                                                 ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) _
            As Boolean

      Dim success As Boolean = True

      Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim kad As New DataPrep.Moisture.ReportKeysAndDPAs

      ' Returns false if any data is missing.
      success = success And kad.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step4_RecordPrep)

      If (kad.dpaUnitTime Is Nothing) OrElse (kad.dpaUnitTime.IsAnyValueNonZero = False) Then
        ' At least one hour with non-zero unit time must exist; else no monitoring - do not report.
        Return success
      End If

      For indx As Integer = 0 To kad.dpaUnitTime.Count - 1

        Dim dtHour As DateTime = kad.dpaUnitTime.TimestampForIndex(indx)

        ' Only hours that the holder's default indexer accepts go on to the record lookup.
        If kad(indx) = True Then

          Dim rec As XmlEmissions.HourlyOperatingData = General.FindHODRecord(usp.ID_, dtHour, indx, hodRecords)
          ' If the hourly record for this unit/stack/pipe and hour cannot be found, the method
          ' notes a failure and skips only this hour.
          If rec Is Nothing Then
            success = False
            Continue For
          End If


          ' Need to have appropriate method defined.
          Dim moistureMethodDefined As Boolean
          ' The method is checked per hour, so a moisture method that starts or ends within the
          ' quarter yields values only for its own hours.
          moistureMethodDefined = usp.IsMonMethodDefined_(MonMethodCategory.Moisture, dtHour)

          Dim found As Boolean = False
          If moistureMethodDefined Then
            found = True
          End If


          If found Then

            ' Set MODC and Component based on MODC.

            Dim modc As MODCEnum = CType(CInt(kad.dpaMODC.GetValue_Decimal(indx).ValueOrZero), MODCEnum)

            ' The MODC comes from the stored decimal: null becomes 0 and CInt rounds, so a stored
            ' 1.0 becomes the enum member with integer value 1.
            Dim mhv As New XmlEmissions.MonitorHourlyValueData

            mhv.ParameterCode = MonitorHourlyParameterCodeType.H2O
            mhv.MODCCode = modc
            mhv.ComponentID = CStr(kad.dpaCID.GetValue(indx))
            mhv.MonitoringSystemID = CStr(kad.dpaMID.GetValue(indx))

            ' All fields are copied for the hour as stored, with no check of the MODC value;
            ' component, system, adjusted value and PMA are read at the same index.
            mhv.AdjustedHourlyValue_ = kad.dpaValue.GetValue_Decimal(indx)

            ' Get the PMA value.
            mhv.PercentAvailable_ = kad.dpaPMA.GetValue_Decimal(indx)

            ' The value is attached to the existing record, so that record's list grows by one H2O
            ' entry for this hour.
            rec.MonitorHourlyValueData.Add(mhv)

          End If

        End If

      Next

      Return success

    End Function

  End Class

End Namespace
