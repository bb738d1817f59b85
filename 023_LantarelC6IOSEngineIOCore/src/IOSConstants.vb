Module IOSConstants
    Public Const cDefaultChannelRefreshFrequency As Integer = 10000

#Region "wwwwwwwwwwwwwwwwwwwItems previously located in IOServerProcesswwwwwwwwwwwwwwwwwwwwwwwwwwwwwwwwwwwww"
    'Message/Interval scheduling sequences
    Public Const cIntervalSequence_ChannelDump As Integer = 1201 'm_dasClock.GetElapsedTimeSeconds

    Public Const cChannelDumpFrequencySeconds As Integer = 5

    'Message/Interval scheduling sequences
    Public Const clngIntervalSequence_CheckDeviceClocks As Integer = 1150

    'Message/Interval scheduling frequencies
    Public Const clngWatchdogCheckFrequency As Integer = 5
    Public Const cWriteCurrentHealthTimeout As Integer = 21 'We call it 21 because it needs to check after the watchdog
    Public Const clngCheckIOCommandMsgsFrequency As Integer = 2000
    Public Const clngDeviceClockCheckFrequency As Integer = 5
    Public Const clngReadAuditDefinitionsOffset As Integer = 2220
#End Region
End Module
