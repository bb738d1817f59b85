' Holds the fixed strings for realtime I/O command messages: the message class label, the root
' element name "Command" with its attribute names, and a set of command names.
Imports VB = Microsoft.VisualBasic

Module ZZIOCommandConstants

#Region "Constants"

    ''' <summary>
    ''' The message class label is upper case, unlike the mixed-case element name and lower-case
    ''' attribute names below.
    ''' </summary>
    Public Const cstrRealtimeMessageClass_C6IOCommand As String = "C6IOCOMMAND"

    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_RootElement As String = "Command"

    ''' <summary>
    ''' All attribute names are lower case, so any case-sensitive lookup must use them exactly as
    ''' written.
    ''' </summary>
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_Action As String = "action"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_ID As String = "id"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_Value As String = "value"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_Priority As String = "priority"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_Desc As String = "desc"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_SourceID As String = "sourceid"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_Channels As String = "channels"

    Public Const cstrIOSCommand_WriteToChannel As String = "WriteToChannel"
    ''' <summary>
    ''' The name says Read, but the value is "RefreshAllData", and code using this constant gets
    ''' that string.
    ''' </summary>
    Public Const cstrIOSCommand_ReadAllData As String = "RefreshAllData"
    Public Const cstrIOSCommand_RecreateAllAlarms As String = "RecreateAllAlarms"
    Public Const cstrIOSCommand_RefreshSelectedChannels As String = "RefreshSelectedChannels"

    Public Const cstrIOSCommand_EraseHDRForDevice As String = "EraseHDRForDevice"
    Public Const cstrIOSCommand_SetDeviceSimulationMode As String = "SetDeviceSimulationMode"
    ''' <summary>
    ''' Despite its name, this holds a different string, "SetDeviceToRandomMode", than the constant
    ''' above.
    ''' </summary>
    Public Const cstrIOSCommand_SetDeviceSimulationMode2 As String = "SetDeviceToRandomMode"
    Public Const cstrIOSCommand_ReadIOAuditDefinitions As String = "ReadIOAuditDefinitions"
    Public Const cstrIOSCommand_StartIOAudit As String = "StartIOAudit"
    Public Const cstrIOSCommand_StopIOAudit As String = "StopIOAudit"
    Public Const cstrIOSCommand_StopAllIOAudits As String = "StopAllIOAudits"

#End Region

End Module
