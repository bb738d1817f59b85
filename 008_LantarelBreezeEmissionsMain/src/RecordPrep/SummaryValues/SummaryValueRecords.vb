Option Strict On
Option Explicit On

Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.OfficialData

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep.SummaryValues

    ''' <summary>
    ''' Create the CO2 mass summary value records.
    ''' </summary>
    Public Class CO2Mass

        ''' <summary>
        ''' Private constructor, so the class is used only through its shared methods.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns True only when every unit/stack/pipe in the plan succeeded. Each successful pass
        ''' adds one CO2M record to emissionsData.SummaryValueData. reportHourlyData is passed along
        ''' but not read by the per-location routine.
        ''' </summary>
        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal history As HistoryData, ByVal reportHourlyData As DPADictionary, ByVal emissionsData As Emissions) As Boolean

            Dim success As Boolean = True

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ' The non-short-circuiting And still calls CreateRecords_OneUSP for later
                ' locations after an earlier one fails, so one bad location doesn't suppress
                ' records for the rest.
                success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, history, reportHourlyData, emissionsData)
            Next

            Return success

        End Function

        ''' <summary>
        ''' Create the CO2 mass summary record for one unit/stack/pipe.
        ''' </summary>
        Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal history As HistoryData, _
                                                     ByVal reportHourlyData As DPADictionary, ByVal emissionsData As Emissions) As Boolean
            Dim success As Boolean = True
            ' The quarter's start and end bound the monitoring-method check below. The previous
            ' quarter's first date identifies the history summary that carries the running year
            ' total.
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            Dim previousQuarterFirstDate As Date = CalendarRoutines.GetFirstDateInPreviousQuarter(firstDateInQuarter)
            Dim quarterTotal As Decimal

            ' Locations with no CO2 mass method in effect during the quarter get no record and
            ' count as a success.
            If Not usp.IsMonMethodDefined_(MonMethodCategory.CO2Mass, firstDateInQuarter, lastDateInQuarter) Then Return success

            'sum the hourly CO2 values for the quarter
            Dim results As General.SummarizedResults = Nothing
            ' Each of the two derived-hourly codes is summarized separately and rounded to one
            ' decimal before adding. For example, a CO2 time-weighted sum of 1234.56 becomes
            ' 1234.6, and a CO2M sum of 10.04 becomes 10.0, giving a quarter total of 1244.6.
            success = success And General.SummarizeDHVRecords(usp, emissionsData, DerivedHourlyParameterCodeType.CO2, results)
            quarterTotal += Math.Round(results.ValueTimeWeightedSum, 1, MidpointRounding.AwayFromZero)
            ' The same results variable is passed again. The CO2M pass takes the plain ValueSum
            ' rather than a time-weighted sum.
            success = success And General.SummarizeDHVRecords(usp, emissionsData, DerivedHourlyParameterCodeType.CO2M, results)
            quarterTotal += Math.Round(results.ValueSum, 1, MidpointRounding.AwayFromZero)

            'add the totals of the prior quarters this calendar year
            Dim yearTotal As Decimal = quarterTotal
            ' Only quarters 2 to 4 have earlier quarters in the same calendar year. In quarter 1
            ' the year-to-date total equals the quarter total.
            If CalendarRoutines.GetQuarterNumber(firstDateInQuarter) > 1 Then
                ' The previous quarter's stored annual total already includes every earlier
                ' quarter of the year, so adding just that one record gives the running total. If
                ' the record is missing, the year total silently falls back to the quarter alone.
                Dim key As String = HistorySummaryData.AssembleKey(mp.ORISCode_, usp.ID_, previousQuarterFirstDate, SummaryValueParameterCodeType.CO2M)
                Dim historySummary As HistorySummaryData = Nothing
                If history.SummaryData.TryGetValue(key, historySummary) Then
                    ' A null AnnualTotal adds zero.
                    yearTotal += historySummary.AnnualTotal.GetValueOrDefault()
                End If
            End If

            Dim svd As New SummaryValueData
            svd.UnitStackPipeID_ = usp.ID_
            svd.ParameterCode = SummaryValueParameterCodeType.CO2M
            ' Decimal.Round without a mode uses banker's rounding. The quarter total already has
            ' one decimal, so this only changes the year total when the history value carries more
            ' places, e.g. 12.25 becomes 12.2.
            svd.CurrentReportingPeriodTotal = Decimal.Round(quarterTotal, 1).ToString()
            svd.YearToDateTotal = Decimal.Round(yearTotal, 1).ToString()
            emissionsData.SummaryValueData.Add(svd)

            Return success

        End Function

    End Class

    ''' <summary>
    ''' Create the NOx mass summary value records.
    ''' </summary>
    Public Class NOxMass

        ''' <summary>
        ''' Private constructor, so the class is used only through its shared methods.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns True only if all per-location calls succeed. The non-short-circuiting And keeps
        ''' processing later locations after a failure.
        ''' </summary>
        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal history As HistoryData, ByVal reportHourlyData As DPADictionary, ByVal emissionsData As Emissions) As Boolean

            Dim success As Boolean = True

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, history, reportHourlyData, emissionsData)
            Next

            Return success

        End Function

        ''' <summary>
        ''' Create the NOx mass summary record for one unit/stack/pipe. Hourly values are in pounds, totals in tons.
        ''' </summary>
        Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal history As HistoryData, _
                                                     ByVal reportHourlyData As DPADictionary, ByVal emissionsData As Emissions) As Boolean
            Dim success As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            Dim previousQuarterFirstDate As Date = CalendarRoutines.GetFirstDateInPreviousQuarter(firstDateInQuarter)
            Dim quarterTotal As Decimal
            ' Tracks the portion of the quarter's NOx mass that falls in the ozone season,
            ' alongside the full quarter total.
            Dim ozoneQuarterTotal As Decimal

            ' No NOx mass method in effect for the quarter means no record and no failure.
            If Not usp.IsMonMethodDefined_(MonMethodCategory.NOxMass, firstDateInQuarter, lastDateInQuarter) Then Return success

            'sum the hourly NOx values for the quarter
            Dim results As General.SummarizedResults = Nothing
            success = success And General.SummarizeDHVRecords(usp, emissionsData, DerivedHourlyParameterCodeType.NOX, results)
            ' Dividing by 2000 converts pounds to tons before rounding. A time-weighted sum of
            ' 4123 lb gives 2.0615 tons, which rounds to 2.1.
            quarterTotal += Math.Round(results.ValueTimeWeightedSum / 2000, 1, MidpointRounding.AwayFromZero)
            ozoneQuarterTotal += Math.Round(results.OzoneValueTimeWeightedSum / 2000, 1, MidpointRounding.AwayFromZero)
            ' results is cleared before the NOXM pass so the second summary starts from a fresh
            ' object.
            results = Nothing
            success = success And General.SummarizeDHVRecords(usp, emissionsData, DerivedHourlyParameterCodeType.NOXM, results)
            quarterTotal += Math.Round(results.ValueSum / 2000, 1, MidpointRounding.AwayFromZero)
            ozoneQuarterTotal += Math.Round(results.OzoneValueSum / 2000, 1, MidpointRounding.AwayFromZero)

            'add the totals of the prior quarters this calendar year
            Dim yearTotal As Decimal = quarterTotal
            ' The ozone running total starts from this quarter's ozone portion and, after quarter
            ' 1, adds the OzoneSeasonTotal stored for the previous quarter.
            Dim ozoneTotal As Decimal = ozoneQuarterTotal
            If CalendarRoutines.GetQuarterNumber(firstDateInQuarter) > 1 Then
                ' A single previous-quarter record holds both the annual and the ozone-season
                ' running totals for NOXM.
                Dim key As String = HistorySummaryData.AssembleKey(mp.ORISCode_, usp.ID_, previousQuarterFirstDate, SummaryValueParameterCodeType.NOXM)
                Dim historySummary As HistorySummaryData = Nothing
                If history.SummaryData.TryGetValue(key, historySummary) Then
                    yearTotal += historySummary.AnnualTotal.GetValueOrDefault()
                    ozoneTotal += historySummary.OzoneSeasonTotal.GetValueOrDefault()
                End If
            End If

            Dim svd As New SummaryValueData
            svd.UnitStackPipeID_ = usp.ID_
            svd.ParameterCode = SummaryValueParameterCodeType.NOXM
            svd.CurrentReportingPeriodTotal = Decimal.Round(quarterTotal, 1).ToString()
            ' The quarter total is always written. The year-to-date and ozone-season fields are
            ' filled only when the plan reports those summaries, and are otherwise left unset.
            If mp.ReportsAnnualSummaryValues_ Then
                svd.YearToDateTotal = Decimal.Round(yearTotal, 1).ToString()
            End If
            If mp.ReportsOzoneSeasonSummaryValues_ Then
                svd.OzoneSeasonToDateTotal = Decimal.Round(ozoneTotal, 1).ToString()
            End If
            emissionsData.SummaryValueData.Add(svd)

            Return success

        End Function

    End Class

    ''' <summary>
    ''' Create the NOx emission rate summary value records for Acid Rain Program units.
    ''' </summary>
    Public Class NOxRate

        ''' <summary>
        ''' Private constructor, so the class is used only through its shared methods.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Unlike the mass classes, this one takes no hourly dictionary. Prior-quarter rates come
        ''' from the hourly history in HistoryData instead.
        ''' </summary>
        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal history As HistoryData, ByVal emissionsData As Emissions) As Boolean

            Dim success As Boolean = True

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, history, emissionsData)
            Next

            Return success

        End Function

        ''' <summary>
        ''' Create the NOx rate summary record for one unit/stack/pipe. Cumulative values are averages of the hourly rates.
        ''' </summary>
        Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal history As HistoryData, _
                                                     ByVal emissionsData As Emissions) As Boolean
            Dim success As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            Dim quarterRate As Decimal

            ' Records are produced only for plans reporting under the Acid Rain Program; other
            ' plans return success with no record.
            If Not mp.ReportsAcidRainProgram_ Then Return success
            If Not usp.IsMonMethodDefined_(MonMethodCategory.NOxRate_any, firstDateInQuarter, lastDateInQuarter) Then Return success

            'average the hourly NOx rates for the quarter
            Dim results As General.SummarizedResults = Nothing
            success = success And General.SummarizeDHVRecords(usp, emissionsData, DerivedHourlyParameterCodeType.NOXR, results)
            ' With no rate hours this quarter, quarterRate stays zero instead of dividing by zero.
            ' For example, a sum of 0.9 over 6 hours gives 0.150.
            If results.ValueCount > 0 Then
                quarterRate = Math.Round(results.ValueSum / results.ValueCount, 3, MidpointRounding.AwayFromZero)
            End If

            ' The year and ozone figures are kept as running sums and counts, so the final value
            ' is an average over all hours rather than an average of quarterly averages.
            Dim yearSum As Decimal
            Dim yearCount As Decimal
            Dim ozoneSum As Decimal
            Dim ozoneCount As Decimal

            'add the hourly rates of the prior quarters this calendar year
            If CalendarRoutines.GetQuarterNumber(firstDateInQuarter) > 1 Then
                Try
                    ' The hourly history key has no date part, so one series covers the whole year
                    ' up to the previous quarter.
                    Dim key As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, Nothing)
                    Dim dpaHistory As IDPANumeric = Nothing
                    If history.DPAHistoryHourlyData.ContainsKey(key) Then
                        dpaHistory = CType(history.DPAHistoryHourlyData(key), IDPANumeric)
                    End If

                    ' This branch runs when there are hours this quarter but no hourly history.
                    ' The quarter hours alone then make up the year figures, and a warning marks
                    ' the record as possibly incomplete.
                    If results.ValueCount > 0 AndAlso dpaHistory Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.General, "BEM-0667", String.Format("Can't load NOx emission rate data for earlier in the year. NOx cummulative values may be incorrect."), "SummaryValueData NOXR record may be incorrect; it only includes emissions for the current quarter.", "Key=" & key)
                        success = False

                    ElseIf dpaHistory IsNot Nothing Then
                        Dim yearStart As New Date(firstDateInQuarter.Year, 1, 1)
                        ' The loop runs from January 1 through the last timestamp of the previous
                        ' quarter, so it never overlaps the current quarter's results.
                        Dim previousQuarterEnd As Date = CalendarRoutines.GetLastDateTimeInQuarter(CalendarRoutines.GetFirstDateInPreviousQuarter(firstDateInQuarter))
                        Dim ozoneStartIndex As Integer = dpaHistory.IndexForTimestamp(CalendarRoutines.OzoneSeasonStartDate(firstDateInQuarter.Year))
                        Dim ozoneEndIndex As Integer = dpaHistory.IndexForTimestamp(CalendarRoutines.OzoneSeasonEndDate(firstDateInQuarter.Year))

                        ' Hours with a monitor-down code are skipped entirely. Null hours that are
                        ' not down raise a warning and fail the result, but are left out of the
                        ' sums and the loop continues.
                        For index As Integer = dpaHistory.IndexForTimestamp(yearStart) To dpaHistory.IndexForTimestamp(previousQuarterEnd)
                            Dim vmc As TermiteDecimalMC = dpaHistory.GetVMC_DecimalMC(index)
                            If Not MCFunctions.IsMonitorCodeDown(vmc.MC) Then
                                If vmc.IsNull Then
                                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0669", String.Format("Historical NOx emission rate is null. NOx cummulative values may be incorrect."), "Date=" & CStr(dpaHistory.TimestampForIndex(index)), "Key=" & key)
                                    success = False
                                Else
                                    yearSum += vmc.Value
                                    yearCount += 1
                                    ' An hour counts toward the ozone figures only when its index
                                    ' lies between the ozone season's start and end indexes,
                                    ' inclusive.
                                    If index >= ozoneStartIndex AndAlso index <= ozoneEndIndex Then
                                        ozoneSum += vmc.Value
                                        ozoneCount += 1
                                    End If
                                End If
                            End If
                        Next

                    ElseIf results.ValueCount = 0 Then
                        'no hourly history and no hours this quarter: use the averages saved for the previous quarter
                        Dim previousQuarterFirstDate As Date = CalendarRoutines.GetFirstDateInPreviousQuarter(firstDateInQuarter)
                        Dim summaryKey As String = HistorySummaryData.AssembleKey(mp.ORISCode_, usp.ID_, previousQuarterFirstDate, SummaryValueParameterCodeType.NOXR)
                        Dim historySummary As HistorySummaryData = Nothing
                        If history.SummaryData.TryGetValue(summaryKey, historySummary) Then
                            yearSum = historySummary.AnnualTotal.GetValueOrDefault()
                            yearCount = 1
                            ozoneSum = historySummary.OzoneSeasonTotal.GetValueOrDefault()
                            ozoneCount = 1
                        Else
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.General, "BEM-0857", String.Format("Can't load NOx emission rate data for earlier in the year. NOx cummulative values may be incorrect."), "SummaryValueData NOXR record may be incorrect; it only includes emissions for the current quarter.", "Key=" & summaryKey)
                            success = False
                        End If
                    End If

                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.General, "BEM-0670", String.Format("Can't load NOx emission rate data for earlier in the year. NOx cummulative values may be incorrect."), "SummaryValueData NOXR record may be incorrect; it only includes emissions for the current quarter.", "Msg=" & ex.Message)
                    success = False
                End Try
            End If

            'add the hourly rates of this quarter
            yearSum += results.ValueSum
            yearCount += results.ValueCount
            ozoneSum += results.OzoneValueSum
            ozoneCount += results.OzoneValueCount

            Dim svd As New SummaryValueData
            svd.UnitStackPipeID_ = usp.ID_
            svd.ParameterCode = SummaryValueParameterCodeType.NOXR
            ' quarterRate is already rounded away from zero to three places, so this rounding
            ' leaves it unchanged.
            svd.CurrentReportingPeriodTotal = Decimal.Round(quarterRate, 3).ToString()
            ' When no hours were counted, the raw sum is written instead of an average. This
            ' avoids dividing by zero, and the sum is zero in that case.
            If mp.ReportsAnnualSummaryValues_ AndAlso yearCount > 0 Then
                svd.YearToDateTotal = Decimal.Round(yearSum / yearCount, 3).ToString()
            ElseIf mp.ReportsAnnualSummaryValues_ Then
                svd.YearToDateTotal = Decimal.Round(yearSum, 3).ToString()
            End If
            ' The ozone average uses the same divide-or-raw-sum rule as the year figure, based on
            ' ozoneCount.
            If mp.ReportsOzoneSeasonSummaryValues_ Then
                If ozoneCount > 0 Then
                    svd.OzoneSeasonToDateTotal = Decimal.Round(ozoneSum / ozoneCount, 3).ToString()
                Else
                    svd.OzoneSeasonToDateTotal = Decimal.Round(ozoneSum, 3).ToString()
                End If
            End If
            ' One NOXR record is added per qualifying location, even when the history warnings
            ' above have set success to False.
            emissionsData.SummaryValueData.Add(svd)

            Return success

        End Function

    End Class

End Namespace
