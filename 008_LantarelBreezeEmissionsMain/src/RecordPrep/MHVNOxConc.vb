Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Imports Lantarel.Breeze.General.MODCFunctions

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep

  Public Class MHVNOxConc


#Region "Constructors"

    Private Sub New()
    End Sub


#End Region


    ''' <summary>
    ''' Runs two passes per unit/stack/pipe into the same hodRecords: the regular NOx ppm series,
    ''' then the primary bypass series. An hour can therefore get an NOX value from each pass. The
    ''' bypass pass runs even if the first one failed.
    ''' </summary>
    Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, _
                                         ByVal firstDateInQuarter As DateTime, _
                                         ByVal reportHourlyData As DPADictionary, _
                                         ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) _
         As Boolean

      Dim success As Boolean = True

      Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      ' First, create records for the XXX based NOx methods for use in the appropriate 
      ' NOx mass emission records. 
      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
        'Build NOx mass emissions based on XXX NOx method.
        success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords, False)

        'Do the same for the primary bypass. Note that we build the NOx mass emissions based on 
        '   XXX bypass NOx ppm method only if present. 
        RaiseMessage(SeverityLevel.Information, "BEM-1189", String.Format("Checking for {0} Primary Bypass NOx ppm (associated with NOx ppm reporting)...", usp.ID_))
        success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords, True)

      Next

      Return success

    End Function


    Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan, _
                                                 ByVal usp As IUnitStackPipe, _
                                                 ByVal firstDateInQuarter As DateTime, _
                                                 ByVal reportHourlyData As DPADictionary, _
                                                 ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData), _
                                                 ByVal usePBData As Boolean) _
         As Boolean

      Dim success As Boolean = True

      Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      ' Find the existence of a primary bypass rate system.
      Dim hasPrimaryBypassNOxSystem As Boolean = (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOx, firstDateInQuarter) IsNot Nothing OrElse _
                                    usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOx, lastDateInQuarter) IsNot Nothing)



      ' A bypass system is looked for only at the quarter's first and last instants. Without one,
      ' the bypass pass ends here with success, while the regular pass continues.
      If usePBData AndAlso Not hasPrimaryBypassNOxSystem Then
        RaiseMessage(SeverityLevel.Information, "BEM-1190", String.Format("{0} Primary Bypass NOX rate system not defined.", usp.ID_))
        Return success
      End If

      ' Note that we pass bypass data for Step 4 only if we need to report the XXX NOx ppm based values.

      Dim kad As New DataPrep.NOxConc.ReportKeysAndDPAs

      ' Returns false if any data is missing.
      success = success And kad.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step4_RecordPrep, hasPrimaryBypassNOxSystem, usePBData)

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
                    

          Dim NoXPPMMethodDefined As Boolean
          Dim GasRateMethodDefined As Boolean

          NoXPPMMethodDefined = usp.IsMonMethodDefined_(MonMethodCategory.NOxConc, dtHour)
          GasRateMethodDefined = usp.IsMonMethodDefined_(MonMethodCategory.GasRate, dtHour)

          ' A value needs a NOx concentration or gas rate method on this hour.
          Dim found As Boolean = False
          If NoXPPMMethodDefined OrElse GasRateMethodDefined Then
            found = True
          End If

          Dim noxppmMODC As TermiteDecimal
          If found Then
            noxppmMODC = kad.dpaNOxppmMODC.GetValue_Decimal(indx)
            ' With MODC 992 the hour gets no NOX value at all.
            If CInt(noxppmMODC.ValueOrZero) = MODCEnum.DoNotReport_StackNotInUse992 Then ' Test whether the MODC is 992 (which proxies for missing).
              found = False
            End If
          End If


          If found Then

            ' Set MODC and Component based on MODC.
            noxppmMODC = kad.dpaNOxppmMODC.GetValue_Decimal(indx)

            ' A missing MODC reads as zero before the cast.
            Dim modc As MODCEnum = CType(CInt(noxppmMODC.ValueOrZero), MODCEnum)

            Dim mhv As New MonitorHourlyValueData

            mhv.ParameterCode = MonitorHourlyParameterCodeType.NOX
            mhv.MODCCode = modc

            ' When assigning UHV, don't forget that we only report UHVs when an actual number has been 
            '  measured.
            If IsMODCAvailable(CInt(modc)) OrElse modc = MODCEnum.AbsoluteValueMoisture_47 Then
              ' Assign non-missing values.
              mhv.UnadjustedHourlyValue_ = kad.dpaNOxppmValue.GetValue_Decimal(indx)

            End If

            ' Component ID is set under either method. MID, adjusted value and percent available
            ' are set only under the NOx concentration method.
            mhv.ComponentID = CStr(kad.dpaNOxppmCID.GetValue(indx))

            If NoXPPMMethodDefined Then
              mhv.MonitoringSystemID = CStr(kad.dpaNOxppmMID.GetValue(indx))
              mhv.AdjustedHourlyValue_ = kad.dpaNOxppmValueAdj.GetValue_Decimal(indx)

              ' The PMA series may be absent, and the field is then left unset.
              If kad.dpaNOxppmPMA IsNot Nothing Then
                mhv.PercentAvailable_ = kad.dpaNOxppmPMA.GetValue_Decimal(indx)
              End If

            End If

            rec.MonitorHourlyValueData.Add(mhv)

          End If

        End If

      Next

      Return success

    End Function


  End Class

End Namespace
