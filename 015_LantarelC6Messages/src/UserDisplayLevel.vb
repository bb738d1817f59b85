''' <summary>
''' Display choice carried on each message; overloads without it pass No.
''' </summary>
Public Enum UserDisplayLevel
    No
    Yes
    YesWithEmphasis
    YesWithMsgBox
End Enum
