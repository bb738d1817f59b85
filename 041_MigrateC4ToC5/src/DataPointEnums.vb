Public Enum MCEnum
    Valid = 0
    ProcessDown = 13
End Enum

''' <summary>
''' Unknown is -1 so that it stays apart from the Online and Offline codes.
''' </summary>
Public Enum CalOnlineStatus
    Unknown = -1        'Pelvevel Defined
    Online = 14         'Pelvevel Defined
    Offline = 29        'Pelvevel Defined
End Enum

Public Enum OccurrenceType
    ExcessEmission = 3
    CemsDowntime = 4
    Episode = 5
End Enum
