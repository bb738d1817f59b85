''' <summary>
''' Public view of one I/O request: who asked, its target queue and device, its action, state and
''' timing, the items to read or write, a Reset, and a Complete event.
''' </summary>
Public Interface IRequest
    ReadOnly Property Requestor() As String
    ReadOnly Property QueueName() As String
    ReadOnly Property DeviceID() As Integer
    ReadOnly Property ActionType() As RequestActionType
    ReadOnly Property State() As RequestState
    ReadOnly Property IsDone() As Boolean
    ReadOnly Property IsInProgress() As Boolean
    ReadOnly Property Timeout() As Integer
    ReadOnly Property Items() As IRequestItem()

    ReadOnly Property ScanTime() As Integer

    Sub Reset()

    Event Complete(ByVal sender As Object, ByVal e As RequestCompleteEventArgs)
End Interface
