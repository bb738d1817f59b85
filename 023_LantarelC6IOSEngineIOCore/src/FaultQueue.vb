' A queue that takes Unknown and Marker requests plus the read, write and simulated read and write
' actions. It never carries out a request it activates and instead moves the request straight to
' the cancelled-for-bad-setup state.
Imports System

Public Class FaultQueue
    Inherits QueueBase
    Public Const FaultQueueName As String = "FAULTQUEUE"

    ''' <summary>
    ''' The queue name defaults to FAULTQUEUE but can be overridden by the caller.
    ''' </summary>
    Friend Sub New(ByVal parent As IOSMainCore, Optional ByVal queueName As String = FaultQueueName)
        MyBase.New(parent, queueName, 0,
                   New RequestActionType() {RequestActionType.Unknown,
                                               RequestActionType.Read, RequestActionType.ReadMulti, _
                                               RequestActionType.ReadHDR, RequestActionType.Write,
                                               RequestActionType.SimulateRead, RequestActionType.SimulateReadMulti,
                                               RequestActionType.SimulateReadHDR, RequestActionType.SimulateWrite,
                                               RequestActionType.Marker}, 0)
    End Sub

    Protected Overrides Sub InitiateActiveRequest(activeRequest As IRequest)
        ' The cast throws for a request that does not implement IRequestInternal, and the Boolean
        ' from TrySetState is not checked.
        DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.Done_CancelledBadSetup)
    End Sub

End Class
