' Adds a CO2_PCT monitor hourly value to the existing hourly operating record of each reported
' hour in which CO2 concentration is measured and used for CO2 mass, heat input, NOx rate or SO2
' rate. Each location goes through CreateRecords_OneUSP twice: first with usePBData False, then
' with True for data tied to a primary bypass NOx system. Both passes load arrays through
' CO2Conc.ReportKeysAndDPAs.Setup with the flag passed on and walk the unit-time array. Both
' append to records already in hodRecords, so a location with such a system can receive values
' from both passes.
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
    Public Class MHVCO2Conc

        Private Sub New()
        End Sub

        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan _
                                         , ByVal firstDateInQuarter As Date _
                                         , ByVal reportHourlyData As DPADictionary _
                                         , ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
            Dim result As Boolean = True

            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ' The ordinary pass runs before the primary bypass pass for each location, and And
                ' runs both whatever the first one returns.
                result = result And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords, False)

                MessageRaising.RaiseMessage(SeverityLevel.Status, "BEM-1188", String.Format("Checking for {0} Primary Bypass NOx ppm (associated with CO2 concentration reporting)...", usp.ID_))
                result = result And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords, True)
            Next

            Return result
        End Function

        Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan _
                                                 , ByVal usp As IUnitStackPipe _
                                                 , ByVal firstDateInQuarter As Date _
                                                 , ByVal reportHourlyData As DPADictionary _
                                                 , ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData) _
                                                 , ByVal usePBData As Boolean) As Boolean
            Dim result As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            ' The system is looked up only at the quarter's first date and at its last date-time,
            ' and finding it at either counts.
            Dim hasPrimaryBypassNOxSystem As Boolean = (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInQuarter) IsNot Nothing OrElse _
                                         usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateInQuarter) IsNot Nothing)

            ' On the primary bypass pass, a location without that system gets a status message and
            ' returns the still-True result.
            If usePBData AndAlso Not hasPrimaryBypassNOxSystem Then
                MessageRaising.RaiseMessage(SeverityLevel.Status, "BEM-1191", "Primary Bypass NOX rate system not defined.")
                Return result
            End If

            Dim rkd As New DataPrep.CO2Conc.ReportKeysAndDPAs
            ' Setup's outcome is ANDed in rather than replacing the running result.
            result = result And rkd.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step4_RecordPrep, usePBData)

            If rkd.dpaUnitTime Is Nothing OrElse Not rkd.dpaUnitTime.IsAnyValueNonZero Then
                Return result
            End If

            For index As Integer = 0 To rkd.dpaUnitTime.Count - 1
                Dim timestamp As Date = rkd.dpaUnitTime.TimestampForIndex(index)
                Dim hod As XmlEmissions.HourlyOperatingData

                If rkd(index) Then
                    ' A missing hourly operating record fails the result, and the loop continues
                    ' with later hours.
                    hod = FindHODRecord(usp.ID_, timestamp, index, hodRecords)
                    If hod Is Nothing Then
                        result = False
                    Else
                        Dim co2Conc As New CO2ConcUsage(usp, timestamp)

                        ' A monitor value is added only when CO2 concentration feeds CO2 mass,
                        ' heat input, NOx rate or SO2 rate at this hour and is not worked out
                        ' from O2 (DHVCO2Conc reports that CO2 as a derived value).
                        Dim addValue As Boolean = (co2Conc.IsUsedForCO2Mass OrElse co2Conc.IsUsedForHeatInput OrElse co2Conc.IsUsedForNOxRate OrElse co2Conc.IsUsedForSO2Rate) AndAlso Not co2Conc.IsCO2ConcFromO2Conc

                        ' On the primary bypass pass, hours whose MODC equals
                        ' DualRangeDescriptionTransition are left out.
                        If usePBData And addValue Then
                            Dim tmpValue As TermiteDecimal
                            tmpValue = rkd.dpaMODC.GetValue_Decimal(index)
                            If Convert.ToInt32(tmpValue.ValueOrZero) = CType(MODCFunctions.MODCEnum.DualRangeDescriptionTransition, UShort) Then
                                addValue = False
                            End If
                        End If

                        If addValue Then

                            ' The system ID and percent available are filled in only when the CO2
                            ' feeds CO2 mass or heat input and the matching array was loaded.
                            ' Hours used only for NOx or SO2 rate carry just the code, MODC, value
                            ' and component.
                            Dim addDerivedValue As Boolean = co2Conc.IsUsedForCO2Mass OrElse co2Conc.IsUsedForHeatInput
                            Dim tmpValue2 As TermiteDecimal = rkd.dpaMODC.GetValue_Decimal(index)
                            Dim modc As MODCFunctions.MODCEnum = Convert.ToInt32(tmpValue2.ValueOrZero)

                            Dim mhv As New MonitorHourlyValueData
                            mhv.ParameterCode = MonitorHourlyParameterCodeType.CO2_PCT
                            mhv.MODCCode = modc
                            Dim tmpValue_Decimal As TermiteDecimal = rkd.dpaValue.GetValue_Decimal(index)
                            ' The unadjusted value is omitted when the array has none for the hour
                            ' or when the MODC is OverRange.
                            If tmpValue_Decimal.HasValue AndAlso modc <> MODCFunctions.MODCEnum.OverRange Then
                                mhv.UnadjustedHourlyValue_ = tmpValue_Decimal.Value
                            End If
                            If addDerivedValue AndAlso rkd.dpaMID IsNot Nothing Then
                                mhv.MonitoringSystemID = rkd.dpaMID.GetValue(index)
                            End If
                            mhv.ComponentID = rkd.dpaCID.GetValue(index)
                            If addDerivedValue AndAlso rkd.dpaPMA IsNot Nothing Then
                                mhv.PercentAvailable_ = rkd.dpaPMA.GetValue_Decimal(index)
                            End If
                            hod.MonitorHourlyValueData.Add(mhv)
                        End If
                    End If
                End If
            Next

            Return result
        End Function

    End Class
End Namespace
