''' <summary>
''' Module members are Shared and can be used unqualified anywhere in this namespace.
''' </summary>
Friend Module ZZRGCommandConstants

    '
    ' RG Command (DBX) result fields
    '
    Public Const cstrRGCmdResult_InProgress As String = "INPROGRESS"
    Public Const cstrRGCmdResult_Failed As String = "FAILED"
    Public Const cstrRGCmdResult_Success As String = "SUCCESS"

    '
    ' Command names to be present in the Command XML received in the RealtimeData table
    '
    Public Const cstrRGCommand_RunReport As String = "RunReport"

    '
    ' MessageClass to be set for realtime messages replicated by the DNA
    '
    Public Const cstrRealtimeMessageClass_C5RGCommand As String = "C5RGCOMMAND"

    '
    ' Name of Command (DBX) XML elements
    '
    Public Const cstrDBXValueNodeName_RealtimeMsg_RGCmd_RootElement As String = "Command"
    ''' <summary>
    ''' XML attribute names are case-sensitive, so these lowercase names must match the command XML
    ''' exactly.
    ''' </summary>
    Public Const cstrDBXValueNodeName_RealtimeMsg_RGCmd_Attr_Action As String = "action"
    Public Const cstrDBXValueNodeName_RealtimeMsg_RGCmd_Attr_CmdLine As String = "cmdline"

End Module
