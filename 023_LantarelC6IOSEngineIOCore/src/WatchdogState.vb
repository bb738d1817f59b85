'Many early references to these enums refer to lower value as better, such as lngSystemStateGood = 0.

''' <summary>
''' Values are explicit and gapped; 3 and 7 are unused.
''' </summary>
Public Enum WatchdogState
    Unknown = 0
    UnknownWaitingForFirstRead = 1
    OKSimulationMode = 2
    OK = 4 'All is well
    OKButMostRecentReadFailed = 5
    Frozen = 6
    ReadAttemptsFailed = 8

    NotKnownValid = Unknown
    InUnknownState = UnknownWaitingForFirstRead
End Enum
