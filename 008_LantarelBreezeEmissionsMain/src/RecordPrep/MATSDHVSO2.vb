' Follows the same method-selection and hour-walk pattern as the PM MATS classes, but fills each
' matched hour with a MATS derived hourly value. CreateRecords runs CreateRecords_OneUSP for every
' location in the plan and ANDs the results. For each location, SO2RH and SO2RE methods with code
' CS that touch the quarter are sorted by begin hour, and the SO2MATS ReportKeysAndDPAs arrays are
' loaded. A single forward index then runs through those methods in order and appends to records
' already in hodRecords.
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Imports Lantarel.Breeze.EmissionsMain.DataPrep.SO2MATS
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
    ''' <summary>
    ''' Adds SO2 MATS derived hourly values to existing hourly operating records, one per reported
    ''' hour within each SO2RH or SO2RE CEM method active in the quarter.
    ''' </summary>
    Public Class MATSDHVSO2

        Private Sub New()
        End Sub

        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan _
                                         , ByVal firstDateInQuarter As Date _
                                         , ByVal reportHourlyData As DPADictionary _
                                         , ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
            Dim result As Boolean = True

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ' And, not AndAlso, so every location is handled even after an earlier one fails.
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
                    ' Only the CEM method code is accepted here, for both MATS SO2 rate codes.
                    Case MethodParameterCodeType.SO2RH, MethodParameterCodeType.SO2RE
                        Select Case mmd.MonitoringMethodCode
                            Case MethodCodeType.CS
                                ' Keeps methods that overlap the quarter: beginning or ending on
                                ' or after its first hour, and beginning by its last. A method
                                ' that ended before the quarter started fails both of the first
                                ' tests and is skipped.
                                If (mmd.BeginDateHour_ >= firstDateInQuarter OrElse mmd.EndDateHour_ >= firstDateInQuarter) _
                                AndAlso mmd.BeginDateHour_ <= lastDateInQuarter Then
                                    ' Methods are keyed by begin hour. A duplicate begin hour
                                    ' raises BEM-1100, fails the result and keeps the earlier
                                    ' entry.
                                    If Not mmdlist.ContainsKey(mmd.BeginDateHour_) Then
                                        mmdlist.Add(mmd.BeginDateHour_, mmd)
                                    Else
                                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1100", "Multiple SO2 MATS methodologies defined.", "Date=" & mmd.BeginDateHour_.ToString)
                                        result = False
                                    End If
                                End If
                        End Select
                End Select
            Next

            If mmdlist.Count = 0 Then Return result

            Dim rkd As New ReportKeysAndDPAs
            Dim setupResult As Boolean = rkd.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step2_RecordPrep)

            ' A failed Setup is folded into the returned value, so an earlier duplicate-method
            ' failure is not lost either.
            If Not setupResult OrElse Not rkd.dpaUnitTime.IsAnyValueNonZero Then
                Return result And setupResult
            End If

            Dim index As Integer = 0
            Dim timestamp As Date = rkd.dpaValue.TimestampForIndex(index)
            Dim hod As XmlEmissions.HourlyOperatingData = Nothing

            Dim MATSDHVParamCode As MATSDerivedHourlyParameterCodeType = Nothing


            For Each mmd As MonitoringMethodData In mmdlist.Values

                ' Reset for every method so an SO2RE choice does not carry into the next
                ' method. SO2RH methods report SO2_LME_MASS, and SO2RE methods report
                ' SO2_MATS_HOUR_REP.
                MATSDHVParamCode = MATSDerivedHourlyParameterCodeType.SO2_LME_MASS
                If mmd.ParameterCode = MethodParameterCodeType.SO2RE Then MATSDHVParamCode = MATSDerivedHourlyParameterCodeType.SO2_MATS_HOUR_REP

                ' The walk never moves backwards. A method that begins before the current hour
                ' picks up at the current hour, so hours already walked for an earlier overlapping
                ' method are not visited twice.
                If timestamp < mmd.BeginDateHour_ Then
                    index = rkd.dpaValue.IndexForTimestamp(mmd.BeginDateHour_)
                    timestamp = mmd.BeginDateHour_
                End If

                While index < rkd.dpaValue.Count AndAlso timestamp <= mmd.EndDateHour_
                    If rkd(index) Then
                        hod = FindHODRecord(usp.ID_, timestamp, index, hodRecords)
                        If hod Is Nothing Then
                            result = False
                        Else
                            Dim matsDHV As New MATSDerivedHourlyValueData
                            Dim modc As MODCFunctions.MODCEnum = rkd.dpaMODC.GetValue_Decimal(index).Value
                            matsDHV.ParameterCode = MATSDHVParamCode
                            matsDHV.MODCCode = rkd.dpaMODC.GetValue_Decimal(index).Value
                            ' The unadjusted value is left empty for the two "not appropriate"
                            ' substitute-data MODCs. Otherwise it is written in scientific
                            ' notation with two decimals, so 0.000123456 becomes 1.23E-4 and 12345
                            ' becomes 1.23E+4.
                            If modc <> MODCFunctions.MODCEnum.SubstituteDataAnnualNotAppropriate AndAlso modc <> MODCFunctions.MODCEnum.SubstituteDataQuarterlyNotAppropriate Then
                                matsDHV.UnadjustedHourlyValue = rkd.dpaValue.GetValue_Decimal(index).Value.ToString("0.00E+0")
                            End If
                            matsDHV.FormulaIdentifier = rkd.dpaFormulaID.GetValue(index)
                            hod.MATSDerivedHourlyValueData.Add(matsDHV)
                        End If

                    End If

                    index += 1
                    timestamp = rkd.dpaValue.TimestampForIndex(index)
                End While

                ' When the arrays are exhausted, the remaining methods would find no hours, so the
                ' method loop stops.
                If index >= rkd.dpaValue.Count Then
                    Exit For
                End If
            Next

            Return result
        End Function


    End Class
End Namespace
