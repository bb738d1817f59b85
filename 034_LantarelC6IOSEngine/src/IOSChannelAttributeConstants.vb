Option Strict Off
Option Explicit On

''' <summary>
''' List of ChannelAttributeIDs
''' The value must match the one stored on Protocode (integer portion of the config item) or store local
''' </summary>
''' <remarks>Stay in alpha character range 48-122</remarks>
Friend Module IOSChannelAttributeConstants

#Region "     Attribute Name Select functions"

    ''' <summary>
    ''' Values must equal the names stored in configuration, so editing the text of one breaks
    ''' the match, while renaming the constant does not. All use uppercase letters (codes
    ''' 65-90), inside the 48-122 range. Spaces or hyphens would fall outside it.
    ''' </summary>
    Public Const ChannelAttribute_Watchdog As String = "WATCHDOG"

    'Integer selector
    Public Const ChannelAttribute_VMC As String = "VMC"
    'Long selector
    Public Const ChannelAttribute_HDR As String = "HDR"
    Public Const ChannelAttribute_CalHDR As String = "CALHDR"

    Public Const ChannelAttribute_JulianHDR As String = "JULIANHDR"
    Public Const ChannelAttribute_VMCHDR As String = "VMCHDR"

    ''' <summary>
    ''' Every READ field below, except the two SETDASCLOCK/SETDAHSCLOCK variants, has a WRITE
    ''' twin with the same suffix.
    ''' </summary>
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
    ''' <summary>
    ''' DAHS rather than DAS keeps this value distinct from the one above. Making them equal
    ''' would merge the two channels.
    ''' </summary>
    Friend Const ChannelAttribute_ReadSecondSetDASClock2 As String = "READSECONDSETDAHSCLOCK" 'For Read Sequence [RS] that needs to have 2 channels available (one for the delay beyond the DAHS clock, the other is for the even)
    Public Const ChannelAttribute_WriteYYYY As String = "WRITEYYYY"
    Public Const ChannelAttribute_WriteYY As String = "WRITEYY"

    Public Const ChannelAttribute_WriteMMDD As String = "WRITEMMDD"
    Public Const ChannelAttribute_WriteHHMM As String = "WRITEHHMM"
    Public Const ChannelAttribute_WriteMonth As String = "WRITEMONTH"
    Public Const ChannelAttribute_WriteDay As String = "WRITEDAY"
    Public Const ChannelAttribute_WriteHour As String = "WRITEHOUR"
    Public Const ChannelAttribute_WriteMinute As String = "WRITEMINUTE"
    Public Const ChannelAttribute_WriteSecond As String = "WRITESECOND"

    Public Const ChannelAttribute_SetClock As String = "SETCLOCK" 'this replaces the above as it takes a value of 1 = ON, 0 = OFF and a clock period defined in the dataObject.
    Public Const ChannelAttribute_WriteESCClock As String = "WRITEESCCLOCK"
    Public Const ChannelAttribute_EraseHDR As String = "ERASEHDR"

    ''' <summary>
    ''' No other name here starts with ALARM, so a starts-with test on this text matches none of
    ''' them.
    ''' </summary>
    Public Const ChannelAttribute_AlarmPrefix As String = "ALARM"

#End Region


End Module
