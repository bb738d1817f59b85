' Builds one heat input summary value record for each unit/stack/pipe that has a heat monitoring
' method in the quarter, and appends it to the emissions report. The quarter total comes from
' time-weighted hourly heat input values. Year-to-date and ozone-season-to-date totals add the
' previous quarter's stored summary, which is looked up only from the second quarter onward. The
' monitoring plan's reporting flags decide which to-date totals are written.
Option Explicit On
Option Strict On

Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep.SummaryValues

  ''' <summary>
  ''' Class that performs computations to generate Summary Value record for Heat Input (Code 11 or 2.4)
  ''' </summary>
  Public Class HeatInput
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
        ' VB's And evaluates both sides, so every location is processed even after one returns
        ' False; the overall result is False if any call returned False.
        rc = rc And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, history, reportHourlyData, emissionsData)
      Next usp

      Return rc

    End Function

    ''' <summary>
    ''' Generate Summary Value record for one USP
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

      Dim reportingQuarterInput As Decimal = 0D
      Dim ozoneSeasonInput As Decimal = 0D

      ' If reporting heat input for this location for this quarter...
      If Not usp.IsMonMethodDefined_(MonMethodCategory.HEAT, firstDateInQuarter, lastDateInThisQuarter) Then
        ' Locations without a heat method in the quarter get no record and leave the result
        ' unchanged.
        Return rc
      End If

      Dim summarizedResults As General.SummarizedResults = Nothing

      ' Calculate total quarter heat input
      rc = rc And General.SummarizeDHVRecords(usp, emissionsData, DerivedHourlyParameterCodeType.HI, summarizedResults)
      ' Each hour's heat input is weighted by operating time, and the quarter sum is rounded to a
      ' whole number with midpoints away from zero; e.g. 100 at 0.5 h plus 120 at 1.0 h gives 170.
      reportingQuarterInput += Decimal.Round(summarizedResults.ValueTimeWeightedSum, 0, MidpointRounding.AwayFromZero)
      ozoneSeasonInput += Decimal.Round(summarizedResults.OzoneValueTimeWeightedSum, 0, MidpointRounding.AwayFromZero)

      ' To-date totals start from this quarter's figures; in the first quarter nothing is added,
      ' so they equal the quarter figures.
      Dim yearToDateInput As Decimal = reportingQuarterInput
      Dim ozoneSeasonToDateInput As Decimal = ozoneSeasonInput

      ' Get prior-quarter record if available
      If CalendarRoutines.GetQuarterNumber(firstDateInQuarter) > 1 Then
        ' Get prior-quarter record from official data store
        Dim histKey As String = HistorySummaryData.AssembleKey(mp.ORISCode_, usp.ID_, firstDateInPriorQuarter, SummaryValueParameterCodeType.HEAT)
        Dim hsvd As HistorySummaryData = Nothing
        If (history.SummaryData.TryGetValue(histKey, hsvd)) Then
          ' A stored record with no annual or ozone total adds zero, and a missing prior record
          ' adds nothing, leaving the to-date values at this quarter's figures.
          yearToDateInput += hsvd.AnnualTotal.GetValueOrDefault()
          ozoneSeasonToDateInput += hsvd.OzoneSeasonTotal.GetValueOrDefault()
        End If
      End If

      ' Create new Summary Value data record
      Dim svd As New SummaryValueData()
      svd.UnitStackPipeID_ = usp.ID_
      svd.ParameterCode = SummaryValueParameterCodeType.HEAT
      ' The quarter value is already a whole number, so this rounding only sets the number of
      ' decimal places shown in the text.
      svd.CurrentReportingPeriodTotal = (Decimal.Round(reportingQuarterInput, 0)).ToString()
      If mp.ReportsAnnualSummaryValues_ Then
        svd.YearToDateTotal = (Decimal.Round(yearToDateInput, 0)).ToString()
      End If
      If mp.ReportsOzoneSeasonSummaryValues_ Then
        svd.OzoneSeasonToDateTotal = (Decimal.Round(ozoneSeasonToDateInput, 0)).ToString()
      End If
      emissionsData.SummaryValueData.Add(svd)

      Return rc

    End Function

  End Class

End Namespace
