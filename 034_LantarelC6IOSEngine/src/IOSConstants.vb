Option Strict On
Option Explicit On

''' <summary>
''' Constants / Enumerations
''' </summary>
''' <remarks></remarks>
Friend Module IOSConstants

    Public Const cDefaultChannelRefreshFrequency As Integer = 10000
    Public Const cChannelDumpFrequencySeconds As Integer = 5 'used for channel 1201 and 1202, with test_loop 12300 and 12301

    ''' <summary>
    ''' Matches the channel 1201 named in the dump frequency comment above, so keep the two in
    ''' step.
    ''' </summary>
    Public Const cIntervalSequence_ChannelDump As Integer = 1201
    Public Const clngIntervalSequence_CheckDeviceClocks As Integer = 1150
    Public Const clngWatchdogCheckFrequency As Integer = 5
    Public Const cWriteCurrentHealthTimeout As Integer = 21

    ''' <summary>
    ''' 2000 ms gives a two-second check interval.
    ''' </summary>
    Public Const clngCheckIOCommandMsgsFrequency As Integer = 2000 'how sensitive we will be to the messages inbound to the IOSEngine from other modules (in msec)
    Public Const clngDeviceClockCheckFrequency As Integer = 5

    Public Const clngReadAuditDefinitionsOffset As Integer = 2220

End Module
