''' <summary>
''' Numeric severity scale in which lower values are graver. Errors use 10–40, configuration errors
''' and warnings 50–90, and informational, progress, log-only and trace levels 100 and up.
''' MessageEventArgs compares against CodeError and Error, so the numbers, not the names, decide
''' what counts as an error.
''' </summary>
Public Enum SeverityLevel
    ' Levels for Logging or Console
    ' Levels for including additional user information (priority)

    'Range ZeroX
    MaxX = 0
    'Range One
    SeriousError = (1 * 10)
    ''' <summary>
    ''' Values up to here satisfy IsSeriousError.
    ''' </summary>
    CodeError = (2 * 10)
    ConfigFatalError = (3 * 10)
    ''' <summary>
    ''' Upper bound for IsError; ConfigError (50) fails that test.
    ''' </summary>
    [Error] = (4 * 10)
    'Range Two
    ConfigError = (5 * 10)
    SevereWarning = (6 * 10)
    ConfigSevereWarning = (7 * 10)
    Warning = (8 * 10)
    ConfigWarning = (9 * 10)
    'Range Three
    InfoOnly = 100
    Progress = 110
    ''' <summary>
    ''' Severity of every line in the exception stack-trace block.
    ''' </summary>
    LogOnly = 120
    Trace = 201
    TraceDeep1 = 202
    TraceDeep2 = 203

    'Range Zero
    MinX = ConfigFatalError
    ''' <summary>
    ''' These names reuse values above, so they compare exactly like their targets.
    ''' </summary>
    Err = [Error]
    ErrorLevel = [Error]
    ErrorMessage = [Error]
    Error0040_UnrecoverableException = [Error]
    Impact = [Error]
    Warn = Warning
    NotExpected = Warning
    InformationLevel = InfoOnly
    Info0100_Informational = InfoOnly
    Debug = Trace
    Trace2 = TraceDeep1
    CODE_ERROR = CodeError
    CONFIGERR = ConfigError
    Critical = SeriousError
    Fault = [Error]
    MajorFunctionality = [Error]
    errorMsg = [Error]
    errorMsgToUserAndLog = [Error]
    Moderate = Warning
    Info = InfoOnly
    Information = InfoOnly
    Informational = InfoOnly
    NOTICE = InfoOnly
    SystemMessage = InfoOnly
    INFO_TRACE_GENERAL = InfoOnly
    Summary = LogOnly
    INFO_TRACE_NORMAL = Trace
    Diagnostic = Trace
    INFO_TRACE_DETAIL = TraceDeep1
    Diagnostic_Detail5 = TraceDeep2
    Debug3 = TraceDeep2
    ERR_SYSTEM_ERROR = SeriousError
    ERR_LOW_LEVEL = [Error]
    DIRECTIVE_ERROR = ConfigError
    [System] = InfoOnly
    Important = InfoOnly
    MiscInfo = InfoOnly
    Detailed = Trace
    Verbose = TraceDeep1
    UnusualEvent = TraceDeep1
    DataTrace = TraceDeep2
    Message = InfoOnly
    ExtraTrace = TraceDeep1
    Application = InfoOnly
    Alert = SeriousError
    [Exception] = [Error]
End Enum
