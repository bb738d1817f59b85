Namespace Lantarel.Common.General
    ''' <summary>
    ''' Message severity levels. In popup priority order.
    ''' </summary>
    Public Enum SeverityLevel
        ''' <summary>
        ''' Members take implicit values in declaration order, from MaxX = 0 to MinX = 7. Inserting
        ''' a member renumbers those after it.
        ''' </summary>
        MaxX
        ''' <summary>
        ''' Serious is 1, the highest severity a message can carry, because MaxX takes 0; a smaller
        ''' value sorts first, so Fatal (1) &lt; Warn (4) holds even through aliases.
        ''' </summary>
        Serious
        CodeError
        [Error]
        Warning
        InfoOnly
        ''' <summary>
        ''' LogOnly is 6; Debug, Verbose and the other log aliases compare equal to it, so they
        ''' cannot be told apart once stored.
        ''' </summary>
        LogOnly
        ''' <summary>
        ''' MinX is 7, and no alias maps to it or to MaxX, so a value of 0 or 7 always carries one
        ''' of those two names.
        ''' </summary>
        MinX
        ''' <summary>
        ''' Every alias from here on has an explicit value equal to one of Serious through LogOnly
        ''' (1 to 6); when several names share a value, Enum.ToString and Enum.GetName may return
        ''' any one of them, so 4 could print as Warn or Caution.
        ''' </summary>
        SeriousError = Serious
        Info = InfoOnly
        Critical = Serious
        ErrorSevereModerate = [Error]
        DebugOnly = LogOnly
        Exception = CodeError
        Fatal = Serious
        Debug = LogOnly
        Notice = InfoOnly
        Warn = Warning
        Err = [Error]
        FatalError = Serious
        SevereError = Serious
        ErrorMsg = [Error]
        Command = LogOnly
        MsgOnly = InfoOnly
        Errors = [Error]
        Impact = [Error]
        Warning_A = Warning
        Verbose = LogOnly
        MinorFeature = InfoOnly
        Severe = Serious
        Feedback = InfoOnly
        Error_NoEmissions = [Error]
        WarningMinor = Warning
        WarningMajor = Warning
        ExportWarning = Warning
        ExportError = [Error]
        ExportInfo = InfoOnly
        Information = InfoOnly
        SuccessNotice = InfoOnly
        Problem = [Error]
        Unexpected = CodeError
        levError = [Error]
        Comment = InfoOnly
        High = Serious
        ProgErr = CodeError
        ErrorSkipItem = [Error]
        Error_ = [Error]
        Debug_ = LogOnly
        SoftwareException = CodeError
        Detail = LogOnly
        CanNotComplete = [Error]
        Moderate = Warning
        Important = Warning
        Progress = InfoOnly
        ErrorSevere = [Error]
        CRITICALERROR = Serious
        Alert = Warning
        Status = InfoOnly
        Minor = Warning
        Caution = Warning
        Advisory = Warning
        SystemException = CodeError
        InfoWarning = Warning
        FYI = InfoOnly
        Benign = InfoOnly
        Major = [Error]
        ErrorMessage = [Error]
        WarningMessage = Warning
        s1_InternalError = CodeError
        s2_Impact = [Error]
        s3_Error = [Error]
        BasicUserError = [Error]
        ExceptionLog = CodeError
        Normal = InfoOnly
        VeryHigh = Serious
        Debugging = LogOnly
        Errored = [Error]
        BUErrored = [Error]
        ProcessStop = Serious
        ReallyBadError = Serious
        SaveAllWork = Serious
        ProgrammingError = CodeError
        Failed = [Error]
        DebugInfo = LogOnly
        DebugWarn = LogOnly
        Informational = InfoOnly
        ManualOverride = Warning
        Warnings = Warning
        _ERROR = [Error]
        _FATAL = Serious
        Error1 = [Error]
        ErrorNonFatal = [Error]
        CriticalProcessingError = Serious
        ''' <summary>
        ''' A member appended without a value would take UserError + 1 = 4, the same as Warning,
        ''' rather than continuing after MinX.
        ''' </summary>
        UserError = [Error]
    End Enum

End Namespace
