''' <summary>
''' Assembly-only queue operations: enqueue one or many requests, cancel unstarted or per-device
''' requests, create marker requests, and disable the queue.
''' </summary>
Friend Interface IQueueInternal

    Sub Add(ByVal request As IRequest)
    Sub Add(ByVal requests As IEnumerable(Of IRequest))

    Sub CancelAllUnstartedRequests()
    Sub CancelRequests(ByVal deviceID As Int32)

    Function CreateMarkerRequest(ByVal requestor As String) As IRequest
    Sub Disable()

End Interface
