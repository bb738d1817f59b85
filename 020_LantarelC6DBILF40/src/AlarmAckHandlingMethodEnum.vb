''' <summary>
''' Two alarm acknowledgement modes, stored as integers 0 and 1.
''' </summary>
Public Enum AlarmAckHandlingMethodEnum
    AckByEachUser = 0
    AckByAnyUser = 1
End Enum
