Option Explicit On
Option Strict On

Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep.SummaryValues
  ''' <summary>
  ''' Class that performs computations to generate Summary Value record for SO2 Mass (3.1)
  ''' </summary>
  Public Class SO2Mass
    ''' <summary>
    ''' Shared members only; no instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Generate Summary Value records
    ''' </summary>
    Public Shared Function CreateRecords(mp As MonitoringPlan, _
                                         firstDateInQuarter As Date, _
                                         history As HistoryData, _
                                         reportHourlyData As DPADictionary, _
                                         emissionsData As Emissions _
                                         ) As Boolean

      Dim rc As Boolean = True

      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
        ' And, not AndAlso, so every location is processed even after one fails. The result is
        ' False if any failed.
        rc = rc And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, history, reportHourlyData, emissionsData)
      Next usp

      Return rc

    End Function

    ''' <summary>
    ''' Generate Summary Value SO2M record for one USP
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

      Dim reportingQuarterMass As Decimal = 0D

      ' If reporting SO2 adjusted mass for this location for this quarter...
      If Not usp.IsMonMethodDefined_(MonMethodCategory.SO2, firstDateInQuarter, lastDateInThisQuarter) Then
        ' With no SO2 method in the quarter, no record is written and the location counts as a
        ' success.
        Return rc
      End If

      Dim summarizedResults As General.SummarizedResults = Nothing

      rc = rc And General.SummarizeDHVRecords(usp, emissionsData, DerivedHourlyParameterCodeType.SO2, summarizedResults)
      ' Each part is divided and rounded on its own before adding. Example: a time-weighted sum of
      ' 4150 gives 4150 / 2000 = 2.075, which rounds away from zero to 2.1.
      reportingQuarterMass += Decimal.Round(summarizedResults.ValueTimeWeightedSum / 2000D, 1, MidpointRounding.AwayFromZero)

      rc = rc And General.SummarizeDHVRecords(usp, emissionsData, DerivedHourlyParameterCodeType.SO2M, summarizedResults)
      ' SO2M (hourly mass) uses the plain sum of hourly values, not weighted by operating time. The call above
      ' replaced summarizedResults, so it now holds SO2M figures only.
      reportingQuarterMass += Decimal.Round(summarizedResults.ValueSum / 2000D, 1, MidpointRounding.AwayFromZero)

      Dim yearToDateMass As Decimal = reportingQuarterMass

      ' Get prior-quarter record if available
      If CalendarRoutines.GetQuarterNumber(firstDateInQuarter) > 1 Then
        ' Get prior-quarter record from official data store
        Dim histKey As String = HistorySummaryData.AssembleKey(mp.ORISCode_, usp.ID_, firstDateInPriorQuarter, SummaryValueParameterCodeType.SO2M)
        Dim hsvd As HistorySummaryData = Nothing
        If (history.SummaryData.TryGetValue(histKey, hsvd)) Then
          yearToDateMass += hsvd.AnnualTotal.GetValueOrDefault()
        End If
      End If

      ' Create new Summary Value data record
      Dim svd As New SummaryValueData()
      svd.UnitStackPipeID_ = usp.ID_
      svd.ParameterCode = SummaryValueParameterCodeType.SO2M
      svd.CurrentReportingPeriodTotal = (Decimal.Round(reportingQuarterMass, 1)).ToString()
      ' Year to date is always written here, and there is no ozone-season total. Decimal.Round
      ' without a mode rounds midpoints to even, unlike the rounding above.
      svd.YearToDateTotal = (Decimal.Round(yearToDateMass, 1)).ToString()
      emissionsData.SummaryValueData.Add(svd)

      Return rc

    End Function

  End Class

End Namespace
