Option Strict On
Option Explicit On
Option Infer Off

' Class to hold error info
Public Class CDSMessageInfo
    Private intCategory As Integer
    Private strSourceRoutine As String
    Private strCode As String
    Private strDetails As String

    Public Sub New()

        ' Strings start empty rather than Nothing, so the properties return text until explicitly
        ' set otherwise.
        intCategory = CDSMessageTypes.Information
        strSourceRoutine = ""
        strCode = ""
        strDetails = ""

    End Sub

    Public Sub New(ByVal intMessageType As CDSMessageTypes, ByVal strCallingRoutine As String, ByVal strErrorCode As String, ByVal strDescription As String)

        intCategory = CInt(intMessageType)
        strSourceRoutine = strCallingRoutine
        strCode = strErrorCode
        strDetails = strDescription

    End Sub

    Public Property Category() As CDSMessageTypes
        Get
            Return CType(intCategory, CDSMessageTypes)
        End Get
        Set(ByVal intNewValue As CDSMessageTypes)
            intCategory = CInt(intNewValue)
        End Set
    End Property

    Public Property Source() As String
        Get
            Return strSourceRoutine
        End Get
        Set(ByVal strNewValue As String)
            strSourceRoutine = strNewValue
        End Set
    End Property

    Public Property Code() As String
        Get
            Return strCode
        End Get
        Set(ByVal strNewValue As String)
            strCode = strNewValue
        End Set
    End Property

    Public Property Details() As String
        Get
            Return strDetails
        End Get
        Set(ByVal strNewValue As String)
            strDetails = strNewValue
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim strMessage As String = ""
        ' Both information types share the Info prefix, and any other category gets no prefix.
        ' Example: "<Error> [MDArray: StoreByIndex CDS-D001] {Index out of range...}".
        Select Case Category
            Case CDSMessageTypes.Information, CDSMessageTypes.InformationDisplayToUser
                strMessage = "<Info> "
            Case CDSMessageTypes.Warning
                strMessage = "<Warning> "
            Case CDSMessageTypes.Error
                strMessage = "<Error> "
        End Select
        strMessage &= "[" & strSourceRoutine & " " & strCode & "] "
        strMessage &= "{" & strDetails & "}"
        Return strMessage
    End Function

End Class

''' <summary>
'''     Event that can be raised to the calling program when messages are triggered.
''' </summary>
Public Class CDSMessageEventArgs
    Inherits EventArgs

    ' Contains the message information
    Private msgMessageInfo As CDSMessageInfo

    ''' <summary>
    '''     Basic class methods.
    ''' </summary>
    Public Sub New()
        ' With this constructor, handlers can always read MsgInfo without a Nothing check.
        msgMessageInfo = New CDSMessageInfo
    End Sub
    Public Sub New(ByVal msgMsgInfo As CDSMessageInfo)
        ' The message object is stored by reference, so a handler that edits it changes what later
        ' handlers see.
        msgMessageInfo = msgMsgInfo
    End Sub

    ''' <summary>
    '''     Get/set property for message info object.
    ''' </summary>
    Public Property MsgInfo() As CDSMessageInfo
        Get
            Return msgMessageInfo
        End Get
        Set(ByVal msgNewMsgInfo As CDSMessageInfo)
            msgMessageInfo = msgNewMsgInfo
        End Set
    End Property

End Class

''' <summary>
'''     This allows calling programs to raise CDS messages. CDSMessage events will be fired by the following methods.
'''     This means that classes which contain the "RaiseCDSMessage" method may flag the calling programs to
'''     raise events when certain message types are triggered during the substitution routine process.
''' </summary>
Public Module CDSMessageRaising

    ' CDS message event which can be set by calling programs   
    Public Event CDSMessage(ByVal objSender As Object, ByVal e As CDSMessageEventArgs)

    ''' <summary>
    '''     Begin process of throwing specific error messages to calling programs.
    ''' </summary>
    Friend Sub RaiseCDSMessage(ByVal intMessageType As CDSMessageTypes, ByVal strCallingRoutine As String, ByVal strErrorCode As String, ByVal strDescription As String)
        Dim msgMessageInfo As New CDSMessageInfo(intMessageType, strCallingRoutine, strErrorCode, strDescription)
        Dim msgEventArgs As New CDSMessageEventArgs(msgMessageInfo)

        ' The event is module-wide and sent with a Nothing sender. Every handler receives messages
        ' from all arrays and wrappers and cannot tell which object raised them. With no handler
        ' attached, the message is dropped.
        RaiseEvent CDSMessage(Nothing, msgEventArgs)
    End Sub
End Module
