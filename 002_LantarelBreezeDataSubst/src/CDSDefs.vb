Public Module CDSDefs

    Public Enum CDSAvailabilityRules
        Part75Standard = 0
        Part75OzoneOnly = 1
        Part75Ozone = 2
        Rule_98AOSC = Part75Standard
    End Enum

    Public Enum CDSSubstitutionRules
        StandardNOx = 0
        StandardSO2 = 1
        StandardO2 = 2
        StandardFuel = 3
        ReplaceWithMax = 4
        CoFireNOx = 5
        NonCoFireNOx = 6
        OzoneOnlyNOx = 7
        OzoneNonOzoneNOx = 8
        OzoneOnlyFuel = 9
        CoFireSO2 = 10
        NonCoFireSO2 = 11
        OzoneOnlySO2 = 12
        OzoneNonOzoneSO2 = 13
        OpBinNOx = 14
        NonOpBinNOx = 15
        OpBinFuel = 16
        NonOpBinFuel = 17
        COFireO2 = 18
        NonCoFireO2 = 19
        OzoneOnlyO2 = 20
        OzoneNonOzoneO2 = 21
        StandardHg = 22
        ' Numbered spellings: 1 to 9 as above; from 13 on one higher than the values here, so
        ' that 7, 8, 9, 13, 14, 21 and 22 are the seven ozone rules.
        Rule1 = StandardSO2
        Rule2 = StandardO2
        Rule3 = StandardFuel
        Rule4 = ReplaceWithMax
        Rule5 = CoFireNOx
        Rule6 = NonCoFireNOx
        Rule7 = OzoneOnlyNOx
        Rule8 = OzoneNonOzoneNOx
        Rule9 = OzoneOnlyFuel
        Rule13 = OzoneOnlySO2
        Rule14 = OzoneNonOzoneSO2
        Rule21 = OzoneOnlyO2
        Rule22 = OzoneNonOzoneO2
    End Enum

    Public Enum CDSValidityTags
        Good = 0
        Invalid = 1
        Down = 2
        NonReplacable = 3
        Missing = Invalid
        NonReplaceable = NonReplacable
        IsValid_SubstitutionAllowed_0 = Good
        IsValid_Normal_1 = Invalid
        IsNotValid_DownTimeTransient_2 = Down
        ' Hours already holding a manually substituted value: not valid data, never replaced.
        ManualSub = NonReplacable
        None = Good
    End Enum

    Public Enum CDSReplaceTags
        ''' <summary>
        ''' NotReplaced is -1, so it never collides with the replacement codes, which start at
        ''' 10.
        ''' </summary>
        NotReplaced = -1
        Initial = 10
        HourBeforeAfter = 11
        LookBackAvg = 12
        LookBack90th = 13
        LookBack95th = 14
        LookBackMax = 15
        MaxValue = 16
        MaxValueInitial = 17
        MaxControlledValueInitial = 18
        MaxControlledValue = 19
        LookBackMaxTimes125 = 20
        MaxValueAddOnControlsNotOperating = 21
        LookBackMaxControlled_ImplementedAsLookbackMax = 22
        LookbackPeriodAverage = HourBeforeAfter
        LookBackMaxControlledOff = LookBackMaxControlled_ImplementedAsLookbackMax
        ' The maximum of the next higher load bin, carried into an empty bin.
        LookBack10th = LookBackMax
        ' Spellings that carry the reported MODC: 6 to 11, 12 (three), 13 (two), 15, 10.
        NOX_CONC_AT_THIS_LOAD_LOWEST_IN_1YR_BACKFILL_CMS = HourBeforeAfter
        NOX_CONC_AT_THIS_LOAD_LOWEST_IN_1YR = Initial
        NOX_CONC_AT_THIS_LOAD_MED_IN_1YR_BACKFILL_CMS = LookBack90th
        CO2_VALUE_USED_BACKFILL_CMS = LookBack95th
        NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_BACKFILL_CMS = LookBackMax
        NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_6MOS_REPLACEMENT_XLS_4l7 = LookBackAvg
        NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_REPLACEMENT_XLS_4l1 = MaxValue
        NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_REPLACEMENT_XLS_4l2 = MaxValueInitial
        NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_COLUMN_L = MaxValueAddOnControlsNotOperating
        NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_6MOS_BACKFILL_CMS = MaxControlledValueInitial
        NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_COLUMN_T = MaxControlledValue
        NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_COLUMN_L2 = LookBackMaxTimes125
        NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_BACKFILL_CMS_2 = LookBackMaxControlled_ImplementedAsLookbackMax
    End Enum


    ''' <summary>
    ''' 8760 is 365 days of 24 hours.
    ''' </summary>
    Public Const CDSP75_NeededOpHours As Integer = 8760
    ''' <summary>
    ''' 3672 is 153 days of 24 hours.
    ''' </summary>
    Public Const CDSOzone_NeededOpHours As Integer = 3672
    ''' <summary>
    ''' 2160 is 90 days of 24 hours.
    ''' </summary>
    Public Const CDSNOx_NeededValidHours As Integer = 2160
    ''' <summary>
    ''' 720 is 30 days of 24 hours.
    ''' </summary>
    Public Const CDSSO2_NeededValidHours As Integer = 720

    ''' <summary>
    ''' Same 720-hour, 30-day span as the SO2 count, but counted in operating hours rather than
    ''' valid hours.
    ''' </summary>
    Public Const CDSFuel_NeededOpHours As Integer = 720

    ' The max # of past hours to go back looking for a non-substituted 
    ' looking back average/max,...as required by certain substitution rules
    Public Const CDSMaxLookBackHours As Integer = 26280
End Module

Public Enum CDSMessageTypes
    Information = 0
    Warning = 1
    [Error] = 2
    ''' <summary>
    ''' This value stands apart from the 0 to 2 severity levels.
    ''' </summary>
    InformationDisplayToUser = 10
    Error_ = [Error]
    Warning_ = Warning
    Info_ = Information
    InfoLimitedDisplay = InformationDisplayToUser
End Enum

Friend Structure CDSStatusBlockData
    Dim intStartIndex As Integer
    Dim intBlockSize As Integer
    Dim intValidity As CDSValidityTags
    Dim intStartIndexOfLookbackPeriod As Integer

    Enum CDSBlockValidityStatus
        GoodData = CDSValidityTags.Good
    End Enum
End Structure

''' <summary>
''' Tags of the hour before/after value that mark it as no measured average: Reale when no valid
''' hour was found on either side (the maximum), Partial for an initial maximum.
''' </summary>
Friend Module DPCInterface
    Friend Enum OpTagValues
        Reale = CDSReplaceTags.MaxValue
        [Partial] = CDSReplaceTags.MaxValueInitial
    End Enum
End Module
