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
        MPC200Pct19 = 19
        FullScaleRange200Pct20
        NegativeReplacedWithZero21
        InletMonitor22
        MPCMERBypass23
        MCRBypass24
        MEROverRangeAndMissingDiluent25
        LowHeatInputReplacedWith1Mmbtu26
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
        MissingConcentrationData46 = 46
        AvailableButNotUsed47
        MissingButNotUsed48
        OtherQA53 = 53
        OtherQA54
        OtherSubstituteData55
        Invalid99 = 99
        DoNotReport_StackNotInUse992 = 992
        DoNotReport_InvalidO2ForMoistureOnly993
        DoNotReport_O2WhenModc23NOxRate994
        NOxRateInvalid_SubstMain9901 = 9901
        NOxRateInvalid_SubstPB9902
        NOxRateChoose_SubstMainOrSubstPB9903
        NOxRateChoose_ValidMainOrSubstPB9904
        NOxRateChoose_ValidPBOrSubstMain9905
        LMEI = AvailableButNotUsed47
        LMEI_III = MissingButNotUsed48
    End Enum


    Private Sub New()

    End Sub

    ''' <summary>
    ''' ReDim (56) makes 57 entries, all False until set here. Codes above 56, such as 99 or 9901,
    ''' fall outside the array and are never available.
    ''' </summary>
    Shared Sub New()
        ReDim mIsMODCAvailableList(56)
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
        If modc < mIsMODCAvailableList.GetLowerBound(0) OrElse modc > mIsMODCAvailableList.GetUpperBound(0) Then
            Return False
        Else
            Return mIsMODCAvailableList(modc)
        End If
    End Function

    ''' <summary>
    ''' Codes that are not available map to a substitute-data method. Unlisted unavailable codes,
    ''' including 00, 05 and 99, fall back to MaximumValue. Available codes other than 19 and 20
    ''' return the MCEnum member with value 0.
    ''' </summary>
    Public Shared Function ConvertMODCToMC(modc As MODCEnum) As MCFunctions.MCEnum
        Dim mc As MCFunctions.MCEnum = Nothing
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
                Case MODCEnum.MATS_MissingOrInvalid34, MODCEnum.MATS_NotMonitored35
                    mc = MCFunctions.MCEnum.MATSInvalid
                Case MODCEnum.OtherSubstituteData55
                    mc = MCFunctions.MCEnum.OtherSubstitute
                Case Else
                    mc = MCFunctions.MCEnum.MaximumValue
            End Select
        Else 'modc is available
            Select Case modc
                ' Primary monitor data keeps the zero value.
                Case MODCEnum.PrimaryMonSys01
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
        Return IsMODCQA(Convert.ToInt32(modc))
    End Function

    ''' <summary>
    ''' True only for codes 01, 02, 17, 21 and 40.
    ''' </summary>
    Public Shared Function IsMODCQA(modc As Integer) As Boolean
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
        Return IsMODCInternalInvalidCode(Convert.ToInt32(modc))
    End Function
    ''' <summary>
    ''' True for 99 and 9901 to 9905. Codes 992 to 994 return False.
    ''' </summary>
    Public Shared Function IsMODCInternalInvalidCode(modc As Integer) As Boolean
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
