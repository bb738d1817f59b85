Public Module CDSDefs

    Public Enum CDSAvailabilityRules
        Part75Standard = 0
        Part75OzoneOnly = 1
        Part75Ozone = 2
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
    End Enum

    Public Enum CDSValidityTags
        Good = 0
        Invalid = 1
        Down = 2
        NonReplacable = 3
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
End Enum

Friend Structure CDSStatusBlockData
    Dim intStartIndex As Integer
    Dim intBlockSize As Integer
    Dim intValidity As CDSValidityTags
    Dim intStartIndexOfLookbackPeriod As Integer
End Structure
