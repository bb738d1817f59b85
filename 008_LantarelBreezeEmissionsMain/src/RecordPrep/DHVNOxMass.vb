' Adds a derived NOx mass rate value to hourly operating records that already exist for the
' quarter. CreateRecords passes each unit/stack/pipe in the monitoring plan to
' CreateRecords_OneUSP. That method loads the NOx mass DPAs through the DataPrep key-and-DPA
' holder, finds the matching hourly record for each qualifying hour and appends one derived value
' to it. The hourly operating records must be built first, because nothing here creates them.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.EmissionsMain.DataPrep

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep

  Public Class DHVNOxMass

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

      ' Loop over all unit/stack/pipes.
      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
        ' And is used rather than AndAlso, so every unit/stack/pipe is processed even after an
        ' earlier one fails; the result is true only if all of them succeed.
        success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords)

      Next

      Return success

    End Function


    Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan, _
                                                 ByVal usp As IUnitStackPipe, _
                                                 ByVal firstDateInQuarter As DateTime, _
                                                 ByVal reportHourlyData As DPADictionary, _
                                                 ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) _
           As Boolean

      Dim success As Boolean = True

      Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      Dim kad As New DataPrep.NOxMass.ReportKeysAndDPAs


      ' Returns false if any data is missing.
      success = success And kad.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step2_RecordPrep)

      ' An absent unit time DPA, or one whose values are all zero, ends this unit/stack/pipe with
      ' no values added.
      If (kad.dpaUnitTime Is Nothing) OrElse (kad.dpaUnitTime.IsAnyValueNonZero = False) Then
        ' At least one hour with non-zero unit time must exist; else no monitoring - do not report.
        Return success
      End If

      ' Loop over the DPA data and create HODV records.
      For indx As Integer = 0 To kad.dpaUnitTime.Count - 1

        Dim dtHour As DateTime = kad.dpaUnitTime.TimestampForIndex(indx)

        ' Only hours that the holder's default indexer accepts are considered.
        If kad(indx) = True Then

          Dim rec As XmlEmissions.HourlyOperatingData = General.FindHODRecord(usp.ID_, dtHour, indx, hodRecords)
          ' If no hourly record matches this unit/stack/pipe and hour, the method notes a failure
          ' and skips the hour; later hours are still handled.
          If rec Is Nothing Then
            success = False
            Continue For
          End If


          Dim noxMassRateMethodDefined As Boolean

          ' The method is checked per hour, so one that starts or ends within the quarter covers
          ' only its own hours.
          noxMassRateMethodDefined = usp.IsMonMethodDefined_(MonMethodCategory.NOxMassRate, dtHour)
          If noxMassRateMethodDefined Then

            ' No MODC is set on this derived value; only the parameter code, formula ID and
            ' adjusted rate are filled.
            Dim dhv As DerivedHourlyValueData = New DerivedHourlyValueData
            dhv.ParameterCode = DerivedHourlyParameterCodeType.NOX
            dhv.FormulaID_ = CStr(kad.dpaNOxMassRateFormulaID.GetValue(indx))
            dhv.AdjustedHourlyValue_ = kad.dpaNOxMassRate.GetValue_Decimal(indx)
            rec.DerivedHourlyValueData.Add(dhv)

          End If

        End If

      Next

      Return success

    End Function


  End Class

End Namespace
