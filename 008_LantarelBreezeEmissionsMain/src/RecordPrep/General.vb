Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
    Public Class General
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns the HourlyOperatingData object for the USP and date specified.
        ''' Returns Nothing and reports error if the object cannot be located.
        ''' </summary>
        Friend Shared Function FindHODRecord(ByVal uspID As String, _
                                             ByVal currentHour As Date, _
                                             ByVal currentHourIndex As Integer, _
                                             ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData) _
                                             ) As XmlEmissions.HourlyOperatingData
            ' Lookup goes from the cheapest check to the full scan, and each stage needs the unit
            ' ID and the hour to both match.
            Dim candidateHOD As XmlEmissions.HourlyOperatingData

            If currentHourIndex <= hodRecords.Count - 1 Then
                ' Check the record that may be at currentHourIndex
                candidateHOD = hodRecords(currentHourIndex)
                If candidateHOD.UnitStackPipeID_ = uspID AndAlso candidateHOD.DateHour_ = currentHour Then Return candidateHOD
            End If

            ' Stepping by the quarter's hour count reaches the same hour in later blocks when the
            ' list holds one full quarter of hours per unit.
            Dim hoursInQuarter As Integer = CalendarRoutines.GetHoursInQuarter(currentHour)
            Dim i As Integer = currentHourIndex + hoursInQuarter
            Do While i <= hodRecords.Count - 1
                ' Check a record that is a quarter increment larger than currentHourIndex
                candidateHOD = hodRecords(i)
                If candidateHOD.UnitStackPipeID_ = uspID AndAlso candidateHOD.DateHour_ = currentHour Then Return candidateHOD
                i += hoursInQuarter
            Loop

            ' Full scan fallback, so a record is still found when the list is not laid out in
            ' quarter blocks.
            For i = 0 To hodRecords.Count - 1
                ' Check all records in the list, slowest method
                candidateHOD = hodRecords(i)
                If candidateHOD.UnitStackPipeID_ = uspID AndAlso candidateHOD.DateHour_ = currentHour Then Return candidateHOD
            Next

            ' Frame 1 reports the caller, not this function, as the message source.
            RaiseMessage(SeverityLevel.Error, "BEM-0250", String.Format("Can't find HourlyOperatingData record for unit '{0}', {1}. Can't create records for some hourly data.", _
                uspID, currentHour.ToString), New StackTrace().GetFrame(1))
            Return Nothing
        End Function

    End Class
End Namespace
