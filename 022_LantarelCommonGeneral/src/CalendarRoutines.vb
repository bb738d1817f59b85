Namespace Lantarel.Common.General
    ''' <summary>
    ''' Calendar quarters, hours in a quarter, the ozone season (May through September) and
    ''' integral times.
    ''' </summary>
    Public Module CalendarRoutines

        Public Function GetFirstDateInQuarter(ByVal anyDateInQuarter As Date) As Date
            Return New Date(anyDateInQuarter.Year, (GetQuarterNumber(anyDateInQuarter) - 1) * 3 + 1, 1)
        End Function

        Public Function GetLastDateInQuarter(ByVal anyDateInQuarter As Date) As Date
            Return GetFirstDateInQuarter(anyDateInQuarter).AddMonths(3).AddDays(-1)
        End Function

        ''' <summary>
        ''' The last hour of the quarter, e.g. 31 March 23:00.
        ''' </summary>
        Public Function GetLastDateTimeInQuarter(ByVal anyDateInQuarter As Date) As Date
            Return GetFirstDateInQuarter(anyDateInQuarter).AddMonths(3).AddHours(-1)
        End Function

        Public Function GetFirstDateInPreviousQuarter(ByVal anyDateInQuarter As Date) As Date
            Return GetFirstDateInQuarter(anyDateInQuarter).AddMonths(-3)
        End Function

        Public Function GetQuarterNumber(ByVal anyDateInQuarter As Date) As Integer
            Return (anyDateInQuarter.Month - 1) \ 3 + 1
        End Function

        Public Function GetHoursInQuarter(ByVal anyDateInQuarter As Date) As Integer
            Dim FirstDate As Date = GetFirstDateInQuarter(anyDateInQuarter)
            Return CInt(FirstDate.AddMonths(3).Subtract(FirstDate).TotalHours)
        End Function

        ''' <summary>
        ''' The start of the integral period of intervalSeconds (counted from midnight) that holds
        ''' time; with roundUp, a time that is not integral moves on to the next period.
        ''' </summary>
        Public Function CurrentIntegralTime(ByVal time As Date, ByVal intervalSeconds As Integer, ByVal roundUp As Boolean) As Date
            Dim IntervalTicks As Long = intervalSeconds * TimeSpan.TicksPerSecond
            Dim TicksInDay As Long = time.TimeOfDay.Ticks
            Dim Integral As Date = time.Date.AddTicks(TicksInDay - TicksInDay Mod IntervalTicks)
            If roundUp AndAlso Integral <> time Then Integral = Integral.AddTicks(IntervalTicks)
            Return Integral
        End Function

        Public Function IsOzoneSeason(ByVal anyDate As Date) As Boolean
            Return anyDate.Month >= 5 AndAlso anyDate.Month <= 9
        End Function

        Public Function OzoneSeasonStartDate(ByVal year As Integer) As Date
            Return New Date(year, 5, 1)
        End Function

        ''' <summary>
        ''' The last hour of the ozone season, 30 September 23:00.
        ''' </summary>
        Public Function OzoneSeasonEndDate(ByVal year As Integer) As Date
            Return New Date(year, 9, 30, 23, 0, 0)
        End Function

    End Module
End Namespace
