Option Explicit On
Option Strict On
Option Infer Off


Namespace Lantarel.Common.General

    ''' <summary>
    ''' Ranks monitor codes and sorts them into groups. A lower priority number wins when two codes
    ''' are combined.
    ''' </summary>
    Public Module MCFunctions
        ' Clone of similar code in GenMaint.cls.
        Public Enum MCEnum
            MC_Normal = 0 ' If originally zero, leave it as that.
            MC_PrimaryDrift = 11             ' We'll keep these two together.
            MC_AncillaryDrift = 12
            MC_ProcessDown = 13 '              Process Maintenance/Fault
            MC_Calibration = 14 '              Calibration/Test
            MC_PrevMaint = 15 '                Scheduled Maintenance, PM
            MC_PrimaryMalf = 16 '              Unscheduled Maintenance (malf)
            MC_AncillaryMalf = 17 '            Related Break (Ancillary Malf)
            MC_DarsMalf = 18 '                 DARS Malfunction
            MC_SampleMalf = 19 '               System Control, PM to sample (Sample Malf)
            MC_CorrMaint = 20 '                Corrective Maintenance
            MC_Other = 21 '                    Other
            MC_CommError = 22 '                Communications failure
            MC_TimeshareDown = 23 '            Timeshare Down
            MC_TimeshareCal = 24 '             Timeshare Cal/Mnt
            MC_Backflush = 25 '                Backflush Pulse
            MC_DBSubstitute_Derived = 26 '     Data substituted into the DB directly by a formula.
            MC_BadODBCData = 27 '              Formula doesn't return number for ODBC tags
            MC_FormulaInputOOR = 28
            MC_CalAndDown = 29 '               Calibration and/or Process Down
            MC_Timeshare = 30 '                HDR to write only Timeshare with no data
            MC_ValueOOR = 31
            MC_ValueOORDown = 32
            MC_DataNotQA = 33
            MC_InsufficientData = 34 '         Substituted only if IsSCAQMD = True and Rule 2012 = 1 - 3-Hour Average Subcode
            MC_200PctValue = 35
            MC_200PctValueHistData = 36
            MC_InvalidHistData = 37
            MC_ValidHistData = 38
            MC_DownHistData = 39
            MC_Substitute_AvgHBHA = 40
            MC_Substitute_AvgXHrsBA = 41
            MC_Substitute_30DayMax = 42
            MC_Substitute_365DayMax = 43
            MC_Substitute_MaxSinceCert = 44
            MC_Substitute_Other = 45
            MC_Substitute_75Initial = 46        ' Substitution using 75% of maximum potential rate
            MC_Substitute_75LookBackAvg = 47    ' Substitution using 75% of look-back average rate
            MC_Substitute_75_95Percent = 48     ' Substitution using 75-95% of maximum potential rate
            MC_Substitute_75_90Percent = 49     ' Substitution using 75-90% of maximum potential rate
            MC_Substitute_75LookBackMax = 50    ' Substitution using 75% of look back max rate
            MC_Substitute_MaxPotential = 51     ' Substitution using 100% of maximum potential rate
            MC_Substitute_Manual = 52           ' Substitution using manual reference value
            MC_SCAQMDUnitOffline = 53           ' SCAQMD Rule 2012 unit offline
            MC_SCAQMDUnitOfflineUnder5Pct = 54  ' SCAQMD Rule 2012 no CEMS data due to monitor system down for less than 5% of annual operating hours
            MC_SCAQMDValidUnder10Pct = 55       ' SCAQMD Rule 2012 no CEMS data, but QA included due to monitor system down for less than 10% of annual op hours
            MC_SCAQMDValid10Pct = 56            ' SCAQMD Rule 2012 no CEMS data, but QA included due to monitor system down for between 5% and 10% of annual op hours
            MC_SCAQMDValidOver95Pct = 57        ' SCAQMD Rule 2012 no CEMS data, but QA included due to CEMs downtime or missing days due to lack of consecutive daily operating cycles, but greater than 95% available data
            MC_SCAQMDInvalidOver95Pct = 58      ' SCAQMD Rule 2012 annual CEMS availability is less than 95%
            MC_Invalid_NoHDROverwrite = 59      ' SCAQMD Rule 2012 MC Bit/MC Map updated by ASM, no effect on HDR
            MC_DownNA = 60                      ' SCAQMD Rule 2012 down and unavailable DP
            MC_DiluentCap = 61                  ' Diluent Capping Exclusion
            MC_SCAQMDUnitOfflineMaint = 62      ' SCAQMD Rule 2012 hour qualifies as either SCAQMD maintenance or calibration
            MC_TooManyPartialHours = 63         ' SCAQMD Rule 2012 more than 3 maintenance or calibration qualifiers in 24 hours
            MC_ProcessDownMaint = 64            ' Process Maintenance when used with Substitute MC#78 i.e ( = sum of 64 and 78 = 142 )
            MC_ProcessDownBackflush = 65        ' Process Backflush Maintenance, when used with Substitute MC#78 i.e (sum = 143 ) 
            MC_SCAQMDInvalidNeeds10Pct = 66
            MC_NoSampleAvailable = 67
            MC_DownNA68 = 68
            MC_RealtimeDataUnavailable = 70
            MC_RealtimeDataExpired = 71
            MC_DataDoesNotExistInDB = 72
            MC_DataDoesNotExistInDBValid = 73
            MC_OOC4xPS = 74                     ' Out of control condition
            MC_ValidWithCalMaintQuads = 75      ' Valid with calibration and/or maintenance quadrants - readiness
            MC_NoValueForConstant = 77
            MC_ManualDataSubstNeeded = 78       ' Manual Data Substitution highlighting/reminder for user 
            MC_CalMaintHistData = 79            ' calibration and maintenance
            MC_Substitute_75MaxControlled = 80  ' Substitute with 90% or 95% of potential rate Appendix K - Kern
            MC_Substitute_75LookBackMaxX125 = 81  ' Substitute with 75% of Look-Back MAX Multiplier 1.25
            ''' <summary>
            ''' These three alias existing values: 0 is MC_Normal, 13 is MC_ProcessDown and 18 is
            ''' MC_DarsMalf. Each holds the largest priority number in its band (3999, 1999 and
            ''' 2990). Enum.ToString on these values may return either name.
            ''' </summary>
            MC_LowestPriorityGood = 0                   '   This always is 0 of course.
            MC_LowestPriorityDown = 13                  '   This is process down code.
            MC_LowestPriorityInvalid = 18               '   Whatever is above this is Invalid or OOR etc.
            HourBeforeHourAfterAverage = MC_Substitute_AvgHBHA
            InitialAverage = MC_Substitute_75Initial
            Lookback90thPercentile = MC_Substitute_75_90Percent
            Lookback95thPercentile = MC_Substitute_75_95Percent
            LookbackMaximum = MC_Substitute_75LookBackMax
            LookbackAverage = MC_Substitute_75LookBackAvg
            MaximumValue = MC_Substitute_MaxPotential
            MaximumExpectedConcentration = MC_Substitute_75MaxControlled
            LookbackMaximumX125 = MC_Substitute_75LookBackMaxX125
            MATSInvalid = MC_DataNotQA
            OtherSubstitute = MC_Substitute_Other
            OverRange200Percent = MC_200PctValue
            ZeroLoadInvalid = MC_DataNotQA
            Primary = MC_Normal
            SubstitutedData = MC_Substitute_Other
            SubstitutedData_NONUMC = MC_Substitute_Other
            Invalid45_DAHS = MC_DarsMalf
            NullValue = MC_DataDoesNotExistInDB
            DataPartiallyAvailable = MC_InsufficientData
            Unavailable_CEMNotRequired = MC_DataDoesNotExistInDBValid
            NAReportedCombustionBtuFuelMC = MC_DataDoesNotExistInDBValid
            InstrumentAverage = MC_Substitute_AvgHBHA
            InstrumentInitialValue = MC_Substitute_75Initial
            InstrumentSubstitution90th = MC_Substitute_75_90Percent
            InstrumentSubstitution95th = MC_Substitute_75_95Percent
            LookbackMaxPercentage = MC_Substitute_75LookBackMax
            MaxPotentialSubstituion = MC_Substitute_MaxPotential
            PSEUDO0 = MC_DBSubstitute_Derived
            PSEUDO1 = MC_BadODBCData
            SourceSpecificOtherStd = MC_Substitute_Other
            CalibrationDrift = MC_Calibration
            RangeChange = MC_Calibration
            UpscaleSpan = MC_Calibration
            PEMSMaintenance = MC_PrevMaint
            CEMSMaintenance = MC_CorrMaint
            DrifUp = MC_PrimaryDrift
            DriftDown = MC_AncillaryDrift
            PEMSAlarmFail = MC_PrimaryMalf
            CEMSAlarmFail = MC_AncillaryMalf
            ISODOWN = MC_SampleMalf
            SampleSystemMalf = MC_SampleMalf
            TimeChng = MC_DarsMalf
            TimeChngUTC = MC_DarsMalf
            UndefinedFuel = MC_DarsMalf
            DAHSMalf = MC_DarsMalf
            SourceSpecificOtherStdDown = MC_SampleMalf
            Calibration = MC_Calibration
            BiasCheck = MC_Calibration
            CalFailure = MC_OOC4xPS
            CalZeroCO2Failure = MC_OOC4xPS
            BypassFailure = MC_OOC4xPS
            MEqPurge = MC_Backflush
            AutoCalOutsDL = MC_PrimaryDrift
            AutoCalIntBias = MC_AncillaryDrift
            OnRunMeter = MC_Timeshare
            DA_1_CED = MC_Substitute_AvgHBHA
            DA_2_CED = MC_Substitute_AvgXHrsBA
            DA_3_CED = MC_Substitute_Other
            DA_4_CED = MC_Substitute_Manual
            missing = MC_DataDoesNotExistInDB
            RelativeAccuracyTestAudit_35 = MC_200PctValue
            QualityAssuranceCalibration_36 = MC_200PctValueHistData
            ScaleExceeded_29 = MC_CalAndDown
            CalibrationError = MC_200PctValue
            MaintenanceOrRepair = MC_200PctValueHistData
            FlowBelowSO2Limit = MC_200PctValue
            LoadBelowSO2Limit = MC_200PctValueHistData
            Span21TestPassFailAdjustmentInProgress = MC_200PctValue
            Span22TestPassFailAdjustmentNotInProgress = MC_200PctValueHistData
            LikeKindAnalyzers = MC_200PctValue
            LikeKindAnalyzersNV = MC_200PctValueHistData
            GoodStartupShutdown = MC_Substitute_Other
            StartupShutdownGOOD23F = MC_DownHistData
            Invalid = MC_LowestPriorityInvalid
            Valid_Section = MC_LowestPriorityGood
            Down_Section = MC_LowestPriorityDown
            Invalid_Section = MC_LowestPriorityInvalid
            noValue = MC_DataDoesNotExistInDB
            Good = MC_Normal
            Missing2xSubstitutionUsed = MC_200PctValue
            MissingNormalized2XSubUsed = MC_200PctValueHistData
        End Enum

        ''' <summary>
        ''' Marks unassigned slots. 2999 lies above every invalid code (up to 2990) and below every
        ''' substituted or valid code (from 3020). So an unknown code beats good data but loses to
        ''' any down or invalid code.
        ''' </summary>
        Private Const cPriorityForNonexistentMC As Integer = 2999

        ''' <summary>
        ''' One slot per code from 0 to MaxMonitorCode, 82 slots in all. An enum member above 81
        ''' needs MaxMonitorCode raised, or indexing it throws.
        ''' </summary>
        Private mMCPriority(0 To CInt(MaxMonitorCode)) As Integer

        ''' <summary>
        ''' Runs once, before the module is first used. The bands are: down 1000–1999, invalid
        ''' 2003–2990, substituted and valid 3020–3990, and MC_Normal at 3999. Gaps inside each band
        ''' leave room to insert codes. Codes 1–10, 69 and 76 keep the unassigned priority, and any
        ''' new code needs its own entry here.
        ''' </summary>
        Sub New()
            ' For all non-existent monitor codes, set them to a very low priority.
            For i0 As Integer = mMCPriority.GetLowerBound(0) To mMCPriority.GetUpperBound(0)
                mMCPriority(i0) = cPriorityForNonexistentMC
            Next


            ' Note: Good and Down are separated to make it easier to compare code
            ' and not have to change the numbers every time an MC is added.
            ' The highest monitor code is checked an substituted for (actually not really 
            ' substituted but that's how the programming is done these days).
            ' Technically it should be called the Highest Priority code, but we just
            ' use the Highest Monitor Code.
            ' For now (Release 4.19.0) we will relax it a bit and let substituted
            ' sources be TIED with Monitor Codes.
            ' If there is a Derived substitution, it will be reflected as such,
            ' And second strongest will win (for example manual substituted would win
            ' over a derived substitution such as will show up when you run a derived
            ' stream such as HI (also called Firebox 4, or CG4.)
            mMCPriority(CInt(MCEnum.MC_DownNA)) = 1000
            mMCPriority(CInt(MCEnum.MC_DownNA68)) = 1002
            mMCPriority(CInt(MCEnum.MC_ProcessDownMaint)) = 1005
            mMCPriority(CInt(MCEnum.MC_ProcessDownBackflush)) = 1007
            mMCPriority(CInt(MCEnum.MC_DownHistData)) = 1010
            mMCPriority(CInt(MCEnum.MC_ValueOORDown)) = 1020
            mMCPriority(CInt(MCEnum.MC_CalAndDown)) = 1030
            mMCPriority(CInt(MCEnum.MC_TimeshareDown)) = 1040
            ' MC_ProcessDown is the weakest down code, so any other down code combined with it
            ' wins.
            mMCPriority(CInt(MCEnum.MC_ProcessDown)) = 1999
            mMCPriority(CInt(MCEnum.MC_ManualDataSubstNeeded)) = 2003
            mMCPriority(CInt(MCEnum.MC_Invalid_NoHDROverwrite)) = 2005
            mMCPriority(CInt(MCEnum.MC_TimeshareCal)) = 2010
            mMCPriority(CInt(MCEnum.MC_Timeshare)) = 2020
            mMCPriority(CInt(MCEnum.MC_PrevMaint)) = 2030
            mMCPriority(CInt(MCEnum.MC_CorrMaint)) = 2040
            mMCPriority(CInt(MCEnum.MC_Backflush)) = 2050
            mMCPriority(CInt(MCEnum.MC_Calibration)) = 2060
            mMCPriority(CInt(MCEnum.MC_CalMaintHistData)) = 2063
            mMCPriority(CInt(MCEnum.MC_OOC4xPS)) = 2065
            mMCPriority(CInt(MCEnum.MC_PrimaryDrift)) = 2070
            mMCPriority(CInt(MCEnum.MC_AncillaryDrift)) = 2080
            mMCPriority(CInt(MCEnum.MC_PrimaryMalf)) = 2090
            mMCPriority(CInt(MCEnum.MC_AncillaryMalf)) = 2100
            mMCPriority(CInt(MCEnum.MC_SampleMalf)) = 2110
            mMCPriority(CInt(MCEnum.MC_InvalidHistData)) = 2120
            mMCPriority(CInt(MCEnum.MC_BadODBCData)) = 2130
            mMCPriority(CInt(MCEnum.MC_DataNotQA)) = 2140
            mMCPriority(CInt(MCEnum.MC_SCAQMDInvalidOver95Pct)) = 2150
            mMCPriority(CInt(MCEnum.MC_SCAQMDInvalidNeeds10Pct)) = 2152
            mMCPriority(CInt(MCEnum.MC_SCAQMDUnitOfflineMaint)) = 2154
            mMCPriority(CInt(MCEnum.MC_TooManyPartialHours)) = 2156
            mMCPriority(CInt(MCEnum.MC_ValueOOR)) = 2160
            mMCPriority(CInt(MCEnum.MC_NoSampleAvailable)) = 2165
            mMCPriority(CInt(MCEnum.MC_InsufficientData)) = 2170
            ' These rank after every specific fault code from 2003 to 2170 but still ahead of all
            ' substituted and good codes.
            mMCPriority(CInt(MCEnum.MC_Other)) = 2940
            mMCPriority(CInt(MCEnum.MC_FormulaInputOOR)) = 2950
            mMCPriority(CInt(MCEnum.MC_CommError)) = 2960
            mMCPriority(CInt(MCEnum.MC_DataDoesNotExistInDB)) = 2965
            mMCPriority(CInt(MCEnum.MC_NoValueForConstant)) = 2967
            mMCPriority(CInt(MCEnum.MC_RealtimeDataExpired)) = 2970
            mMCPriority(CInt(MCEnum.MC_RealtimeDataUnavailable)) = 2980
            mMCPriority(CInt(MCEnum.MC_DarsMalf)) = 2990
            ' Substituted
            mMCPriority(CInt(MCEnum.MC_DBSubstitute_Derived)) = 3020
            ' MC_DBSubstitute_Derived at 3020 outranks every other substitution. Example: combined
            ' with MC_Substitute_Manual (3025), it yields the derived code.
            mMCPriority(CInt(MCEnum.MC_Substitute_Manual)) = 3025
            mMCPriority(CInt(MCEnum.MC_Substitute_MaxPotential)) = 3030
            mMCPriority(CInt(MCEnum.MC_Substitute_75LookBackMaxX125)) = 3034
            mMCPriority(CInt(MCEnum.MC_Substitute_75MaxControlled)) = 3037
            mMCPriority(CInt(MCEnum.MC_Substitute_75LookBackMax)) = 3040
            mMCPriority(CInt(MCEnum.MC_Substitute_75_95Percent)) = 3050
            mMCPriority(CInt(MCEnum.MC_Substitute_75_90Percent)) = 3060
            mMCPriority(CInt(MCEnum.MC_Substitute_75LookBackAvg)) = 3070
            mMCPriority(CInt(MCEnum.MC_Substitute_75Initial)) = 3080
            mMCPriority(CInt(MCEnum.MC_Substitute_MaxSinceCert)) = 3090
            mMCPriority(CInt(MCEnum.MC_Substitute_365DayMax)) = 3100
            mMCPriority(CInt(MCEnum.MC_Substitute_30DayMax)) = 3110
            mMCPriority(CInt(MCEnum.MC_Substitute_AvgXHrsBA)) = 3120
            mMCPriority(CInt(MCEnum.MC_Substitute_AvgHBHA)) = 3130
            mMCPriority(CInt(MCEnum.MC_Substitute_Other)) = 3140
            mMCPriority(CInt(MCEnum.MC_200PctValue)) = 3150
            mMCPriority(CInt(MCEnum.MC_200PctValueHistData)) = 3160
            mMCPriority(CInt(MCEnum.MC_SCAQMDValidOver95Pct)) = 3170
            mMCPriority(CInt(MCEnum.MC_SCAQMDValid10Pct)) = 3180
            mMCPriority(CInt(MCEnum.MC_SCAQMDValidUnder10Pct)) = 3190
            mMCPriority(CInt(MCEnum.MC_SCAQMDUnitOffline)) = 3200
            mMCPriority(CInt(MCEnum.MC_SCAQMDUnitOfflineUnder5Pct)) = 3210
            mMCPriority(CInt(MCEnum.MC_ValidWithCalMaintQuads)) = 3230
            mMCPriority(CInt(MCEnum.MC_DiluentCap)) = 3240
            ' Valid historical and DB-valid data rank just above MC_Normal, so nearly any other
            ' code overrides them.
            mMCPriority(CInt(MCEnum.MC_ValidHistData)) = 3980
            mMCPriority(CInt(MCEnum.MC_DataDoesNotExistInDBValid)) = 3990
            ' lowest priority
            mMCPriority(CInt(MCEnum.MC_Normal)) = 3999
        End Sub ' New()

        ''' <summary>
        ''' This also sizes mMCPriority, so it must stay equal to the largest enum value, now 81.
        ''' </summary>
        Public Function MaxMonitorCode() As MCEnum
            Return MCEnum.MC_Substitute_75LookBackMaxX125
        End Function

        Public Function MinMonitorCode() As MCEnum
            Return MCEnum.MC_Normal
        End Function

        ' See if this is a valid monitor code.
        Public Function IsMonitorCode(ByVal mc As MCEnum) As Boolean
            ' The range check comes first because values outside 0–81 would index past the array.
            If (mc >= MinMonitorCode) AndAlso (mc <= MaxMonitorCode) Then
                Return (mMCPriority(CInt(mc)) <> cPriorityForNonexistentMC)
            Else
                Return False
            End If
        End Function


        ' Are we substituting this monitor code
        Public Function IsMonitorCodeSubstitutedData(ByVal mc As MCEnum) As Boolean
            Select Case mc
                ' Covers 40–52 plus 80 and 81. MC_DBSubstitute_Derived (26) is not counted here,
                ' though IsMonitorCodeGood accepts it.
                Case MCEnum.MC_Substitute_AvgHBHA To MCEnum.MC_Substitute_Manual, _
                     MCEnum.MC_Substitute_75MaxControlled, _
                     MCEnum.MC_Substitute_75LookBackMaxX125
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ' this funciton will not tell if MC is valid or invalid. This tells if monitor code 
        ' is down state such as "Process Down".
        Public Function IsMonitorCodeDown(ByVal mc As MCEnum) As Boolean
            ' These nine codes are exactly the ones with priorities in the 1000–1999 band.
            Select Case mc
                Case MCEnum.MC_ProcessDown, _
                   MCEnum.MC_TimeshareDown, _
                   MCEnum.MC_CalAndDown, _
                   MCEnum.MC_ValueOORDown, _
                   MCEnum.MC_DownHistData, _
                   MCEnum.MC_DownNA, _
                   MCEnum.MC_DownNA68, _
                   MCEnum.MC_ProcessDownMaint, _
                   MCEnum.MC_ProcessDownBackflush
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function IsMonitorCodeGood(ByVal mc As MCEnum) As Boolean
            Select Case mc
                ' Good means usable data. It includes substituted codes (40–52, 80, 81 and 26) and
                ' the range 53–57, but 58 falls outside that range.
                Case MCEnum.MC_Normal, MCEnum.MC_200PctValue, _
                        MCEnum.MC_200PctValueHistData, MCEnum.MC_ValidHistData, MCEnum.MC_DiluentCap, _
                        MCEnum.MC_DataDoesNotExistInDBValid, _
                        MCEnum.MC_ValidWithCalMaintQuads
                    Return True
                Case MCEnum.MC_Substitute_AvgHBHA To MCEnum.MC_Substitute_Manual, _
                    MCEnum.MC_Substitute_75MaxControlled, _
                        MCEnum.MC_Substitute_75LookBackMaxX125
                    Return True
                Case MCEnum.MC_DBSubstitute_Derived
                    Return True
                ' Case ranges use the enum values, so 53 To 57 depends on those members keeping
                ' their numbers.
                Case MCEnum.MC_SCAQMDUnitOffline To MCEnum.MC_SCAQMDValidOver95Pct
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function IsMCGoodAndNotSubstituted(ByVal lngCode As MCEnum) As Boolean
            ' The values are 0 MC_Normal, 35 and 36 the 200% codes, 38 MC_ValidHistData,
            ' 61 MC_DiluentCap, 75 MC_ValidWithCalMaintQuads and 53–57. No substitution code is
            ' included.
            Select Case CInt(lngCode)
                Case MCEnum.MC_Normal, MCEnum.MC_200PctValue, MCEnum.MC_200PctValueHistData, MCEnum.MC_ValidHistData, MCEnum.MC_DiluentCap, MCEnum.MC_ValidWithCalMaintQuads
                    Return True
                Case MCEnum.MC_SCAQMDUnitOffline To MCEnum.MC_SCAQMDValidOver95Pct
                    Return True
                Case Else
                    Return False
            End Select
        End Function 'Public Function IsMCGoodAndNotSubstituted( ByVal lngCode as MCEnum ) 

        Public Function IsMCOnlineOfflineStatusUncertain(ByVal mc As MCEnum) As Boolean
            Select Case CInt(mc)
                Case MCEnum.MC_SCAQMDUnitOffline, MCEnum.MC_SCAQMDUnitOfflineUnder5Pct
                    Return True
                Case Else
                    Return False
            End Select
            ' Controllers (such as Timing, Firebox 4, "Normalize to 3%" view, 
            ' Diluent Cap, etc) need to set offline (set all data values to null 
            ' and leave data blank) if the online/offline status of the DATAPOINT 
            ' is uncertain. Currently QS View, qualifies for Calibration over 
            ' something bad, SCAQMDUnitOfflineMaint, Process Maint, etc.
        End Function

        Public Function IsMonitorCodeUnknownUnitStatus(ByVal mc As MCEnum) As Boolean
            ' Drop through is intentional to consolodate code.
            ' A given monitor code will only fall into one particular group (at the moment)
            Select Case mc
                Case MCEnum.MC_DarsMalf, MCEnum.MC_CommError, _
                   MCEnum.MC_RealtimeDataUnavailable, MCEnum.MC_RealtimeDataExpired, _
                   MCEnum.MC_DataDoesNotExistInDB, MCEnum.MC_DataDoesNotExistInDBValid, _
                   MCEnum.MC_NoValueForConstant
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ' To prevent incorrect assignments, verifies the monitor code is a valid, specific to SCAQMD
        Public Function IsMonitorCodeSpecificToSCAQMD(ByVal mc As MCEnum) As Boolean
            Select Case mc
                Case MCEnum.MC_SCAQMDUnitOffline, MCEnum.MC_SCAQMDUnitOfflineUnder5Pct, _
                        MCEnum.MC_SCAQMDValidUnder10Pct, MCEnum.MC_SCAQMDValid10Pct, _
                            MCEnum.MC_SCAQMDValidOver95Pct, MCEnum.MC_SCAQMDInvalidOver95Pct, _
                                MCEnum.MC_SCAQMDUnitOfflineMaint, MCEnum.MC_SCAQMDInvalidNeeds10Pct
                    Return True
                Case Else
                    Return False
            End Select
        End Function
        ''' <summary>
        ''' Takes Long, so raw numeric codes can be passed, and an MCEnum widens to it implicitly.
        ''' The codes are 14 Calibration, 15 PrevMaint, 20 CorrMaint, 29 CalAndDown, 62
        ''' SCAQMDUnitOfflineMaint, 64 ProcessDownMaint and 79 CalMaintHistData.
        ''' </summary>
        Public Function IsMonitorCodeSCAQMDCalOrMaint(ByVal mc As Long) As Boolean
            Select Case mc
                Case MCEnum.MC_Calibration, MCEnum.MC_PrevMaint, MCEnum.MC_CorrMaint, MCEnum.MC_CalAndDown, MCEnum.MC_SCAQMDUnitOfflineMaint, MCEnum.MC_ProcessDownMaint, MCEnum.MC_CalMaintHistData
                    Return True
                Case Else
                    Return False
            End Select
        End Function
        Public Function ConvertDownMonitorCodeToSCAQMDMonitorCode(ByVal mc As MCEnum) As MCEnum
            ' IMPORTANT means those monitor codes (down MC) that are used by SCAQMD, so if you are to use down
            ' monitor code you MUST convert to its SCAQMD counter part.
            If IsMonitorCodeDown(mc) Then
                ' MC_DownNA and MC_DownNA68 have no case of their own and fall to Case Else,
                ' becoming MC_DarsMalf. Codes that are not down codes are returned unchanged.
                Select Case mc
                    Case MCEnum.MC_ProcessDown : Return MCEnum.MC_SCAQMDUnitOffline
                    Case MCEnum.MC_TimeshareDown : Return MCEnum.MC_Timeshare
                    Case MCEnum.MC_CalAndDown : Return MCEnum.MC_Calibration
                    Case MCEnum.MC_ValueOORDown : Return MCEnum.MC_ValueOOR
                    Case MCEnum.MC_DownHistData : Return MCEnum.MC_InvalidHistData
                    Case MCEnum.MC_ProcessDownMaint : Return MCEnum.MC_SCAQMDUnitOfflineMaint
                    Case MCEnum.MC_ProcessDownBackflush : Return MCEnum.MC_Backflush
                    Case Else : Return MCEnum.MC_DarsMalf
                End Select
            Else
                ' otherwise just pass back whatever came in as long as it already has no meaning in SCAQMD
                Return mc
            End If
        End Function

        Public Function CombineMonitorCodes(ByVal mc1 As MCEnum, ByVal mc2 As MCEnum) As MCEnum
            ' The lower priority number wins, and a tie returns mc1. Example: MC_Calibration
            ' (2060) with MC_Substitute_Manual (3025) gives MC_Calibration. Both codes must lie in
            ' 0–81, or indexing throws IndexOutOfRangeException.
            If (mMCPriority(CInt(mc1)) <= mMCPriority(CInt(mc2))) Then
                Return mc1
            Else
                Return mc2
            End If
        End Function
    End Module

End Namespace
