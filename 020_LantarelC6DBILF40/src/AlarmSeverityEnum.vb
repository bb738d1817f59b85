''' <summary>
''' Five distinct severity values, 0 to 4; the rest are aliases, so Alarm equals Serious.
''' </summary>
Public Enum AlarmSeverityEnum
    None = 0
    LogOnly = 1
    Info = 2
    Warning = 3
    Serious = 4
    [Event] = LogOnly
    Information = Info
    Medium = Warning
    [Error] = Serious
    Alarm = Serious
    High = Serious
    Emergency = Serious
End Enum
