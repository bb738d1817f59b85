''' <summary>
''' Gathers the fixed strings of an IO command realtime message: the message class text, the Command
''' root element with its attribute names, and the set of command names. The module has no access
''' modifier, so it is Friend, and these Const values are compiled into callers within the same
''' assembly.
''' </summary>
Module ZZIOCommandConstants
    '------------------------------------------------------------------------------------------
    'Table related
    '------------------------------------------------------------------------------------------
    'Realtime Message
    Public Const cstrRealtimeMessageClass_C6IOCommand As String = "C6IOCOMMAND"

    'Root Element
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_RootElement As String = "Command"

    'Node Attributes
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_Action As String = "action"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_ID As String = "id"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_Value As String = "value"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_Priority As String = "priority"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_Desc As String = "desc"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_SourceID As String = "sourceid"
    Public Const cstrDBXValueNodeName_RealtimeMsg_IOCmd_Attr_Channels As String = "channels"
    '------------------------------------------------------------------------------------------
    'Field related
    '------------------------------------------------------------------------------------------
    'The commands
    Public Const cstrIOSCommand_WriteToChannel As String = "WriteToChannel"
    ''' <summary>
    ''' The identifier says ReadAllData, but the text it holds is RefreshAllData; code that uses it
    ''' gets the value, not the name.
    ''' </summary>
    Public Const cstrIOSCommand_ReadAllData As String = "RefreshAllData"
    Public Const cstrIOSCommand_RecreateAllAlarms As String = "RecreateAllAlarms"
    Public Const cstrIOSCommand_RefreshSelectedChannels As String = "RefreshSelectedChannels"
    Public Const cstrIOSCommand_EraseHDRForDevice As String = "EraseHDRForDevice"
    Public Const cstrIOSCommand_SetDeviceSimulationMode As String = "SetDeviceSimulationMode"
    ''' <summary>
    ''' Despite its 2 suffix, this holds SetDeviceToRandomMode, a command string distinct from
    ''' SetDeviceSimulationMode.
    ''' </summary>
    Public Const cstrIOSCommand_SetDeviceSimulationMode2 As String = "SetDeviceToRandomMode"
    Public Const cstrIOSCommand_ReadIOAuditDefinitions As String = "ReadIOAuditDefinitions"
    Public Const cstrIOSCommand_StartIOAudit As String = "StartIOAudit"
    Public Const cstrIOSCommand_StopIOAudit As String = "StopIOAudit"
    ''' <summary>
    ''' StopAllIOAudits and StopIOAudit are separate command strings, one per constant.
    ''' </summary>
    Public Const cstrIOSCommand_StopAllIOAudits As String = "StopAllIOAudits"
End Module
