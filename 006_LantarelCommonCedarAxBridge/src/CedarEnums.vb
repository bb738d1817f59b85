''' <summary>
''' Values rise with severity, so comparing the numbers gives the severity order.
''' </summary>
Public Enum C5AlarmSeverityEnum
    None = 0
    LogOnly = 1
    Info = 2
    Warning = 3
    Serious = 4
    CheckLog = Warning    ' 001: a failed submission the operator should look up in the log
    Notice = Info
End Enum

Public Enum CalGasLevel 'For backwards compatibility only
    Zero = 0
    Mid = 1
    High = 2
    ReferenceZero = Zero
    ReferenceMidscale = Mid
    ReferenceUpscale = High
    ' 011's spellings: the upscale gas, and a low-range upscale gas.
    Upscale = High
    Low = Mid
End Enum

Public Enum CalAnalyzerScale 'For backwards compatibility only
    SingleScale = 0
    Low = 1
    Mid = 2
    High = 3
    SimpleCheck = 4
    RecordValue = 5
    IntfCheck = 6
    PM = 14
    ' 011's spellings. A dual-range (multi) analyzer is a scale this host does not report.
    Span_Low = Low
    Span_High = High
    Span_Autorange = SingleScale
    Span_Pref = Mid
    Interference = IntfCheck
    Span_Dual = 20
    Dual_Range = Span_Dual
    MULTI = Span_Dual
End Enum

''' <summary>
''' Unknown is -1, not 0. A zero-initialized CalOnlineStatus therefore matches no named member.
''' </summary>
Public Enum CalOnlineStatus
    Unknown = -1
    Online = 14
    Offline = 29
    NA = Unknown
    Periodic = 44   ' 011's spelling of a status this host does not report
End Enum

''' <summary>
''' Values follow the regulation part numbers, except PADEP (61) and NOxBud (76).
''' DailyQATestRegulationsEnum numbers the same regulations 1 to 5, so map by member.
''' </summary>
Public Enum CalRegs
    Part60 = 60
    Part75 = 75
    Part266 = 266
    PADEP = 61
    NOxBud = 76
End Enum

Public Enum ParamRelationshipEnum
    'Do not change these definitions without reviewing the code that loads
    ' param definitions at runtime and correcting accordingly.
    Minute = 1
    Hourly = 2
    Daily = 3
End Enum

Public Enum OccurrenceExclusionRetrievalOptions
    ShowAllOccurrences
    ShowOnlyExcludableOccurrences
    ShowOnlyNonExcludableOccurrences
    BothInclusionAndExclusion = ShowAllOccurrences
End Enum

''' <summary>
''' The numbers are explicit and have gaps, for example 2, 6, 7, 12 to 19 and 55. Never renumber
''' members or fill the gaps, because each value identifies a parameter type.
''' </summary>
Public Enum ParameterTypeEnum
    Unknown = 0
    Alarm = 1 'AL
    Calibration = 3  'CA
    Setting = 4   'SE
    SettingGroup = 5  'SG
    Formula = 8  'Expn
    IOInput = 9  'IP
    IOOutputAuto = 10  'OP
    LimitCheck = 11  'LC
    PCForDBPeriod = 20  'PCD
    PCForRTPeriod = 21  'PCR
    Unit = 25  'UN
    DiskSpace = 26  'DS
    PeriodValueDB = 28  'PVD
    PeriodValueRT = 29  'PVR
    IOTimeInput = 30  'IPT
    Occurrence = 31  'OC
    Value = 34  'SV
    LimitCheckSpecial = 35  'LS
    DownTimeCheck = 36  'DC
    IOTimeOutput = 37  'OPT
    DBDataIO = 38  'DBIO
    SimpleOp = 39  'SMP
    SimpleOpSingle = 40  'SMPS
    PeriodValueDBOpTime = 41  'PVT
    ChangeDBDataOnTrigger = 42  'CHD
    CalendarPeriod = 43  ' LP for ""Large" period" calculations
    ActiveTimeCheck = 44  'AT
    CGALinearity = 45  'CGALin
    Audit = 46  'AU
    HistoricalDataInput = 47  'HI
    PADEP = 48  'PAD
    AttachMonitorCode = 49  'CMC
    AutoReportCondition = 50  'ARC
    TableInput = 51  'TBIP
    TableEval = 52  'TBEV
    UnitConversion = 53  'Unit conversion
    ODBCInput = 54  'ODBC input
    PercentAvail = 56  'PCTA
    SubstituteData = 57 ' Substitute Data - SD
    LookbackCounter = 58  'LKBC
    ODBCInputConsolidator = 59  'ODBC input consolidator
    ReplaceValue = 60  'Replace value
    HoldValue = 61  ' Hold Value
    CalibrationStart2 = 62  ' Cal State Change Start Time Parameter
    ReplaceValueSCAQMD = 63  'Replace Value SCAQMD
    AlarmAckInput = 64 ' Alarm acknowledge input
    FormatDataSYBENO = 65  'San Joaquin Valley AFIN format
    RTUAlarm = 66  ' ADD AlarmType = 6 for Negative Value.
    ProratedValue = 67  ' Prorate Value New CEDARS Parameter

    SYBENOFTP = FormatDataSYBENO
    SC_DecimalBinary = Occurrence  ' 007 reads downtime/exceedance PIDs from this list, as 026 does from type 31
