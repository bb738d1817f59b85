''' <summary>
''' Integer-backed category codes: zero is NotApplicable, the rest run one through five.
''' </summary>
Public Enum AppCategoryForProcessorAffinityEnum As Integer
    NotApplicable = 0
    IOS = 1
    DM = 2
    RG = 3
    DBE = 4
    DR = 5
End Enum
