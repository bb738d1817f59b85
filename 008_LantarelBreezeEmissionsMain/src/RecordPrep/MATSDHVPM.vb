' Checks, for each location, that every reported hour covered by a PM or EP MATS method with code
' CS or AD4 has an hourly operating record in hodRecords. Methods that overlap the quarter are
' collected into a list sorted by begin hour. The arrays loaded by
' DataPrep_PMMATS.ReportKeysAndDPAs.Setup are then walked once, forward only, across those methods
' in begin order. A missing record, two methods sharing a begin hour or a failed Setup makes the
' result False, and the records themselves are left unchanged.
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
    Public Class MATSDHVPM

        Private Sub New()
        End Sub

        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan _
                                         , ByVal firstDateInQuarter As Date _
                                         , ByVal reportHourlyData As DPADictionary _
                                         , ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
            Dim result As Boolean = True

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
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

            ' Get MATS methodologies that affect this quarter
            Dim mmdlist As New SortedList(Of Date, MonitoringMethodData)
            For Each mmd As MonitoringMethodData In usp.MonitoringMethodData
                Select Case mmd.ParameterCode
                    Case MethodParameterCodeType.EP, MethodParameterCodeType.PM
                        Select Case mmd.MonitoringMethodCode
                            Case MethodCodeType.CS, MethodCodeType.AD4
                                ' A method is kept when it touches the quarter: it begins or ends
                                ' on or after the first hour and begins no later than the last. A
                                ' method carried over from the previous quarter passes on its end
                                ' date. One that ended before the quarter, or begins after it, is
                                ' dropped.
                                If (mmd.BeginDateHour_ >= firstDateInQuarter OrElse mmd.EndDateHour_ >= firstDateInQuarter) _
                                AndAlso mmd.BeginDateHour_ <= lastDateInQuarter Then
                                    ' The sorted list is keyed by begin hour, so a second method
                                    ' starting at the same hour raises BEM-1099 and is left out,
                                    ' and the first one is kept.
                                    If Not mmdlist.ContainsKey(mmd.BeginDateHour_) Then
                                        mmdlist.Add(mmd.BeginDateHour_, mmd)
                                    Else
                                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1099", "Multiple PM MATS methodologies defined.", "Date=" & mmd.BeginDateHour_.ToString)
                                        result = False
                                    End If
                                End If
                        End Select
                End Select
            Next

            If mmdlist.Count = 0 Then Return result

            Dim rkd As New DataPrep.DataPrep_PMMATS.ReportKeysAndDPAs
            ' A failed Setup ends the check for this location at once with False.
            If Not rkd.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step2_RecordPrep) Then Return False

            If Not rkd.dpaUnitTime.IsAnyValueNonZero Then
                Return result
            End If

            Dim index As Integer = 0
            Dim timestamp As Date = rkd.dpaValue.TimestampForIndex(index)
            Dim hod As XmlEmissions.HourlyOperatingData = Nothing

            For Each mmd As MonitoringMethodData In mmdlist.Values

                ' The index only jumps forward. Suppose a method ends on the 15th and the next one
                ' begins on the 10th. The second method then resumes at the hour after the 15th
                ' instead of going back.
                If timestamp < mmd.BeginDateHour_ Then
                    index = rkd.dpaValue.IndexForTimestamp(mmd.BeginDateHour_)
                    timestamp = mmd.BeginDateHour_
                End If

                While index < rkd.dpaValue.Count AndAlso timestamp <= mmd.EndDateHour_

                    Select Case mmd.ParameterCode
                        Case MethodParameterCodeType.EP, MethodParameterCodeType.PM
                            If rkd(index) Then
                                hod = FindHODRecord(usp.ID_, timestamp, index, hodRecords)
                                If hod Is Nothing Then
                                    result = False
                                End If
                            End If
                    End Select

                    index += 1
                    timestamp = rkd.dpaValue.TimestampForIndex(index)
                End While

                ' Once every hour of the arrays has been walked, later methods have nothing left
                ' to check.
                If index >= rkd.dpaValue.Count Then
                    Exit For
                End If
            Next

            Return result
        End Function


    End Class
End Namespace
