' Builds heat-input derived hourly value records (parameter HI) for each unit, stack or pipe in a
' monitoring plan over one quarter, and attaches them to the matching hourly operating data
' records. CreateRecords runs CreateRecords_OneUSP for every unit, stack or pipe and folds the
' results into one success flag. CreateRecords_OneUSP prepares two sets of per-hour data arrays
' and walks the hours of the unit operating-time array. Records are written only for flagged hours
' that use the bypass approach, and Appendix D decides which array set supplies the value, formula
' and MODC.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.EmissionsMain.DataSubst
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
    Public Class DHVHI
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns true if data processed successfully.
        ''' </summary>
        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, _
                                              ByVal firstDateInQuarter As Date, _
                                              ByVal reportHourlyData As DPADictionary, _
                                              ByVal hodRecords As IList(Of Breeze.XmlEmissions.HourlyOperatingData) _
                                              ) As Boolean
            Dim success As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ' Plain And rather than AndAlso, so every unit is still processed after an earlier
                ' one fails.
                success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords)
            Next

            Return success
        End Function

        Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan, _
                                                     ByVal usp As IUnitStackPipe, _
                                                     ByVal firstDateInQuarter As Date, _
                                                     ByVal reportHourlyData As DPADictionary, _
                                                     ByVal hodRecords As IList(Of Breeze.XmlEmissions.HourlyOperatingData) _
                                                     ) As Boolean
            Dim success As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            Dim applicableUnitKeysAndDPAs As New AppendixDUnit.UnitKeysAndDPAs()
            ' Setup failures are recorded in success but do not stop processing.
            success = success And applicableUnitKeysAndDPAs.Setup(mp, usp, reportHourlyData, True, Nothing)
            Dim rptKeyDatas As New UnitHIRateFromCEM.ReportKeysAndDPAs()
            success = success And rptKeyDatas.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step2_RecordPrep)
            ' With no operating-time array, or one that is all zero, there is nothing to write, so
            ' the result of the two setups is returned.
            If rptKeyDatas.dpaUnitTime Is Nothing OrElse rptKeyDatas.dpaUnitTime.IsAnyValueNonZero = False Then Return success

            ' The index i is the hour offset within the quarter. It addresses every data array and
            ' is the position hint passed to FindHODRecord.
            For i As Integer = 0 To rptKeyDatas.dpaUnitTime.Count - 1
                Dim currentHour As Date = rptKeyDatas.dpaUnitTime.TimestampForIndex(i)
                If rptKeyDatas(i) Then

                    Dim hasAppD As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.FFacHIHODeriv_AppendixD, rptKeyDatas.dpaUnitTime.TimestampForIndex(i))
                    ' FindHODRecord checks hodRecords(i) first, then i plus each multiple of the
                    ' quarter's hour count, then the whole list. If nothing matches, it raises
                    ' BEM-0250 and returns Nothing.
                    Dim hod As XmlEmissions.HourlyOperatingData = General.FindHODRecord(usp.ID_, currentHour, i, hodRecords)
                    If hod Is Nothing Then
                        ' Error already raised in FindHODRecord
                        success = False
                        ' Only this hour is skipped; the remaining hours are still processed, but
                        ' the method will return False.
                        Continue For
                    End If

                    If usp.IsMonMethodDefined_(MonMethodCategory.FFacHIStackEmissRateDeriv_BypassApproach, currentHour) Then
                        Dim derivedData As New DerivedHourlyValueData()
                        derivedData.ParameterCode = DerivedHourlyParameterCodeType.HI

                        ' When Appendix D is defined for this hour, the report-key arrays supply
                        ' the value and formula; otherwise the applicable-unit arrays do.
                        If hasAppD Then
                            derivedData.AdjustedHourlyValue_ = rptKeyDatas.dpaUnitHIRate.GetValue_Decimal(i)
                            derivedData.FormulaID_ = CType(rptKeyDatas.dpaUnitHIFormulaID.GetValue(i), String)
                        Else
                            derivedData.AdjustedHourlyValue_ = applicableUnitKeysAndDPAs.dpaUnitHIRate.GetValue_Decimal(i)
                            derivedData.FormulaID_ = CType(applicableUnitKeysAndDPAs.dpaUnitHIRateFormulaID.GetValue(i), String)
                        End If

                        ' A null or zero MODC means no code. If the Appendix D MODC is empty, the
                        ' applicable-unit MODC is still tried before falling back to Item0. A
                        ' stored 2.0, for example, becomes MODCEnum value 2 through the Int32
                        ' conversion.
                        If hasAppD AndAlso Not rptKeyDatas.dpaUnitHIRateMODC.GetValue_Decimal(i).IsNullOrZero Then
                            Dim modcValue As MODCFunctions.MODCEnum = CType(Convert.ToInt32(rptKeyDatas.dpaUnitHIRateMODC.GetValue_Decimal(i).ValueOrZero), MODCFunctions.MODCEnum)
                            derivedData.MODCCode = modcValue
                        ElseIf Not applicableUnitKeysAndDPAs.dpaUnitHIRateMODC.GetValue_Decimal(i).IsNullOrZero Then
                            Dim modcValue As MODCFunctions.MODCEnum = CType(Convert.ToInt32(applicableUnitKeysAndDPAs.dpaUnitHIRateMODC.GetValue_Decimal(i).ValueOrZero), MODCFunctions.MODCEnum)
                            derivedData.MODCCode = modcValue
                        Else
                            derivedData.MODCCode = MODCCodeType.Item0
                        End If
                        ' The monitoring system ID is set only for Appendix D hours whose array
                        ' exists and holds a non-null value.
                        If hasAppD AndAlso rptKeyDatas.dpaUnitHIMID IsNot Nothing Then
                            Dim result As Object
                            result = rptKeyDatas.dpaUnitHIMID.GetValue(i)
                            If result IsNot Nothing Then
                                derivedData.MonitoringSystemID = CType(result, String)
                            End If
                        End If
                        ' One record is appended per qualifying hour to the list already on the
                        ' hourly operating data record.
                        hod.DerivedHourlyValueData.Add(derivedData)
                    End If

                End If
            Next

            Return success
        End Function

    End Class
End Namespace
