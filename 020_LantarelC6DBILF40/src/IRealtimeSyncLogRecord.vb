''' <summary>
''' Eight string properties describing one sync log entry; their names match RealtimeSyncLogRecord's
''' public fields.
''' </summary>
Public Interface IRealtimeSyncLogRecord

    Property tStamp() As String
    Property process() As String
    Property jobID() As String
    Property procID() As String
    Property jobTime() As String
    Property timeDelta() As String
    Property severity() As String
    Property logEntry() As String

End Interface
