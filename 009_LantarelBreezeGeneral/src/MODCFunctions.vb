Imports Lantarel.Common.General


''' <summary>
''' Shared members only. The private constructor blocks instances.
''' </summary>
Public Class MODCFunctions
    ''' <summary>
    ''' Indexed by numeric MODC value, from 0 to 56.
    ''' </summary>
    Private Shared mIsMODCAvailableList As Boolean()
    ''' <summary>
    ''' Each value is the numeric code at the end of the member name. Members after an explicit
    ''' assignment count on from it, so inserting one shifts every later value up to the next
    ''' assignment.
    ''' </summary>
    Public Enum MODCEnum
        ''' <summary>
        ''' Unknown00 has value 0. That is also the default of any unset MODCEnum variable, so a
        ''' variable never assigned reads as this code and as its aliases Null, NotDefined and
        ''' NoError.
        ''' </summary>
        Unknown00
        PrimaryMonSys01
        BackupMonSys02
        AltMonSys03
        RMBackup04
        ParametricMethod05
        HBHAAvg06
        InitialAvg07
        Lookback90Pct08
        Lookback95Pct09
        LookbackMax10
        LookbackAvg11
        MPCMERMPF12
        MECMCR13
        DiluentCap14
        LookbackMaxX125_15
        SO22ppm16
        LikeKindAnalyzer17
        ''' <summary>
        ''' The explicit 19 skips 18, so no member has value 18. The members after it count on from
        ''' 20 to 26.
        ''' </summary>
        MPC200Pct19 = 19
        FullScaleRange200Pct20
        NegativeReplacedWithZero21
        InletMonitor22
        MPCMERBypass23
        MCRBypass24
        MEROverRangeAndMissingDiluent25
        LowHeatInputReplacedWith1Mmbtu26
        ''' <summary>
        ''' Numbering restarts at 32, leaving 27 to 31 unnamed. The members that follow run from 33
        ''' to 42 in order, so their trailing digits match their values only while nothing is
        ''' inserted between them.
        ''' </summary>
        MATS_SingleTrapx111132 = 32
        MATS_HighestTrap33
        MATS_MissingOrInvalid34
        MATS_NotMonitored35
        MATS_ValidCalculation36
        MATS_ValidSUSDCapCalculation37
        MATS_MissingInputInvalid38
        MATS_ZeroLoadInvalid39
        FuelSpecificOrProratedDefaultValue40
        MATS_MultipleTrapHour41
        MATS_MultipleTrapRATAHour42
        ''' <summary>
        ''' Values 43 to 45 are skipped, and the next two members become 47 and 48.
        ''' </summary>
        MissingConcentrationData46 = 46
        AvailableButNotUsed47
        MissingButNotUsed48
        ''' <summary>
        ''' Values 53, 54 and 55 follow, and 49 to 52 have no member.
        ''' </summary>
        OtherQA53 = 53
        OtherQA54
        OtherSubstituteData55
        ''' <summary>
        ''' 99 is above the 56 upper bound of the availability array, so IsMODCAvailable is False
        ''' for it, while IsMODCInternalInvalidCode returns True for it.
        ''' </summary>
        Invalid99 = 99
        ''' <summary>
        ''' Codes 992 to 994 also lie above the array bound, so they are never available and
        ''' ConvertMODCToMC sends them to its fallback case.
        ''' </summary>
        DoNotReport_StackNotInUse992 = 992
        DoNotReport_InvalidO2ForMoistureOnly993
        DoNotReport_O2WhenModc23NOxRate994
        ''' <summary>
        ''' Codes 9901 to 9905, together with 99, are the only codes IsMODCInternalInvalidCode
        ''' accepts.
        ''' </summary>
        NOxRateInvalid_SubstMain9901 = 9901
        NOxRateInvalid_SubstPB9902
        NOxRateChoose_SubstMainOrSubstPB9903
        NOxRateChoose_ValidMainOrSubstPB9904
        NOxRateChoose_ValidPBOrSubstMain9905
        ''' <summary>
        ''' From here every member copies the value of an earlier member, so these lines add names
        ''' but no new values. When a shared value is converted to text it may show any of its
        ''' names, so compare values rather than names.
        ''' </summary>
        LMEI = AvailableButNotUsed47
        LMEI_III = MissingButNotUsed48
        X01 = PrimaryMonSys01
        X02 = BackupMonSys02
        X03 = AltMonSys03
        X04 = RMBackup04
        X12 = MPCMERMPF12
        X14 = DiluentCap14
        X17 = LikeKindAnalyzer17
        X19 = MPC200Pct19
        X20 = FullScaleRange200Pct20
        X21 = NegativeReplacedWithZero21
        X22 = InletMonitor22
        X23 = MPCMERBypass23
        X25 = MEROverRangeAndMissingDiluent25
        X47 = AvailableButNotUsed47
        X48 = MissingButNotUsed48
        X99 = Invalid99
        X992 = DoNotReport_StackNotInUse992
        X9901 = NOxRateInvalid_SubstMain9901
        X9902 = NOxRateInvalid_SubstPB9902
        X9903 = NOxRateChoose_SubstMainOrSubstPB9903
        X9904 = NOxRateChoose_ValidMainOrSubstPB9904
        X9905 = NOxRateChoose_ValidPBOrSubstMain9905
        MODC01 = PrimaryMonSys01
        MODC02 = BackupMonSys02
        MODC04 = RMBackup04
        MODC10 = LookbackMax10
        MODC11 = LookbackAvg11
        MODC12 = MPCMERMPF12
        MODC13 = MECMCR13
        MODC15 = LookbackMaxX125_15
        MODC21 = NegativeReplacedWithZero21
        MODC99 = Invalid99
        MODC6 = HBHAAvg06
        MODC7 = InitialAvg07
        MODC8 = Lookback90Pct08
        MODC9 = Lookback95Pct09
        Null = Unknown00
        NotDefined = Unknown00
        NoError = Unknown00
        Primary = PrimaryMonSys01
        PrimaryMonitor = PrimaryMonSys01
        QA = PrimaryMonSys01
        LME_Data_SO2 = PrimaryMonSys01
        DilutionHigh = PrimaryMonSys01
        PrimaryMonitorWithBackup = BackupMonSys02
        RedundantBackup = BackupMonSys02
        CEM_Valid = BackupMonSys02
        DilutionLow = BackupMonSys02
        NonRedundantBackup = AltMonSys03
        BackupNonRedundant = AltMonSys03
        ApprovedDAS_Alone = AltMonSys03
        ReportedByServicer = RMBackup04
        IFGQA = RMBackup04
        VerLowSulfur = SO22ppm16
        LKAnalyzer = LikeKindAnalyzer17
        LikeKind = LikeKindAnalyzer17
        LikeKindAnalyzers = LikeKindAnalyzer17
        LikeKindAnalyzerData = LikeKindAnalyzer17
        UseLikeKindCEMResults = LikeKindAnalyzer17
        FSRO1 = MPC200Pct19
        FSRO2 = FullScaleRange200Pct20
        UseSpan = FullScaleRange200Pct20
        SubstitutedGreaterThanOrEqualSpanDefault = FullScaleRange200Pct20
        NegativeValue = NegativeReplacedWithZero21
        MonitorPlan = MPCMERBypass23
        SubstituteDataAnnualNotAppropriate = MATS_MissingInputInvalid38
        SubstituteDataQuarterlyNotAppropriate = MATS_ZeroLoadInvalid39
        WateronDryBasisCEM_40 = FuelSpecificOrProratedDefaultValue40
        OverRange = MissingConcentrationData46
        O2_DRY46 = MissingConcentrationData46
        O2_WET46 = MissingConcentrationData46
        O2_DRY00 = Unknown00
        O2_WET00 = Unknown00
        AbsoluteValueMoisture_47 = AvailableButNotUsed47
        GasFlowRateUnavailable = AvailableButNotUsed47
        PPMTooHigh = AvailableButNotUsed47
        PrimaryBypass = MissingButNotUsed48
        PrimaryBypassPort = MissingButNotUsed48
        MAFlowRateUnavailable = MissingButNotUsed48
        PPMTooLow = MissingButNotUsed48
        DualRangeDescriptionTransition = MissingButNotUsed48
        SubstitutedLessThanOrEqualDetectionLimit = OtherSubstituteData55
        CEMMalfunction = Invalid99
        MissingDefault = Invalid99
        WithdrawnInvalid_99 = Invalid99
        O2_DRY99 = Invalid99
        O2_WET99 = Invalid99
        MS = NOxRateInvalid_SubstMain9901
        PBS = NOxRateInvalid_SubstPB9902
        ''' <summary>
        ''' None equals 9903, not 0, so a test against MODCEnum.None matches only that code. Null,
        ''' NotDefined and NoError are the zero-valued names.
        ''' </summary>
        None = NOxRateChoose_SubstMainOrSubstPB9903
        Counter2 = NOxRateChoose_ValidMainOrSubstPB9904
        Counter3 = NOxRateChoose_ValidPBOrSubstMain9905
    End Enum


    Private Sub New()

    End Sub

    ''' <summary>
    ''' ReDim (56) makes 57 entries, all False until set here. Codes above 56, such as 99 or 9901,
    ''' fall outside the array and are never available.
    ''' </summary>
    Shared Sub New()
        ' The shared constructor runs once, before the first use of any shared member. Any code
        ' flagged below must be 56 or less. A larger index would throw inside this constructor,
        ' and every later use of the class would then fail with a type initialization error.
        ReDim mIsMODCAvailableList(56)
        ' Sixteen codes are flagged: 01 to 04, 14, 16, 17, 19 to 22, 32, 33, 41, 42 and 53. Every
        ' other index, including 00 and 40, stays False.
        mIsMODCAvailableList(MODCEnum.PrimaryMonSys01) = True
        mIsMODCAvailableList(MODCEnum.BackupMonSys02) = True
        mIsMODCAvailableList(MODCEnum.AltMonSys03) = True
        mIsMODCAvailableList(MODCEnum.RMBackup04) = True
        mIsMODCAvailableList(MODCEnum.DiluentCap14) = True
        mIsMODCAvailableList(MODCEnum.SO22ppm16) = True
        mIsMODCAvailableList(MODCEnum.LikeKindAnalyzer17) = True
        mIsMODCAvailableList(MODCEnum.MPC200Pct19) = True
        mIsMODCAvailableList(MODCEnum.FullScaleRange200Pct20) = True
        mIsMODCAvailableList(MODCEnum.NegativeReplacedWithZero21) = True
        mIsMODCAvailableList(MODCEnum.InletMonitor22) = True
        mIsMODCAvailableList(MODCEnum.MATS_SingleTrapx111132) = True
        mIsMODCAvailableList(MODCEnum.MATS_HighestTrap33) = True
        mIsMODCAvailableList(MODCEnum.MATS_MultipleTrapHour41) = True
        mIsMODCAvailableList(MODCEnum.MATS_MultipleTrapRATAHour42) = True
        mIsMODCAvailableList(MODCEnum.OtherQA53) = True

    End Sub

    ''' <summary>
    ''' Out-of-range values such as -1 or 992 return False instead of throwing.
    ''' </summary>
    Public Shared Function IsMODCAvailable(modc As Integer) As Boolean
        ' The bounds come from the array itself, so a change to the ReDim size is picked up here
        ' without editing this test. For example, 57 exceeds the upper bound 56 and returns False.
        If modc < mIsMODCAvailableList.GetLowerBound(0) OrElse modc > mIsMODCAvailableList.GetUpperBound(0) Then
            Return False
        Else
            ' Inside the range the stored flag decides, so 14 gives True and 15 gives False.
            Return mIsMODCAvailableList(modc)
        End If
    End Function

    ''' <summary>
    ''' Codes that are not available map to a substitute-data method. Unlisted unavailable codes,
    ''' including 00, 05 and 99, fall back to MaximumValue. Available codes other than 19 and 20
    ''' return the MCEnum member with value 0.
    ''' </summary>
    Public Shared Function ConvertMODCToMC(modc As MODCEnum) As MCFunctions.MCEnum
        ' Nothing sets mc to the enum's zero value, and any path below that assigns nothing
        ' returns that value.
        Dim mc As MCFunctions.MCEnum = Nothing
        ' The enum widens to Integer for the lookup, so 9901 falls outside the array and takes
        ' this branch.
        If Not IsMODCAvailable(modc) Then
            Select Case modc
                Case MODCEnum.HBHAAvg06
                    mc = MCFunctions.MCEnum.HourBeforeHourAfterAverage
                Case MODCEnum.InitialAvg07
                    mc = MCFunctions.MCEnum.InitialAverage
                Case MODCEnum.Lookback90Pct08
                    mc = MCFunctions.MCEnum.Lookback90thPercentile
                Case MODCEnum.Lookback95Pct09
                    mc = MCFunctions.MCEnum.Lookback95thPercentile
                Case MODCEnum.LookbackMax10
                    mc = MCFunctions.MCEnum.LookbackMaximum
                Case MODCEnum.LookbackAvg11
                    mc = MCFunctions.MCEnum.LookbackAverage
                Case MODCEnum.MPCMERMPF12
                    mc = MCFunctions.MCEnum.MaximumValue
                Case MODCEnum.MECMCR13
                    mc = MCFunctions.MCEnum.MaximumExpectedConcentration
                Case MODCEnum.LookbackMaxX125_15
                    mc = MCFunctions.MCEnum.LookbackMaximumX125
                Case MODCEnum.MPCMERBypass23
                    mc = MCFunctions.MCEnum.MaximumValue
                Case MODCEnum.MEROverRangeAndMissingDiluent25
                    mc = MCFunctions.MCEnum.MaximumValue
                ' Codes 34 and 35 share MATSInvalid, while 38 has no case of its own and lands on
                ' MaximumValue.
                Case MODCEnum.MATS_MissingOrInvalid34, MODCEnum.MATS_NotMonitored35
                    mc = MCFunctions.MCEnum.MATSInvalid
                Case MODCEnum.OtherSubstituteData55
                    mc = MCFunctions.MCEnum.OtherSubstitute
                Case MODCEnum.MATS_ZeroLoadInvalid39
                    mc = MCFunctions.MCEnum.ZeroLoadInvalid
                ' For example, 47 and 9901 are both unavailable and unlisted, so each returns
                ' MaximumValue.
                Case Else
                    mc = MCFunctions.MCEnum.MaximumValue
            End Select
        Else 'modc is available
            ' Only the sixteen flagged codes reach this branch. Codes 03, 04, 14 and the MATS trap
            ' codes have no case here and keep the zero value set above.
            Select Case modc
                ' Primary monitor data keeps the zero value.
                Case MODCEnum.PrimaryMonSys01
                ' For example, 20 passes the availability check and returns OverRange200Percent.
                Case MODCEnum.MPC200Pct19, MODCEnum.FullScaleRange200Pct20
                    mc = MCFunctions.MCEnum.OverRange200Percent
                Case MODCEnum.MATS_ZeroLoadInvalid39
                    mc = MCFunctions.MCEnum.ZeroLoadInvalid
            End Select
        End If
        Return mc
    End Function

    ''' <summary>
    ''' Convert.ToInt32 rounds half to even, so 1.5 gives 2 and 2.5 also gives 2. Values beyond the
    ''' Int32 range throw OverflowException.
    ''' </summary>
    Public Shared Function IsMODCQA(modc As Decimal) As Boolean
        ' For example, 16.6 rounds to 17 and returns True, while 17.5 rounds to 18 and returns
        ' False.
        Return IsMODCQA(Convert.ToInt32(modc))
    End Function

    ''' <summary>
    ''' True only for codes 01, 02, 17, 21 and 40.
    ''' </summary>
    Public Shared Function IsMODCQA(modc As Integer) As Boolean
        ' Aliases share values, so names such as CEM_Valid or LikeKind match these same cases.
        ' This set differs from the availability table: 40 is QA but not available, and 03 and 04
        ' are available but not QA.
        Select Case modc
            Case MODCEnum.PrimaryMonSys01, _
                    MODCEnum.BackupMonSys02, _
                    MODCEnum.LikeKindAnalyzer17, _
                    MODCEnum.NegativeReplacedWithZero21, _
                    MODCEnum.FuelSpecificOrProratedDefaultValue40
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Same set as IsMODCQA, plus the 200 percent codes 19 and 20.
    ''' </summary>
    Public Shared Function IsMODCQAor200Percent(modc As Integer) As Boolean
        ' For example, 19 returns True here but False from IsMODCQA.
        Select Case modc
            Case MODCEnum.PrimaryMonSys01, _
                    MODCEnum.BackupMonSys02, _
                    MODCEnum.LikeKindAnalyzer17, _
                    MODCEnum.MPC200Pct19, _
                    MODCEnum.FullScaleRange200Pct20, _
                    MODCEnum.NegativeReplacedWithZero21, _
                    MODCEnum.FuelSpecificOrProratedDefaultValue40
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' True only for the average and lookback codes 06 to 11. Codes 12, 13 and 15 return False.
    ''' </summary>
    Public Shared Function ShouldMODCBeReplacedWithMaxValueIfAddOnControlsNotOperating(modc As Integer) As Boolean
        ' All six codes are unavailable, and ConvertMODCToMC maps each of them to its own
        ' averaging or lookback member rather than to MaximumValue.
        Select Case modc
            Case MODCEnum.HBHAAvg06, MODCEnum.InitialAvg07, _
                    MODCEnum.Lookback90Pct08, MODCEnum.Lookback95Pct09, _
                    MODCEnum.LookbackMax10, MODCEnum.LookbackAvg11
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Uses the same half-to-even rounding as the Decimal overload of IsMODCQA.
    ''' </summary>
    Public Shared Function IsMODCInternalInvalidCode(modc As Decimal) As Boolean
        ' For example, 99.4 rounds to 99 and returns True, while 98.5 rounds to the even 98 and
        ' returns False.
        Return IsMODCInternalInvalidCode(Convert.ToInt32(modc))
    End Function
    ''' <summary>
    ''' True for 99 and 9901 to 9905. Codes 992 to 994 return False.
    ''' </summary>
    Public Shared Function IsMODCInternalInvalidCode(modc As Integer) As Boolean
        ' The aliases MS, PBS, None, Counter2 and Counter3 carry these same values and also return
        ' True.
        Select Case modc
            Case MODCEnum.Invalid99, _
                    MODCEnum.NOxRateInvalid_SubstMain9901, _
                    MODCEnum.NOxRateInvalid_SubstPB9902, _
                    MODCEnum.NOxRateChoose_SubstMainOrSubstPB9903, _
                    MODCEnum.NOxRateChoose_ValidMainOrSubstPB9904, _
                    MODCEnum.NOxRateChoose_ValidPBOrSubstMain9905
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class
