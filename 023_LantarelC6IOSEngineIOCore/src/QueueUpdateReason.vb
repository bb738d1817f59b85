''' <summary>
''' Why a queue changed: I/O results use 1-4, request bookkeeping uses the 20s.
''' </summary>
Public Enum QueueUpdateReason
    Other = 0
    ReadSucceeded = 1
    ReadFailed = 2
    WriteSucceeded = 3
    WriteFailed = 4

    AddedRequest = 20
    CancelledRequests = 21
End Enum
