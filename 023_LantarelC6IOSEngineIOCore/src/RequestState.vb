''' <summary>
''' Setup is 0, in-progress states are negative and finished states are positive, so the sign alone
''' separates them; Done_Failed and Done_IOError alias Done_IOFailed (2).
''' </summary>
Public Enum RequestState
    Setup = 0

    InProcess_InQueue = -1
    InProcess_PreparingIO = -2
    InProcess_WaitingForIOResponse = -3
    InProcess_GettingIOResults = -4

    Done_Success = 1
    Done_IOFailed
    Done_IOFailedPartial
    Done_TimedOut
    Done_RetryImmediately

    Done_UnknownDriver
    Done_CancelledBadSetup
    Done_Cancelled
    Done_CancelledDuplicateWrite
    Done_CancelledAfterIO

    Done_Failed = Done_IOFailed
    Done_IOError = Done_IOFailed

End Enum
