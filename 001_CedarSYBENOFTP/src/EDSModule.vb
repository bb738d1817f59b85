Option Strict On
Option Explicit On

Module EDSModule

    ''' <summary>
    ''' True when the text is a date written as yyyyMMdd (eight digits, a real calendar day), such
    ''' as "20240229"; "20230229" or "2024-2-1" give False. Only checks; nothing is converted.
    ''' </summary>
    Public Function IS_YYYYMMDD_STR_CheckingOnly(ByVal strDate As String) As Boolean
        Dim dtm As Date
        Return Date.TryParseExact(strDate, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtm)
    End Function

End Module
