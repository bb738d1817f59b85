' Checks, for each location, that every reported hour under a PM or EP MATS method with code CS or
' AD4 has an hourly operating record in hodRecords. The PM concentration array dpaPMmgscm serves
' as the hour index. Qualifying methods that overlap the quarter are collected in begin-hour
' order, the arrays are loaded by DataPrep_PMMATS.ReportKeysAndDPAs.Setup, and one forward-only
' index walks through the methods in turn. Missing records, duplicate begin hours and a failed
' Setup all make the result False, and the records in hodRecords are not modified.
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
    Public Class MATSMHVPMConc

        Private Sub New()
        End Sub

        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan _
                                         , ByVal firstDateInQuarter As Date _
                                         , ByVal reportHourlyData As DPADictionary _
                                         , ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
            Dim result As Boolean = True

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ' Every location is checked even after a failure, since And does not
                ' short-circuit.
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
                                ' Overlap test: a method counts if it begins or ends on or after
                                ' the first hour of the quarter and begins no later than its last
                                ' hour. So a method carried over from an earlier quarter qualifies
                                ' through its end date.
                                If (mmd.BeginDateHour_ >= firstDateInQuarter OrElse mmd.EndDateHour_ >= firstDateInQuarter) _
                                AndAlso mmd.BeginDateHour_ <= lastDateInQuarter Then
                                    ' Two methods with the same begin hour raise BEM-1098, and the
                                    ' first one keeps its slot.
                                    If Not mmdlist.ContainsKey(mmd.BeginDateHour_) Then
                                        mmdlist.Add(mmd.BeginDateHour_, mmd)
                                    Else
                                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1098", "Multiple PM MATS methodologies defined.", "Date=" & mmd.BeginDateHour_.ToString)
                                        result = False
                                    End If
                                End If
                        End Select
                End Select
            Next

            If mmdlist.Count = 0 Then Return result

            Dim rkd As New DataPrep.DataPrep_PMMATS.ReportKeysAndDPAs
            ' A Setup failure returns False directly and skips the walk.
            If Not rkd.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step2_RecordPrep) Then Return False

            If Not rkd.dpaUnitTime.IsAnyValueNonZero Then
                Return result
            End If

            Dim index As Integer = 0
            ' Timestamps and indexes all come from dpaPMmgscm, so its length bounds the walk.
            Dim timestamp As Date = rkd.dpaPMmgscm.TimestampForIndex(index)
            Dim hod As XmlEmissions.HourlyOperatingData = Nothing

            For Each mmd As MonitoringMethodData In mmdlist.Values

                ' Jumps forward to a later method's begin hour. A method that begins inside hours
                ' already walked resumes from the current index instead.
                If timestamp < mmd.BeginDateHour_ Then
                    index = rkd.dpaPMmgscm.IndexForTimestamp(mmd.BeginDateHour_)
                    timestamp = mmd.BeginDateHour_
                End If

                ' Steps hour by hour until the method's end hour or the end of the array,
                ' whichever comes first.
                While index < rkd.dpaPMmgscm.Count AndAlso timestamp <= mmd.EndDateHour_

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
                    timestamp = rkd.dpaPMmgscm.TimestampForIndex(index)
                End While

                If index >= rkd.dpaPMmgscm.Count Then
                    Exit For
                End If
            Next

            Return result
        End Function


    End Class
End Namespace
