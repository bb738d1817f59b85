' Rounds a DateTime to a boundary of a fixed-length interval, counted in whole seconds from that
' day's midnight. It can return the boundary that contains the time, the one after it or the one
' before it. CalculateIntegralTime does all the work; the two obsolete functions only turn their
' older parameters into an IntegralTimeDirection and forward to it. RunUnitTests checks all three
' directions against one fixed time for a range of interval lengths, and NowLocal returns the
' local clock time.
Option Strict On
Option Explicit On

Public Class ZZDateMethods
    ''' <summary>
    ''' The private constructor keeps callers from creating instances, so every member is reached
    ''' through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    Shared Sub New()
    End Sub


    ''' <summary>
    ''' Conditional("DEBUG") makes the compiler drop calls to this method from builds without the
    ''' DEBUG symbol, and Debug.Assert is itself a debug-only check, so these tests cost nothing in
    ''' release builds. Every case uses 4:09:17 PM, which is 58157 seconds after midnight. The
    ''' expected strings are read in month/day/year order by DateTime.Parse under the current
    ''' culture.
    ''' </summary>
    <Conditional("DEBUG")>
    Public Shared Sub RunUnitTests()
        '************************************************************************************************************
        'Integral time > present time
        '************************************************************************************************************
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 2, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:09:18 PM"), "ZZ-0033")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 15, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:09:30 PM"), "ZZ-0034")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 30, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:09:30 PM"), "ZZ-0035")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 60, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:10:00 PM"), "ZZ-0036")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 120, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:10:00 PM"), "ZZ-0037")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 240, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:12:00 PM"), "ZZ-0038")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 300, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:10:00 PM"), "ZZ-0039")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 360, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:12:00 PM"), "ZZ-0040")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 600, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:10:00 PM"), "ZZ-0041")
        ' For 900 seconds, 58157 \ 900 is 64, so the containing boundary is 64 × 900 = 57600 (4:00
        ' PM) and the next one is 65 × 900 = 58500, which is 4:15 PM.
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 900, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:15:00 PM"), "ZZ-0042")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 1200, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:20:00 PM"), "ZZ-0043")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 1800, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 4:30:00 PM"), "ZZ-0044")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 3600, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 5:00:00 PM"), "ZZ-0045")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 7200, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/23/2013 6:00:00 PM"), "ZZ-0046")
        ' An interval of 43200 gives index 1 (noon), and the next index, 2, lands 86400 seconds
        ' after midnight, so the result rolls over to midnight of the following day.
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 43200, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/24/2013"), "ZZ-0047")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 86400, IntegralTimeDirection.NextIntegral) = DateTime.Parse("9/24/2013"), "ZZ-0048")

        '************************************************************************************************************
        'Integral time = present time
        '************************************************************************************************************
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 2, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:09:16 PM"), "ZZ-0049")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 15, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:09:15 PM"), "ZZ-0050")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 30, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:09:00 PM"), "ZZ-0051")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 60, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:09:00 PM"), "ZZ-0052")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 120, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:08:00 PM"), "ZZ-0053")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 240, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:08:00 PM"), "ZZ-0054")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 300, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:05:00 PM"), "ZZ-0055")
        ' Interval lengths need not divide an hour evenly: 58157 \ 360 is 161, and 161 × 360 =
        ' 57960 seconds is 4:06 PM.
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 360, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:06:00 PM"), "ZZ-0056")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 600, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:00:00 PM"), "ZZ-0057")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 900, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:00:00 PM"), "ZZ-0058")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 1200, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:00:00 PM"), "ZZ-0059")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 1800, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:00:00 PM"), "ZZ-0060")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 3600, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:00:00 PM"), "ZZ-0061")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 7200, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 4:00:00 PM"), "ZZ-0062")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 43200, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013 12:00:00 PM"), "ZZ-0063")
        ' With a whole-day interval the index is 0, so the current boundary is the same day's
        ' midnight.
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 86400, IntegralTimeDirection.CurrentIntegral) = DateTime.Parse("9/23/2013"), "ZZ-0064")

        '************************************************************************************************************
        'Integral time < present time
        '************************************************************************************************************
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 2, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 4:09:14 PM"), "ZZ-0065")
        ' The previous boundary is one interval before the containing one, not the boundary at or
        ' below the time: for 15 seconds the containing boundary is 4:09:15, so the result is
        ' 4:09:00.
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 15, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 4:09:00 PM"), "ZZ-0066")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 30, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 4:08:30 PM"), "ZZ-0067")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 60, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 4:08:00 PM"), "ZZ-0068")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 120, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 4:06:00 PM"), "ZZ-0069")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 240, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 4:04:00 PM"), "ZZ-0070")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 300, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 4:00:00 PM"), "ZZ-0071")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 360, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 4:00:00 PM"), "ZZ-0072")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 600, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 3:50:00 PM"), "ZZ-0073")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 900, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 3:45:00 PM"), "ZZ-0074")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 1200, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 3:40:00 PM"), "ZZ-0075")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 1800, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 3:30:00 PM"), "ZZ-0076")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 3600, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 3:00:00 PM"), "ZZ-0077")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 7200, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013 2:00:00 PM"), "ZZ-0078")
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 43200, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/23/2013"), "ZZ-0079")
        ' Index 0 minus 1 gives -86400 seconds, so the previous whole-day boundary is midnight of
        ' the day before.
        Debug.Assert(CalculateIntegralTime(DateTime.Parse("9/23/2013 4:09:17 PM"), 86400, IntegralTimeDirection.PreviousIntegral) = DateTime.Parse("9/22/2013"), "ZZ-0080")
    End Sub


    ''' <summary>
    ''' Kept only as a forwarder; the result is the same as CalculateIntegralTime with NextIntegral.
    ''' </summary>
    <Obsolete("Superseded by CalculateIntegralTime.")>
    <DebuggerStepThrough()> _
    Public Shared Function NextIntegralTime(ByVal theTime As DateTime, intervalLength As Integer) As DateTime
        Return CalculateIntegralTime(theTime, intervalLength, IntegralTimeDirection.NextIntegral)
    End Function


    <Obsolete("Superseded by CalculateIntegralTime.")>
    <DebuggerStepThrough()> _
    Public Shared Function CurrentIntegralTime(ByVal theTime As DateTime, intervalLength As Integer, Optional getPreviousIntervalTime As Boolean = False) As DateTime
        ' True selects the boundary before the one containing the time, and False selects the
        ' containing boundary; this function has no way to ask for the next one.
        If getPreviousIntervalTime Then
            Return CalculateIntegralTime(theTime, intervalLength, IntegralTimeDirection.PreviousIntegral)
        Else
            Return CalculateIntegralTime(theTime, intervalLength, IntegralTimeDirection.CurrentIntegral)
        End If
    End Function


    ''' <summary>
    ''' CalculateIntegralTime tests only the sign of these values, so -1, 0 and 1 matter only in
    ''' being negative, zero and positive.
    ''' </summary>
    Public Enum IntegralTimeDirection
        PreviousIntegral = -1
        CurrentIntegral = 0
        NextIntegral = 1
    End Enum


    '************************************************************************************************************
    'This should be C6Base.Utils.DateMethods
    '************************************************************************************************************
    <DebuggerStepThrough()> _
    Public Shared Function CalculateIntegralTime(ByVal theTime As DateTime, intervalLength As Integer, timeDirection As IntegralTimeDirection) As DateTime
        Dim iIndex As Integer

        ' Seconds since midnight are built from Hour, Minute and Second alone, so milliseconds and
        ' smaller parts are dropped. Integer division (\) then floors the count to the index of
        ' the interval that contains the time, and a time exactly on a boundary is its own current
        ' boundary. An intervalLength of zero makes this division throw DivideByZeroException.
        iIndex = (theTime.Hour * 3600 + theTime.Minute * 60 + theTime.Second) \ intervalLength
        ' The enum is compared by its numeric value, so any positive or negative number cast to
        ' IntegralTimeDirection behaves like NextIntegral or PreviousIntegral.
        If timeDirection > 0 Then
            'Get next integral
            iIndex += 1
        ElseIf timeDirection < 0 Then
            'Get previous integral
            iIndex -= 1
        Else
            'Get current integral
        End If

        ' theTime.Date is the same day at midnight, and adding index × length seconds rebuilds the
        ' boundary. AddSeconds is not held to that day, so index -1, or an index past the day's
        ' end, moves the result into the previous or next day.
        Return theTime.Date.AddSeconds(iIndex * intervalLength)
    End Function


    <DebuggerStepThrough()> _
    Public Shared Function NowLocal() As DateTime
        ' Returns the machine's local clock time, not UTC.
        Return DateTime.Now
    End Function
End Class
