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

  ''' <summary>
  ''' Severity of an application error that needs a response (the INI wrapper's load failure).
  ''' </summary>
  Public Const msgAppErrorResponseRequired As Lantarel.C6.Messages.SeverityLevel = Lantarel.C6.Messages.SeverityLevel.Error

  ''' <summary>
  ''' Element names of the I/O audit XML (the audit group info and the audit data points).
  ''' </summary>
  Public Class CedarElementNames
    Public Const AuditInfo As String = "AuditInfo"
    Public Const Desc As String = "Desc"
    Public Const CallerSourceID As String = "CallerSourceID"
    Public Const IOChannel As String = "IOChannel"
    Public Const IO As String = "IO"
    Public Const IOX As String = "IOX"
    Public Const TextValue As String = "TextValue"
  End Class

  ''' <summary>
  ''' Attribute names of the IOChannel elements.
  ''' </summary>
  Public Class AttributeNames
    Public Const id As String = "id"
    Public Const name As String = "name"
    Public Const unitid As String = "unitid"
  End Class

End Module
