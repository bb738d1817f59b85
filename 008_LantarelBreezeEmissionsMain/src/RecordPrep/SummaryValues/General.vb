' Accumulates hourly figures from an emissions report into running totals that the summary value
' builders turn into quarterly and to-date records. Both summarizers scan every hourly operating
' record and keep only hours with positive operating time that belong to the given
' unit/stack/pipe. Each qualifying value is added to the overall totals and, when the hour's date
' falls in the ozone season, also to separate ozone totals. Each call replaces the caller's
' results object, so a result must be read before summarizing again.
Option Explicit On
Option Strict On

Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep.SummaryValues

  Friend Class General

#Region "Classes and Types"
    ''' <summary>
    ''' Running totals filled by the summarizers; when no hour qualifies, every sum and count stays
    ''' at zero.
    ''' </summary>
    Public Class SummarizedResults
      Public ValueSum As Decimal
      ''' <summary>
      ''' Sum of each value multiplied by its hour's operating time, e.g. 100 at 0.5 plus 120 at 1.0
      ''' gives 170.
      ''' </summary>
      Public ValueTimeWeightedSum As Decimal
      Public ValueCount As Integer
      Public OzoneValueSum As Decimal
      Public OzoneValueTimeWeightedSum As Decimal
      Public OzoneValueCount As Integer

      Public Sub New()

      End Sub
    End Class
#End Region

#Region "Public Methods"

    Friend Shared Function SummarizeDHVRecords(usp As IUnitStackPipe, _
                                               emissionsData As Emissions, _
                                               paramCode As DerivedHourlyParameterCodeType, _
                                               ByRef results As SummarizedResults _
                                               ) As Boolean

      Dim rc As Boolean = True

      results = New SummarizedResults()

      ' Loop thru the HODs grabbing the DHVs for the specified parameter code
      For Each hod As XmlEmissions.HourlyOperatingData In emissionsData.HourlyOperatingData
        Dim opTime As Decimal = hod.OperatingTime.GetValueOrDefault()

        If opTime > 0D AndAlso hod.UnitStackPipeID_ = usp.ID_ Then
          ' Then iterate thru the DHV array accumulating values for the specified parameter code
          For Each dhv As DerivedHourlyValueData In hod.DerivedHourlyValueData
            If dhv.ParameterCode = paramCode Then
              ' A derived value with no adjusted value counts as zero but still increases the
              ' count.
              Dim adjustedValue As Decimal = dhv.AdjustedHourlyValue_.GetValueOrDefault()

              results.ValueSum += adjustedValue
              results.ValueTimeWeightedSum += (adjustedValue * opTime)
              results.ValueCount += 1

              If CalendarRoutines.IsOzoneSeason(hod.Date) Then
                results.OzoneValueSum += adjustedValue
                results.OzoneValueTimeWeightedSum += (adjustedValue * opTime)
                results.OzoneValueCount += 1
              End If

            End If
          Next dhv
        End If

      Next hod

      Return rc

    End Function

    Friend Shared Function SummarizeHODRecords(usp As IUnitStackPipe, _
                                               emissionsData As Emissions, _
                                               ByRef results As SummarizedResults _
                                               ) As Boolean

      Dim rc As Boolean = True

      results = New SummarizedResults()

      ' Loop thru the HODs 
      For Each hod As XmlEmissions.HourlyOperatingData In emissionsData.HourlyOperatingData
        Dim opTime As Decimal = hod.OperatingTime.GetValueOrDefault()

        If opTime > 0D AndAlso hod.UnitStackPipeID_ = usp.ID_ Then
          ' Here the value summed is the operating time itself, so ValueSum is total operating
          ' time and ValueCount the number of operating hours.
          results.ValueSum += opTime
          results.ValueCount += 1

          If CalendarRoutines.IsOzoneSeason(hod.Date) Then
            results.OzoneValueSum += opTime
            results.OzoneValueCount += 1
          End If

        End If
      Next hod

      Return rc

    End Function

#End Region

  End Class

End Namespace
