''' <summary>
''' Zero is the default, so an unset value reads HasNotChecked.
''' </summary>
Public Enum SelectedTimePeriodCheck As Integer
    ' Selected time period and actual data time period comparison kinds
    HasNotChecked = 0
    SameAsTimePeriodOfData = 1
    WithinTimePeriodOfData = 2
    OutsideTimePeriodOfData = 3
End Enum
