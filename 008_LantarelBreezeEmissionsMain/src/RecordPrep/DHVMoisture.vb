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

  Public Class DHVMoisture

#Region "Constructors"

    Private Sub New()
    End Sub


#End Region


    ''' <summary>
    ''' Adds one H2O derived hourly value per selected hour where a moisture formula or percent
    ''' monitor availability method applies.
    ''' </summary>
    Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, _
                                         ByVal firstDateInQuarter As DateTime, _
                                         ByVal reportHourlyData As DPADictionary, _
                                         ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) _
          As Boolean


      Dim success As Boolean = True

      Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      ' Loop over all unit/stack/pipes.
      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

        success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords)

      Next

      Return success

    End Function

    ' hodRecords are passed because the new values are attached to the
    ' existing record for the same hour.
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

      ' A failed Setup still lets the loop run. With no non-zero unit time, nothing is added.
      If (kad.dpaUnitTime Is Nothing) OrElse (kad.dpaUnitTime.IsAnyValueNonZero = False) Then
        ' At least one hour with non-zero unit time must exist; else no monitoring - do not report.
        Return success
      End If

      ' Loop over the DPA data and create HODV records.
      For indx As Integer = 0 To kad.dpaUnitTime.Count - 1

        Dim dtHour As DateTime = kad.dpaUnitTime.TimestampForIndex(indx)

        If kad(indx) = True Then

          ' The hourly operating record must already exist. A missing one fails the result, and
          ' the loop moves on to the next hour.
          Dim rec As XmlEmissions.HourlyOperatingData = General.FindHODRecord(usp.ID_, dtHour, indx, hodRecords)
          If rec Is Nothing Then
            success = False
            Continue For
          End If


          Dim formulaMethodDefined As Boolean
          Dim pmaMethodDefined As Boolean

          ' Only interesting if a method is defined.
          formulaMethodDefined = usp.IsMonMethodDefined_(MonMethodCategory.MoistureFormula, dtHour)
          pmaMethodDefined = usp.IsMonMethodDefined_(MonMethodCategory.PercentMonitorAvailability, dtHour)
          ' The PMA path also requires a moisture value for this hour. Without one, only the
          ' formula method can produce a record.
          pmaMethodDefined = pmaMethodDefined AndAlso (kad.dpaValue IsNot Nothing) AndAlso (kad.dpaValue.GetValue_Decimal(indx).HasValue = True)

          Dim found As Boolean = False
          If formulaMethodDefined OrElse pmaMethodDefined Then
            found = True
          End If


          If found Then

            ' Set MODC and Formula based on MODC. 

            ' For the CEM-13b method, report MODC 40.
            Dim modc As MODCEnum = MODCEnum.WithdrawnInvalid_99
            ' The MODC 99 default is always overwritten. The PMA path reports 40; otherwise the
            ' reported MODC is used, with missing reading as zero.
            If pmaMethodDefined Then
              modc = MODCEnum.WateronDryBasisCEM_40
            Else
              modc = CType(CInt(kad.dpaMODC.GetValue_Decimal(indx).ValueOrZero), MODCEnum)
            End If

            Dim dhv As New DerivedHourlyValueData
            dhv.ParameterCode = DerivedHourlyParameterCodeType.H2O
            dhv.MODCCode = modc

            ' When both methods are defined, the record gets MODC 40 and also the formula ID and
            ' MID.
            If formulaMethodDefined Then
              ' Formula ID should be blank only (but not NULL) when missing. For CEM-13b, payload statuses for
              ' formula ID and MID are 'NA'.
              If kad.dpaFormulaID.GetValue(indx) IsNot Nothing Then
                dhv.FormulaID_ = kad.dpaFormulaID.GetValue(indx).ToString()
              Else
                dhv.FormulaID_ = ""
              End If

              dhv.MonitoringSystemID = CStr(kad.dpaMID.GetValue(indx))
            End If

            ' Get the PMA value.
            If Not pmaMethodDefined Then
              ' Percent available is reported only outside the PMA path.
              dhv.PercentAvailable_ = kad.dpaPMA.GetValue_Decimal(indx)
            End If

            ' The value is set under either method.
            dhv.AdjustedHourlyValue_ = kad.dpaValue.GetValue_Decimal(indx)

            rec.DerivedHourlyValueData.Add(dhv)

          End If

        End If

      Next

      Return success

    End Function

  End Class

End Namespace
