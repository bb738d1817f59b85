''' <summary>
''' SeverityLevel runs from MaxX at 0 to MinX at 7, bracketing the named levels.
''' </summary>
Public Enum UserDisplayLevel
    No
    Yes
    YesWithEmphasis
    YesWithMsgBox
End Enum

Public Enum SeverityLevel
    MaxX = 0
    Serious = 1
    CodeError = 2
    [Error] = 3
    Warning = 4
    InfoOnly = 5
    LogOnly = 6
    MinX = 7
End Enum
