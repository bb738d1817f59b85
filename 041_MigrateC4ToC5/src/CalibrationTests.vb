''' <summary>
''' Members are not declared in numeric order: PADEP (61) and NOxBud (76) are listed last.
''' </summary>
Public Enum CalRegs
    SCAQMD = 20
    Part60 = 60
    Part75 = 75
    Part266 = 266
    PADEP = 61
    NOxBud = 76
End Enum

''' <summary>
''' Values 7 through 13 are unused, so PMCal at 14 follows a gap.
''' </summary>
Public Enum CalAnalyzerScale
    SingleScale = 0                     'Pelvevel defined
    Low = 1
    Mid = 2
    High = 3
    SimpleCheck = 4                     'Pelvevel defined
    RecordValue = 5                     'Pelvevel defined
    IntfCheck = 6                       'Pelvevel defined
    PMCal = 14                          'Pelvevel defined
End Enum
