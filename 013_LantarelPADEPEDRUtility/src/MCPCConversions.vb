' Converts monitor condition values and process condition values from the shared library's enums
' into fixed-width text codes. Each function works only on its arguments and the constants below,
' so there is no shared state and no call order. The two monitor condition functions use the same
' library tests, but in different orders, so one enum value can fall on different paths in each.
' Process conditions use a plain one-to-one lookup.
Imports Lantarel.Common

Public Module MCPCConversions

    ''' <summary>
    ''' Chooses how CedarMCToPadepMODC codes a value that is not primary: NV always gives NV, DA
    ''' gives DA only when IsMonitorCodeGood passes (NV otherwise), and FromPID, the default, picks
    ''' a code per enum value.
    ''' </summary>
    Public Enum MODCDeterminationEnum
        NV
        DA
        FromPID
    End Enum

    ''' <summary>
    ''' Monitor condition codes are two characters; "??" is only the starting value of
    ''' CedarMCToPadepMC.
    ''' </summary>
    Public Const CONST_MC_UNKNOWN As String = "??"
    Public Const CONST_MC_GOOD As String = "00"
    Public Const CONST_MC_DOWN As String = "13"
    Public Const CONST_MC_DAHSMALF As String = "18"
    Public Const CONST_MC_CAL As String = "14"
    Public Const CONST_MC_PMAINT As String = "15"
    Public Const CONST_MC_CMAINT As String = "20"
    Public Const CONST_MC_PDRIFT As String = "11"
    Public Const CONST_MC_ADRIFT As String = "12"
    Public Const CONST_MC_PMALF As String = "16"
    Public Const CONST_MC_AMALF As String = "17"
    Public Const CONST_MC_SAMPLEMALF As String = "19"
    Public Const CONST_MC_OTHER As String = "21"

    ''' <summary>
    ''' Process condition codes are also two characters; PCToPC returns "??" for any enum value it
    ''' does not list.
    ''' </summary>
    Public Const CONST_PC_UNKNOWN As String = "??"
    Public Const CONST_PC_NORMAL As String = "08"
    Public Const CONST_PC_START As String = "03"
    Public Const CONST_PC_SHUT As String = "04"
    Public Const CONST_PC_FUELCHANGE As String = "01"
    Public Const CONST_PC_CONTRLEQUPMALF As String = "02"
    Public Const CONST_PC_LEVELCHANGE As String = "05"
    Public Const CONST_PC_CLEANPROCEQUP As String = "06"
    Public Const CONST_PC_CLEANCONTRLEQUP As String = "07"
    Public Const CONST_PC_OTHER As String = "09"

    ''' <summary>
    ''' These codes are three characters wide, with short ones padded by a trailing space, so every
    ''' result has the same length.
    ''' </summary>
    Public Const CONST_MODC_UNKNOWN As String = "???"
    Public Const CONST_MODC_PRIMARY As String = "P  "
    Public Const CONST_MODC_NV As String = "NV "
    Public Const CONST_MODC_DA As String = "DA "
    Public Const CONST_MODC_HBAAVERAGE As String = "06 "
    Public Const CONST_MODC_INITIAL As String = "07 "
    Public Const CONST_MODC_90PERCENT As String = "08 "
    Public Const CONST_MODC_95PERCENT As String = "09 "
    Public Const CONST_MODC_LOOKBACKAVERAGE As String = "11 "
    Public Const CONST_MODC_LOOKBACKMAX As String = "10 "
    Public Const CONST_MODC_MAXPOTENTIAL As String = "12 "
    Public Const CONST_MODC_OTHER As String = "13 "


    ''' <summary>
    ''' The first test wins over modcMethod, so a down code is reported as primary "P  ", not NV.
    ''' Example: InstrumentSubstitution90th with the default FromPID skips the first test only if it
    ''' is not good-and-unsubstituted, then the Select returns "08 ".
    ''' </summary>
    Public Function CedarMCToPadepMODC(ByVal mc As General.MCFunctions.MCEnum, Optional ByVal modcMethod As MODCDeterminationEnum = MODCDeterminationEnum.FromPID) As String
        ' Each branch of the If chain overwrites this starting value through the function-name
        ' variable and falls through to End Function, while the Select branches return at once.
        CedarMCToPadepMODC = CONST_MODC_UNKNOWN

        If General.MCFunctions.IsMCGoodAndNotSubstituted(mc) OrElse General.MCFunctions.IsMonitorCodeDown(mc) Then
            CedarMCToPadepMODC = CONST_MODC_PRIMARY
        ElseIf modcMethod = MODCDeterminationEnum.NV Then
            CedarMCToPadepMODC = CONST_MODC_NV
        ElseIf modcMethod = MODCDeterminationEnum.DA Then
            ' Example: with DA, a code that fails the first test but passes IsMonitorCodeGood
            ' gives "DA "; one that fails both gives "NV ".
            If General.MCFunctions.IsMonitorCodeGood(mc) Then
                CedarMCToPadepMODC = CONST_MODC_DA
            Else
                CedarMCToPadepMODC = CONST_MODC_NV
            End If
        Else
            ' Enum values not listed below, including any new ones, are reported as primary "P  ";
            ' PSEUDO0 maps to the same DA code the DA method uses.
            Select Case mc
                Case General.MCFunctions.MCEnum.InstrumentAverage
                    Return CONST_MODC_HBAAVERAGE
                Case General.MCFunctions.MCEnum.InstrumentInitialValue
                    Return CONST_MODC_INITIAL
                Case General.MCFunctions.MCEnum.InstrumentSubstitution90th
                    Return CONST_MODC_90PERCENT
                Case General.MCFunctions.MCEnum.InstrumentSubstitution95th
                    Return CONST_MODC_95PERCENT
                Case General.MCFunctions.MCEnum.LookbackAverage
                    Return CONST_MODC_LOOKBACKAVERAGE
                Case General.MCFunctions.MCEnum.LookbackMaxPercentage
                    Return CONST_MODC_LOOKBACKMAX
                Case General.MCFunctions.MCEnum.MaxPotentialSubstituion
                    Return CONST_MODC_MAXPOTENTIAL
                Case General.MCFunctions.MCEnum.PSEUDO0
                    Return CONST_MODC_DA
                Case General.MCFunctions.MCEnum.SourceSpecificOtherStd
                    Return CONST_MODC_OTHER
                Case Else
                    Return CONST_MODC_PRIMARY
            End Select
        End If

    End Function


    ''' <summary>
    ''' Order matters: down is checked before maskInvalid, so a down code stays "13" even when
    ''' masking; otherwise maskInvalid turns every remaining code into "00". Substituted data also
    ''' counts as "00" unless substitutedIsInvalid is set. Example: a substituted code with
    ''' substitutedIsInvalid = True reaches the Select, and if it is not listed there it comes out
    ''' as "18".
    ''' </summary>
    Public Function CedarMCToPadepMC(ByVal mc As General.MCFunctions.MCEnum, Optional ByVal substitutedIsInvalid As Boolean = False, Optional ByVal maskInvalid As Boolean = False) As String
        CedarMCToPadepMC = CONST_MC_UNKNOWN
        If General.MCFunctions.IsMonitorCodeDown(mc) Then
            CedarMCToPadepMC = CONST_MC_DOWN
        ElseIf General.MCFunctions.IsMCGoodAndNotSubstituted(mc) OrElse maskInvalid Then
            CedarMCToPadepMC = CONST_MC_GOOD
        ElseIf General.MCFunctions.IsMonitorCodeSubstitutedData(mc) AndAlso Not substitutedIsInvalid Then
            CedarMCToPadepMC = CONST_MC_GOOD
        Else
            ' Several values share one code: CalibrationDrift, RangeChange and UpscaleSpan give
            ' "14"; ISODOWN, SampleSystemMalf and SourceSpecificOtherStdDown give "19". PSEUDO1,
            ' TimeChng, TimeChngUTC, UndefinedFuel, DAHSMalf and any unlisted value give "18".
            Select Case mc
                Case General.MCFunctions.MCEnum.PSEUDO1
                    Return CONST_MC_DAHSMALF
                Case General.MCFunctions.MCEnum.CalibrationDrift
                    Return CONST_MC_CAL
                Case General.MCFunctions.MCEnum.RangeChange
                    Return CONST_MC_CAL
                Case General.MCFunctions.MCEnum.UpscaleSpan
                    Return CONST_MC_CAL
                Case General.MCFunctions.MCEnum.PEMSMaintenance
                    Return CONST_MC_PMAINT
                Case General.MCFunctions.MCEnum.CEMSMaintenance
                    Return CONST_MC_CMAINT
                Case General.MCFunctions.MCEnum.DrifUp
                    Return CONST_MC_PDRIFT
                Case General.MCFunctions.MCEnum.DriftDown
                    Return CONST_MC_ADRIFT
                Case General.MCFunctions.MCEnum.PEMSAlarmFail
                    Return CONST_MC_PMALF
                Case General.MCFunctions.MCEnum.CEMSAlarmFail
                    Return CONST_MC_AMALF
                Case General.MCFunctions.MCEnum.ISODOWN
                    Return CONST_MC_SAMPLEMALF
                Case General.MCFunctions.MCEnum.SampleSystemMalf
                    Return CONST_MC_SAMPLEMALF
                Case General.MCFunctions.MCEnum.TimeChng
                    Return CONST_MC_DAHSMALF
                Case General.MCFunctions.MCEnum.TimeChngUTC
                    Return CONST_MC_DAHSMALF
                Case General.MCFunctions.MCEnum.UndefinedFuel
                    Return CONST_MC_DAHSMALF
                Case General.MCFunctions.MCEnum.DAHSMalf
                    Return CONST_MC_DAHSMALF
                Case General.MCFunctions.MCEnum.SourceSpecificOtherStdDown
                    Return CONST_MC_SAMPLEMALF
                Case Else
                    Return CONST_MC_DAHSMALF
            End Select
        End If
    End Function

    ''' <summary>
    ''' Both stack flow variants count as normal operation "08"; any other unlisted value gives
    ''' "??", which is the same text as the monitor condition unknown code.
    ''' </summary>
    Public Function PCToPC(ByVal pc As General.PCFunctions.PCEnum) As String
        Select Case pc
            Case General.PCFunctions.PCEnum.standard_stack_flow, General.PCFunctions.PCEnum.derived_stack_flow
                Return CONST_PC_NORMAL
            Case General.PCFunctions.PCEnum.startup
                Return CONST_PC_START
            Case General.PCFunctions.PCEnum.shutdown
                Return CONST_PC_SHUT
            Case General.PCFunctions.PCEnum.fuel_change
                Return CONST_PC_FUELCHANGE
            Case General.PCFunctions.PCEnum.controlequip_malf
                Return CONST_PC_CONTRLEQUPMALF
            Case General.PCFunctions.PCEnum.level_control_change
                Return CONST_PC_LEVELCHANGE
            Case General.PCFunctions.PCEnum.cleaning_procequip
                Return CONST_PC_CLEANPROCEQUP
            Case General.PCFunctions.PCEnum.cleaning_controlequip
                Return CONST_PC_CLEANCONTRLEQUP
            Case General.PCFunctions.PCEnum.other
                Return CONST_PC_OTHER
            Case Else
                Return CONST_PC_UNKNOWN
        End Select
    End Function

End Module
