''' <summary>
''' Three enums give fixed integer codes for the injected gas level, the test type and the analyzer
''' scale. Test type has no members numbered 6 or 7.
''' </summary>
Public Enum CgaLinInjGasLevel
    Low = 1
    Mid = 2
    High = 3
End Enum

Public Enum CGALinTestType
    Unknown = -1    'Pelvevel Defined
    CGA = 0
    Linearity = 1
    CGT = 2
    CGA3X3 = 3
    SCAQMD218 = 4
    Linearity3X5 = 5
    PADEPOpacity = 8    'Pelvevel Defined
    AlbertaCGA = 9

End Enum

Public Enum CGALinAnalyzerScale
    SingleScale = 0
    Low = 1
    Mid = 2
    High = 3
End Enum
