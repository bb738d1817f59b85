''' <summary>
''' The numbers are not contiguous: 2, 6, 7, 12–19, 22–24, 27, 32, 33 and 55 are unused. Per the
''' warning below, existing members must not be renumbered, so new members need new values.
''' </summary>
Public Enum ParameterTypeEnum

    '*** DO NOT CHANGE THE VALUES IN THESE ENUMS WITHOUT GOING INTO THE
    '*** PROMPTS STRING TABLE FIRST AND CHANGE ALL ASSOCIATED VALUES!!
    '*** FAILURE TO DO SO WILL RESULT IN PROBLEMS WITH MANY SCREENS.

    'If parameter group contains more than one type of param, set the param group
    'type to "unknown".  Unknown group type is shown for group param screen add button.

    Unknown = 0                 '244

    'Basic Params
    Alarm                = 1    '18
    Calibration          = 3    '95
    Setting              = 4    '102
    SettingGroup         = 5
    Formula              = 8    '104
    IOInput              = 9    '105
    IOOutputAuto         = 10   '106
    LimitCheck           = 11   '108
    PCForDBPeriod        = 20   '33
    PCForRTPeriod        = 21
    Unit                 = 25   '149
    DiskSpace            = 26   'Do not add "user add" to C2
    PeriodValueDB        = 28   '121
    PeriodValueRT        = 29
    IOTimeInput          = 30
    Occurrence           = 31
    Value                = 34   '145
    LimitCheckSpecial    = 35
    DownTimeCheck        = 36   '240
    IOTimeOutput         = 37
    DBDataIO             = 38
    SimpleOp             = 39   '370
    SimpleOpSingle       = 40
    PeriodValueDBOpTime  = 41
    ChangeDBDataOnTrigger = 42  '390
    CalendarPeriod       = 43   '397
    ActiveTimeCheck      = 44   '245
    CGALinearity         = 45   '1108
    Audit                = 46   '1838
    HistoricalDataInput  = 47   '8074
    PADEP                = 48   '14127
    AttachMonitorCode    = 49   '14294
    AutoReportCondition  = 50   '14320
    TableInput           = 51   '19508
    TableEval            = 52   '19511
    UnitConversion       = 53   '28488
    ODBCInput            = 54   '34066
    PercentAvail         = 56   '41836
    SubstituteData       = 57   '43537
    LookbackCounter      = 58   '47505
    ODBCInputConsolidator = 59  '49686
    ReplaceValue         = 60   '53182
    HoldValue            = 61   '59045
    CalibrationStart2    = 62   '60469
    ReplaceValueSCAQMD   = 63   '60770
    AlarmAckInput        = 64   '61221
    FormatDataSYBENO    = 65   '65438
    RTUAlarm             = 66   '80529
    ProratedValue        = 67   '84134
End Enum
