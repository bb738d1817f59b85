''' <summary>
''' Assembly-only request controls: attempt a state change, switch between simulated and real action
''' types, and assign the queue name.
''' </summary>
Friend Interface IRequestInternal
    Function TrySetState(ByVal newState As RequestState) As Boolean
    ReadOnly Property ElapsedScanTime() As Long
    Sub ChangeActionTypeToSimulate()
    Sub ChangeActionTypeToNonSimulate()
    Sub SetQueueName(ByVal name As String)
End Interface