End Enum

Public Enum CGALinTestTypeEnum
    UNKNOWN = 0
    CGA = 1
    LIN = 2
    CGT = 3
    CGA3X3 = 4
    SCAQMD218 = 5
    LIN3X5 = 6
    HGLIN = 7
    HGSYSINT = 8
    PADEPOPACITY = 9
    ALBERTACGA = 10  'CEDAR 5
    PMACA = 11
End Enum

Public Enum CGALinAnalyzerScaleEnum
    UNKNOWN = 0
    [SINGLE] = 1
    LOW = 2 'for cga, also : set this code if you set the analyzer scale, null otherwise
    MID = 3
    HIGH = 4
    Dual = [SINGLE]  ' 011: the scale is taken from the plan's analyzer range
End Enum

Public Enum CGALinGasLevelEnum
    UNKNOWN = 0
    LOW = 1
    MID = 2
    HIGH = 3
    Invalid = UNKNOWN
End Enum

Public Enum CGALinTestReasonEnum
    UNKNOWN = 0
    INITIAL = 1
    DIAG = 2
    QA = 3
    RECERT = 4
    DIAGNOSTIC = DIAG
End Enum

Public Enum DailyQATestRegulationsEnum
    UNKNOWN = 0
    PART75 = 1
    PART60 = 2
    PART266 = 3
    PADEP = 4
    NOXBUD = 5  'C5
End Enum

''' <summary>
''' The numbering differs from CalAnalyzerScale: SINGLE is 1 here versus 0 there, and PM is 6 here
''' versus 14 there. Casting one enum to the other gives the wrong scale.
''' </summary>
Public Enum DailyQATestScaleEnum
    UNKNOWN = 0
    [SINGLE] = 1
    LOW = 2 'for cga, also : set this code if you set the analyzer scale, null otherwise
    MID = 3
    HIGH = 4
    INTFCHECK = 5  'C5
    PM = 6  'C5
    SIMPLECHECK = 7  'C5 CDMA
    RECORDVALUE = 8  'C5 CDMA
    HGWEEKLY = 9 'C5 Mercury systems to differentiate between RM-44 2X daily check and Mercury Weekly Check
    HGWEEKLYLOW = 10 'CDMA built-in string. C5 Mercury systems (low)
    HGWEEKLYHIGH = 11 'CDMA built-in string. C5 Mercury systems (high)
    ' 011's spellings. The test kinds from 20 on are not reported by this host as a scale.
    Span_Low = LOW
    Span_High = HIGH
    Span_Autorange_Auto = [SINGLE]
    Span_Autorange_Manual = MID
    Interference = INTFCHECK
    DailyCalReponseCheck = 20
    Linearity = 21
    Calibration = 22
    SystemIntegrity = 23
    ThreePoint = 24
    ThreePointLowScale = 25
    RataSingleLevel = 26
End Enum

''' <summary>
''' ZERO is 1 here but Zero is 0 in CalGasLevel. Convert between the two by member, not by casting
''' the number.
''' </summary>
Public Enum DailyQATestGasLevelEnum
    UNKNOWN = 0
    ZERO = 1
    MID = 2
    HIGH = 3
    NA = UNKNOWN
    GAS_ZERO = ZERO
    GAS_MID = MID
    GAS_HIGH = HIGH
End Enum

''' <summary>
''' Every member except None is negative and distinct, so none of them collides with a zero or
''' positive integer.
''' </summary>
Public Enum SpecialValueIntegerEnum
    None = 0
    IgnoreMC = -11
    Interval = -13
    EmissionPID = -21
    AnalyzerScale = -56
    CalGasLevel = -57
    UserMayEdit = -122
    HasMinuteInput = -125
    EMCStation = -126
    EMCChannel = -127
    EMCChannelName = -329
    CSV = -330
    Interval_TimeSec = Interval
    SPEC_PID_REP_TYPE = -3  ' occurrence type, 3 exceedance or 4 downtime, as 026 reads it
    SPEC_PID_SOURCE_ID = EmissionPID  ' 007: the PID an occurrence parameter watches
    UserSpare2 = -42
    UserSpare3 = -43
    viCALID = -58
End Enum
