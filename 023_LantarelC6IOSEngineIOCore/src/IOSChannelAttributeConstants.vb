''' <summary>
''' Holds the upper-case text keywords that mark a channel's attributes. They fall into groups:
''' watchdog and VMC markers; HDR variants whose CALHDR, JULIANHDR and VMCHDR names match the flags
''' of ChannelHDRUsageType; READ keywords for date and time parts such as year, month-day or
''' hour-minute; matching WRITE keywords plus clock-setting ones; ERASEHDR; and ALARM, which is a
''' prefix rather than a full keyword. Two clock keywords differ only by an inserted H,
''' READSECONDSETDASCLOCK and READSECONDSETDAHSCLOCK, and the second is Friend, so only this
''' assembly can see it.
''' </summary>
Module IOSChannelAttributeConstants
    Public Const ChannelAttribute_Watchdog As String = "WATCHDOG"
    Public Const ChannelAttribute_VMC As String = "VMC"
    Public Const ChannelAttribute_HDR As String = "HDR"
    Public Const ChannelAttribute_CalHDR As String = "CALHDR"
    Public Const ChannelAttribute_JulianHDR As String = "JULIANHDR"
    Public Const ChannelAttribute_VMCHDR As String = "VMCHDR"
    Public Const ChannelAttribute_ReadYYYY As String = "READYYYY"
    Public Const ChannelAttribute_ReadYY As String = "READYY"
    Public Const ChannelAttribute_ReadMMDD As String = "READMMDD"
    Public Const ChannelAttribute_ReadHHMM As String = "READHHMM"
    Public Const ChannelAttribute_ReadMonth As String = "READMONTH"
    Public Const ChannelAttribute_ReadDay As String = "READDAY"
    Public Const ChannelAttribute_ReadHour As String = "READHOUR"
    Public Const ChannelAttribute_ReadMinute As String = "READMINUTE"
    Public Const ChannelAttribute_ReadSecond As String = "READSECOND"
    Public Const ChannelAttribute_ReadSecondSetDASClock As String = "READSECONDSETDASCLOCK"
    Friend Const ChannelAttribute_ReadSecondSetDASClock2 As String = "READSECONDSETDAHSCLOCK"
    Public Const ChannelAttribute_WriteYYYY As String = "WRITEYYYY"
    Public Const ChannelAttribute_WriteYY As String = "WRITEYY"
    Public Const ChannelAttribute_WriteMMDD As String = "WRITEMMDD"
    Public Const ChannelAttribute_WriteHHMM As String = "WRITEHHMM"
    Public Const ChannelAttribute_WriteMonth As String = "WRITEMONTH"
    Public Const ChannelAttribute_WriteDay As String = "WRITEDAY"
    Public Const ChannelAttribute_WriteHour As String = "WRITEHOUR"
    Public Const ChannelAttribute_WriteMinute As String = "WRITEMINUTE"
    Public Const ChannelAttribute_WriteSecond As String = "WRITESECOND"
    Public Const ChannelAttribute_SetClock As String = "SETCLOCK"
    Public Const ChannelAttribute_WriteESCClock As String = "WRITEESCCLOCK"
    Public Const ChannelAttribute_EraseHDR As String = "ERASEHDR"
    Public Const ChannelAttribute_AlarmPrefix As String = "ALARM"
End Module
