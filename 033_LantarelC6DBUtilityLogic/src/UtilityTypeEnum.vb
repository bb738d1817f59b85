''' <summary>
''' Numbers the four utility operations from 0, so an unset value reads as FormatFile.
''' </summary>
Public Enum UtilityTypeEnum As Integer
    FormatFile = 0
    ExtractData = 1
    MergeData = 2
    PurgeData = 3
End Enum
