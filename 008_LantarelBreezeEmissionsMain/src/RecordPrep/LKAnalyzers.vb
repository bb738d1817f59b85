Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.EmissionsMain.UtilityFuncs
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep

  Public Class LKAnalyzers


#Region "Constructors"

    Private Sub New()
    End Sub

#End Region


    ''' <summary>
    ''' Modify daily cal CIDs when a LKAnalyzer usage period is in effect.
    ''' </summary>
    ''' <param name="mp"></param>
    ''' <param name="firstDateInQuarter"></param>
    ''' <param name="dailyTestData"></param>
    ''' <param name="listOfLKUsagePeriods">List of LKAnalyer usage periods that are valid this quarter.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ModifyCalRecords(ByVal mp As MonitoringPlan, _
                                            ByVal firstDateInQuarter As DateTime, _
                                            ByVal dailyTestData As IList(Of XmlEmissions.DailyTestSummaryData), _
                                            ByVal listOfLKUsagePeriods As IList(Of ILKAnalyzerUsagePeriod)) _
             As Boolean

      Dim success As Boolean = True

      Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      ' With no usage periods there is nothing to change, which counts as success.
      If listOfLKUsagePeriods Is Nothing OrElse listOfLKUsagePeriods.Count = 0 Then
        Return True
      End If

      ' No daily tests also means nothing to change.
      If dailyTestData.Count = 0 Then
        Return True
      End If

      ' Filter the usage periods to only include usage periods that intersect this quarter.
      For Each lkp As ILKAnalyzerUsagePeriod In listOfLKUsagePeriods

        ' The overlap test is inclusive at both ends, so a period that starts before or ends after
        ' the quarter still applies. Matching later uses the period's own dates, not the
        ' quarter's.
        If lkp.FirstDateHour <= lastDateInQuarter AndAlso _
           lkp.LastDateHour >= firstDateInQuarter AndAlso _
           mp.IsLKUsagePeriodValid(lkp) Then

          ' Periods are applied in list order, and each one edits the daily test records in place.
          success = success And ChangeCIDsForOneLKPeriod(mp, firstDateInQuarter, dailyTestData, lkp)

        End If

      Next

      Return success

    End Function


    ''' <summary>
    ''' Find daily test records for the Original CID; and change CID to Like-kind CID.
    ''' </summary>
    ''' <param name="mp"></param>
    ''' <param name="firstDateInQuarter"></param>
    ''' <param name="dailyTestData"></param>
    ''' <param name="lkp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ChangeCIDsForOneLKPeriod(ByVal mp As MonitoringPlan, _
                                                     ByVal firstDateInQuarter As DateTime, _
                                                     ByVal dailyTestData As IList(Of XmlEmissions.DailyTestSummaryData), _
                                                     ByVal lkp As ILKAnalyzerUsagePeriod) _
             As Boolean

      Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim count As Integer

      For Each dtd As XmlEmissions.DailyTestSummaryData In dailyTestData
        ' Only calibration tests are reassigned. Other test types keep their component.
        If dtd.TestTypeCode = TestTypeCodeType.CAL Then
          ' A match needs the original CID, the same unit/stack ID, and a test time inside the
          ' period, with both ends inclusive.
          If dtd.CID_ = lkp.OriginalCID AndAlso _
            dtd.UnitStackPipeID_ = lkp.UnitStackID AndAlso _
            dtd.DateHourMinute_ >= lkp.FirstDateHour AndAlso _
            dtd.DateHourMinute_ <= lkp.LastDateHour Then

            dtd.ComponentID = lkp.LikeKindCID()
            count += 1
          End If
        End If
      Next

      ' A message is raised only when at least one cal was changed.
      If count > 0 Then
        RaiseMessage(SeverityLevel.Information, "BEM-0926", String.Format("Replaced CID '{0}' with '{1}' for {2} daily cals from {3} thru {4}.", lkp.OriginalCID, lkp.LikeKindCID, count, lkp.FirstDateHour, lkp.LastDateHour))
      End If

      ' Always True. Finding no matching cals is not a failure.
      Return True

    End Function

  End Class

End Namespace
