' Adds a CO2_PCT derived hourly value to the existing hourly operating record of each reported
' hour in which CO2 concentration is worked out from O2 concentration. CreateRecords runs
' CreateRecords_OneUSP for every unit, stack or pipe in the monitoring plan. Each run loads that
' location's CO2 concentration arrays through ReportKeysAndDPAs.Setup and then walks the unit-time
' array hour by hour. Values are attached only to entries already in hodRecords, so the hourly
' operating records must exist before this runs. MHVCO2Conc covers the hours where CO2 is measured
' rather than derived.
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
    Public Class DHVCO2Conc

        Private Sub New()
        End Sub

        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan _
                                         , ByVal firstDateInQuarter As Date _
                                         , ByVal reportHourlyData As DPADictionary _
                                         , ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
            Dim result As Boolean = True

            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ' And, unlike AndAlso, still makes the call after an earlier failure, so every
                ' location is processed and one False anywhere makes the whole result False.
                result = result And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords)
            Next

            Return result
        End Function

        Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan _
                                                 , ByVal usp As IUnitStackPipe _
                                                 , ByVal firstDateInQuarter As Date _
                                                 , ByVal reportHourlyData As DPADictionary _
                                                 , ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
            Dim result As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            Dim rkd As New DataPrep.CO2Conc.ReportKeysAndDPAs
            ' The result starts from Setup's outcome. The last argument is the flag MHVCO2Conc
            ' passes as usePBData, and False here matches that class's first pass.
            result = rkd.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step4_RecordPrep, False)

            ' With no unit-time array, or none of its values non-zero, there are no hours to
            ' report, and Setup's outcome is returned as it is.
            If rkd.dpaUnitTime Is Nothing OrElse Not rkd.dpaUnitTime.IsAnyValueNonZero Then
                Return result
            End If

            For index As Integer = 0 To rkd.dpaUnitTime.Count - 1
                Dim timestamp As Date = rkd.dpaUnitTime.TimestampForIndex(index)
                Dim hod As XmlEmissions.HourlyOperatingData

                If rkd(index) Then
                    ' A missing hourly operating record for a reported hour fails the result, but
                    ' the loop carries on with the following hours.
                    hod = FindHODRecord(usp.ID_, timestamp, index, hodRecords)
                    If hod Is Nothing Then
                        result = False
                    Else
                        Dim co2Conc As New CO2ConcUsage(usp, timestamp)

                        If co2Conc.IsCO2ConcFromO2Conc Then
                            ' The MODC is read from a decimal array through ValueOrZero and then
                            ' stored as the enum.
                            Dim modc As MODCFunctions.MODCEnum = rkd.dpaMODC.GetValue_Decimal(index).ValueOrZero
                            Dim dhv As New DerivedHourlyValueData
                            dhv.ParameterCode = DerivedHourlyParameterCodeType.CO2_PCT
                            dhv.MODCCode = modc
                            dhv.MonitoringSystemID = rkd.dpaMID.GetValue(index)
                            dhv.FormulaID_ = CType(rkd.dpaFormulaID.GetValue(index), String)
                            dhv.AdjustedHourlyValue_ = rkd.dpaValue.GetValue_Decimal(index)
                            dhv.PercentAvailable_ = rkd.dpaPMA.GetValue_Decimal(index)
                            hod.DerivedHourlyValueData.Add(dhv)
                        End If
                    End If
                End If
            Next

            Return result
        End Function

    End Class
End Namespace
