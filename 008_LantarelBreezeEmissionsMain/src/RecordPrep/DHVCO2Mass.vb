' Adds a CO2_MASS derived hourly value to the existing hourly operating record of each reported
' hour, at any location that has an MHV or DHV monitoring method defined for that hour.
' CreateRecords calls CreateRecords_OneUSP for each unit, stack or pipe in the plan. That routine
' loads the CO2 mass arrays through ReportKeysAndDPAs.Setup, walks the unit-time array, and
' matches each hour to its record in hodRecords.
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
    Public Class DHVCO2Mass

        Private Sub New()
        End Sub

        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan _
                                         , ByVal firstDateInQuarter As Date _
                                         , ByVal reportHourlyData As DPADictionary _
                                         , ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
            Dim result As Boolean = True

            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ' The non-short-circuit And keeps processing the remaining locations after one of
                ' them fails.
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

            Dim rkd As New DataPrep.CO2Mass.ReportKeysAndDPAs
            ' Uses the short step enumeration, while the CO2 concentration classes pass
            ' KDStep.Step4_RecordPrep and a primary-bypass flag.
            result = rkd.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step2_RecordPrep)

            ' Without unit-time data, or with none of it non-zero, there are no hours to add, so
            ' the Setup outcome is returned.
            If rkd.dpaUnitTime Is Nothing OrElse Not rkd.dpaUnitTime.IsAnyValueNonZero Then
                Return result
            End If

            For index As Integer = 0 To rkd.dpaUnitTime.Count - 1
                Dim timestamp As Date = rkd.dpaUnitTime.TimestampForIndex(index)
                Dim hod As XmlEmissions.HourlyOperatingData

                If rkd(index) Then
                    hod = FindHODRecord(usp.ID_, timestamp, index, hodRecords)
                    If hod Is Nothing Then
                        result = False
                    ElseIf usp.IsMonMethodDefined_(MonMethodCategory.MHV, timestamp) OrElse usp.IsMonMethodDefined_(MonMethodCategory.DHV, timestamp) Then
                        Dim dhv As New DerivedHourlyValueData
                        dhv.ParameterCode = DerivedHourlyParameterCodeType.CO2_MASS
                        ' No MODC is reported for this value, and the adjusted value is the hour's
                        ' CO2 mass rate.
                        dhv.MODCCode = MODCCodeType.novalue
                        dhv.FormulaID_ = CType(rkd.dpaFormulaID.GetValue(index), String)
                        dhv.AdjustedHourlyValue_ = rkd.dpaCO2MassRate.GetValue_Decimal(index)
                        hod.DerivedHourlyValueData.Add(dhv)
                    End If
                End If
            Next

            Return result
        End Function

    End Class
End Namespace
