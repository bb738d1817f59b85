' Builds two operating time summary value records for each unit/stack/pipe and appends both to the
' emissions report: one holds the count of operating hours and the other the summed operating
' time. Both come from a single pass over the location's hourly operating records. From the second
' quarter onward, the to-date totals add the prior quarter's stored OPTIME and OPMASS summaries.
' No monitoring method check is made, so every location gets both records.
Option Explicit On
Option Strict On

Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep.SummaryValues

  ''' <summary>
  ''' Class that performs computations to generate Summary Value record for operating time (codes 4.2 and 4.10)
  ''' </summary>
  Public Class OpTime
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Generate Summary Value record for operating time(4.2, 4.10) for each unit/stack/pipe
    ''' </summary>
    Public Shared Function CreateRecords(mp As MonitoringPlan, _
                                         firstDateInQuarter As Date, _
                                         history As HistoryData, _
                                         reportHourlyData As DPADictionary, _
                                         emissionsData As Emissions _
                                         ) As Boolean

      Dim rc As Boolean = True

      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
        ' And, not AndAlso, so each location is still processed after a failure; the combined
        ' result is False if any call returned False.
        rc = rc And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, history, reportHourlyData, emissionsData)
      Next usp

      Return rc

    End Function

    ''' <summary>
    ''' Generate Summary Value record (4.2, 4.10) for one Unit/Stack/Pipe
    ''' </summary>
    Private Shared Function CreateRecords_OneUSP(mp As MonitoringPlan, _
                                                 usp As IUnitStackPipe, _
                                                 firstDateInQuarter As Date, _
                                                 history As HistoryData, _
                                                 reportHourlyData As DPADictionary, _
                                                 emissionsData As Emissions _
                                                 ) As Boolean

      Dim rc As Boolean = True

      Dim lastDateInThisQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim firstDateInPriorQuarter = CalendarRoutines.GetFirstDateInPreviousQuarter(firstDateInQuarter)

      Dim reportingQuarterTotalHours As Integer = 0
      Dim reportingQuarterOzoneSeasonHours As Integer = 0
      Dim reportingQuarterTotalMass As Decimal = 0D
      Dim reportingQuarterOzoneSeasonMass As Decimal = 0D

      Dim summarizedResults As General.SummarizedResults = Nothing

      rc = rc And General.SummarizeHODRecords(usp, emissionsData, summarizedResults)
      ' ValueCount is the number of hours with positive operating time; e.g. hours of 1.0, 0.25
      ' and 0.5 give 3.
      reportingQuarterTotalHours += summarizedResults.ValueCount
      reportingQuarterOzoneSeasonHours += summarizedResults.OzoneValueCount

      ' ValueSum from the operating-record summary is total operating time: the same three hours
      ' give 1.75. It is rounded to two places with midpoints away from zero.
      reportingQuarterTotalMass += Decimal.Round(summarizedResults.ValueSum, 2, MidpointRounding.AwayFromZero)
      reportingQuarterOzoneSeasonMass += Decimal.Round(summarizedResults.OzoneValueSum, 2, MidpointRounding.AwayFromZero)

      Dim yearToDateMass As Decimal
      ' To-date hour counts start at this quarter's counts; in the first quarter no history is
      ' read, so they stay equal.
      Dim yearToDateHourCount As Decimal = reportingQuarterTotalHours
      Dim ozoneSeasonToDateMass As Decimal
      Dim ozoneSeasonToDateHourCount As Decimal = reportingQuarterOzoneSeasonHours

      Dim histKey As String
      Dim hsvd As HistorySummaryData = Nothing

      ' Get prior quarter record if available
      If CalendarRoutines.GetQuarterNumber(firstDateInQuarter) > 1 Then
        histKey = HistorySummaryData.AssembleKey(mp.ORISCode_, usp.ID_, firstDateInPriorQuarter, SummaryValueParameterCodeType.OPTIME)
        If (history.SummaryData.TryGetValue(histKey, hsvd)) Then
          ' A prior record with no annual or ozone total adds zero, and a missing record adds
          ' nothing.
          yearToDateHourCount += hsvd.AnnualTotal.GetValueOrDefault()
          ozoneSeasonToDateHourCount += hsvd.OzoneSeasonTotal.GetValueOrDefault()
        End If
      End If

      yearToDateMass = reportingQuarterTotalMass
      ozoneSeasonToDateMass = reportingQuarterOzoneSeasonMass

      ' Get prior quarter record if available
      If CalendarRoutines.GetQuarterNumber(firstDateInQuarter) > 1 Then
        histKey = HistorySummaryData.AssembleKey(mp.ORISCode_, usp.ID_, firstDateInPriorQuarter, SummaryValueParameterCodeType.OPMASS)
        ' The OPMASS lookup uses its own key, so the summed-time to-date values add only the prior
        ' OPMASS record, never the OPTIME one.
        hsvd = Nothing
        If (history.SummaryData.TryGetValue(histKey, hsvd)) Then
          yearToDateMass += hsvd.AnnualTotal.GetValueOrDefault()
          ozoneSeasonToDateMass += hsvd.OzoneSeasonTotal.GetValueOrDefault()
        End If
      End If

      Dim svd As SummaryValueData

      ' Create new Summary Value data record for hour count record (0.5 or 4.2)
      svd = New SummaryValueData()
      svd.UnitStackPipeID_ = usp.ID_
      svd.ParameterCode = SummaryValueParameterCodeType.OPTIME
      ' The hour count is an integer, so this rounding only converts it to text.
      svd.CurrentReportingPeriodTotal = (Decimal.Round(reportingQuarterTotalHours, 0)).ToString()
      If mp.ReportsAnnualSummaryValues_ Then
        svd.YearToDateTotal = (Decimal.Round(yearToDateHourCount, 0)).ToString()
      End If
      ' To-date totals are written only when the monitoring plan reports them; otherwise those
      ' fields are left unset.
      If mp.ReportsOzoneSeasonSummaryValues_ Then
        svd.OzoneSeasonToDateTotal = (Decimal.Round(ozoneSeasonToDateHourCount, 0)).ToString()
      End If
      emissionsData.SummaryValueData.Add(svd)

      ' Create new Summary Value data record for operating time record (0.6 or 4.10)
      svd = New SummaryValueData()
      svd.UnitStackPipeID_ = usp.ID_
      svd.ParameterCode = SummaryValueParameterCodeType.OPMASS
      ' Summed time keeps two decimal places in all three totals, matching the earlier rounding of
      ' the quarter sum.
      svd.CurrentReportingPeriodTotal = (Decimal.Round(reportingQuarterTotalMass, 2)).ToString()
      If mp.ReportsAnnualSummaryValues_ Then
        svd.YearToDateTotal = (Decimal.Round(yearToDateMass, 2)).ToString()
      End If
      If mp.ReportsOzoneSeasonSummaryValues_ Then
        svd.OzoneSeasonToDateTotal = (Decimal.Round(ozoneSeasonToDateMass, 2)).ToString()
      End If
      emissionsData.SummaryValueData.Add(svd)

      Return rc

    End Function

  End Class

End Namespace
