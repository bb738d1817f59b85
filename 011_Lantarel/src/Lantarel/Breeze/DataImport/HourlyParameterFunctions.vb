' Builds and parses the dotted item names that identify hourly parameter registers, and supplies
' per-parameter metadata used during import: rounding digits, format strings, expected value
' types, CID/MID companion parameters and MC exclusions. AssembleItemName and ParseItemName mirror
' each other. The enum name is split at its last underscore into the third and fourth segments,
' and parsing joins those segments back with an underscore before calling Enum.Parse. Both sides
' use GetParamGroupForParam, which rounds the enum value down to a multiple of 100, and
' IsFuelTypeRequiredForParamGroup, which decides whether a parenthesized fuel type belongs in the
' third segment. Every function is Shared and keeps no state, so the calls can come in any order.
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MessageRaising
Imports Lantarel.Common.General.StringRoutines
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General.DateTimeRoutines
Imports Lantarel.Breeze.XmlMonPlan
Imports System.Text
Imports Lantarel.Common.General.MCFunctions


Namespace Lantarel.Breeze.DataImport

    ''' <summary>
    ''' Holds only Shared functions. The Private constructor below stops callers from creating
    ''' instances, so every member is reached through the class name.
    ''' </summary>
    Public Class HourlyParameterFunctions

#Region "Item Names"
        Private Sub New()
            '---------------------------------------------------------
            '   Class to prevent new instances.
            '---------------------------------------------------------
        End Sub


        ''' <summary>
        ''' Produces "ORIS.USP.PARAM(FUEL).SUBPARAM". For oris 1234, uspID " gen1 " and NOxppm_CID
        ''' the result is "001234.GEN1.NOXPPM.CID". The uspID must not be Nothing, because ToUpper
        ''' is called on it directly. Only AssembleShortItemName checks anything, and it checks only
        ''' the fuel type against the parameter group.
        ''' </summary>
        Public Shared Function AssembleItemName(ByVal oris As Integer, ByVal uspID As String, _
            ByVal param As BreezeHourlyParameterEnum, Optional ByVal fuelType As String = Nothing) As String
            '-------------------------------------------------------------------
            '       Construct (and precisely format) an ItemName.
            '
            '   Inputs:
            '   uspID       e.g. "GEN1" or "NOXC" 
            '   parameter   Texts per commands in parameter file (not case-sensitive)
            '   subparam    Texts per data fields in DB file (not case-sensitive)
            '   fuelType    Fuel type code (e.g. PL, NG, LSD, PRB, etc)
            '-------------------------------------------------------------------
            Dim itemName As New StringBuilder
            Dim uspParamSubparam As String = param.ToString.ToUpper


            ' The "000000" custom format left-pads with zeros to six digits, so 1234 becomes
            ' "001234". A value above 999999 keeps all its digits, and ParseItemName then rejects
            ' it as out of range.
            itemName.Append(oris.ToString("000000"))
            itemName.Append("."c)
            itemName.Append(uspID.ToUpper.Trim)
            itemName.Append("."c)
            ' The short name supplies the last two segments and any fuel type. This gives the four
            ' dot-separated parts that ParseItemName expects, as long as the enum name contains an
            ' underscore and neither the uspID nor the fuel type contains a dot.
            itemName.Append(AssembleShortItemName(param, fuelType))

            Return itemName.ToString
        End Function

        ''' <summary>
        ''' Builds the "PARAM(FUEL).SUBPARAM" tail of an item name from the upper-cased enum name.
        ''' Everything before the last underscore is the parameter and everything after it is the
        ''' subparameter. For NOxppm_PB_VMC this gives "NOXPPM_PB.VMC", which ParseItemName rejoins
        ''' as "NOXPPM_PB_VMC". Unknown yields the fixed text "?????" with no fuel-type check.
        ''' </summary>
        Public Shared Function AssembleShortItemName(ByVal param As BreezeHourlyParameterEnum, _
            Optional ByVal fuelType As String = Nothing) As String
            '-------------------------------------------------------------------
            '       Construct (and precisely format) an ItemName.
            '
            '   Inputs:
            '   uspID       e.g. "GEN1" or "NOXC" 
            '   parameter   Texts per commands in parameter file (not case-sensitive)
            '   subparam    Texts per data fields in DB file (not case-sensitive)
            '   fuelType    Fuel type code (e.g. PL, NG, LSD, PRB, etc)
            '-------------------------------------------------------------------
            Dim itemName As New StringBuilder
            ' The name comes from FirstEnumName and is upper-cased, so the item name is upper case
            ' whatever casing the enum member uses.
            Dim uspParamSubparam As String = FirstEnumName(param).ToUpper
            ' LastIndexOf rather than IndexOf keeps multi-word parameter names such as NOXPPM_PB
            ' together and splits off only the final subparameter word.
            Dim posUsp As Integer = uspParamSubparam.LastIndexOf("_"c)

            ' This check runs before any split or fuel-type test, so an Unknown parameter never
            ' raises BDI-0001, even when a fuel type is passed.
            If param = BreezeHourlyParameterEnum.Unknown Then
                itemName.Append("?????")
                Return itemName.ToString
            End If

            If posUsp >= 0 Then
                itemName.Append(uspParamSubparam.Substring(0, posUsp))
            Else
                itemName.Append(uspParamSubparam)
            End If
            ' The warning fires when the group's requirement from IsFuelTypeRequiredForParamGroup
            ' and the Not IsStringNZS test on fuelType differ under Xor. In that case nothing is
            ' appended for the fuel type, but the name is still built. Otherwise a non-empty fuel
            ' type is upper-cased and wrapped in parentheses after the parameter text.
            If IsFuelTypeRequiredForParamGroup(GetParamGroupForParam(param)) Xor _
                    Not IsStringNZS(fuelType) Then
                ' The severity is Warning, so the caller still receives a name. The Param detail
                ' is concatenated with &, which converts the enum through its underlying integer,
                ' so the message shows the numeric value rather than the name.
                RaiseMessage(SeverityLevel.Warning, "BDI-0001", "Fuel type code is missing/provided but is/is not required.", _
                    "Param=" & param, "FuelType=" & fuelType)
            ElseIf fuelType IsNot Nothing AndAlso fuelType.Length <> 0 Then
                itemName.Append("("c)
                itemName.Append(fuelType.ToUpper)
                itemName.Append(")"c)
            End If
            ' The dot is written after the optional "(FUEL)", so the fuel type stays inside the
            ' third segment, where ParseItemName looks for it.
            itemName.Append("."c)
            itemName.Append(uspParamSubparam.Substring(posUsp + 1))

            Return itemName.ToString
        End Function

        ''' <summary>
        ''' Decides whether a parameter group's item names carry a fuel type in parentheses. Four
        ''' groups (Gas, Oil, SO2RateF23 and Calibration) return True. Every other group, including
        ''' any value not listed, returns False. ParseItemName applies the same answer to reject
        ''' names that wrongly have or lack a fuel type.
        ''' </summary>
        Friend Shared Function IsFuelTypeRequiredForParamGroup(ByVal paramGroup As BreezeHourlyParameterGroupEnum) As Boolean
            '-------------------------------------------------------------------
            '       Returns True if the param group includes a fuel type, 
            '   else returns false
            '-------------------------------------------------------------------

            Select Case paramGroup
                Case BreezeHourlyParameterGroupEnum.Gas, BreezeHourlyParameterGroupEnum.Oil
                    Return True
                Case BreezeHourlyParameterGroupEnum.SO2RateF23
                    Return True
                Case BreezeHourlyParameterGroupEnum.Calibration
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Derives the group by integer-dividing the enum value by 100 and multiplying back, so a
        ''' parameter numbered 305 maps to group 300. This works only while each group's parameters
        ''' are numbered inside the block of 100 that starts at the group's own value.
        ''' DebuggerStepThrough makes the debugger step over this one-liner.
        ''' </summary>
        <System.Diagnostics.DebuggerStepThrough()> _
        Friend Shared Function GetParamGroupForParam(ByVal param As BreezeHourlyParameterEnum) As BreezeHourlyParameterGroupEnum
            '-------------------------------------------------------------------
            '       Return parameter group for the input parameter, ignoring 
            '   the subparameter.
            '       Assumes groups are arranged into groups of 100.
            '-------------------------------------------------------------------
            Return CType((param \ 100) * 100, BreezeHourlyParameterGroupEnum)
        End Function
#End Region

#Region "Parameter-related"
        ''' <summary>
        ''' Maps a parameter group to its CID parameter for the eight groups listed. Other groups,
        ''' such as NOxRate, Gas and Oil, fall to Case Else. Returning Nothing from a function typed
        ''' as an enum yields that enum's zero value.
        ''' </summary>
        Public Shared Function GetCIDParameter(ByVal paramGroup As BreezeHourlyParameterGroupEnum) As BreezeHourlyParameterEnum
            '-------------------------------------------------------------------
            '       Return CID param for the param group.  Return "Unknown" if
            '   argument isn't recognized.
            '-------------------------------------------------------------------
            Select Case paramGroup
                Case BreezeHourlyParameterGroupEnum.NOxppm
                    Return BreezeHourlyParameterEnum.NOxppm_CID
                Case BreezeHourlyParameterGroupEnum.SO2ppm
                    Return BreezeHourlyParameterEnum.SO2ppm_CID
                Case BreezeHourlyParameterGroupEnum.Flow
                    Return BreezeHourlyParameterEnum.Flow_CID
                Case BreezeHourlyParameterGroupEnum.CO2
                    Return BreezeHourlyParameterEnum.CO2_CID
                Case BreezeHourlyParameterGroupEnum.O2Dry
                    Return BreezeHourlyParameterEnum.O2Dry_CID
                Case BreezeHourlyParameterGroupEnum.O2Wet
                    Return BreezeHourlyParameterEnum.O2Wet_CID
                Case BreezeHourlyParameterGroupEnum.Moisture
                    Return BreezeHourlyParameterEnum.Moisture_CID
                ' The PM group maps to PMmgscm_CID, so here the parameter name differs from the
                ' group name, unlike the other cases.
                Case BreezeHourlyParameterGroupEnum.PM
                    Return BreezeHourlyParameterEnum.PMmgscm_CID
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Follows the same pattern as GetCIDParameter but covers eleven groups. NOxRate, Gas and
        ''' Oil have an MID parameter even though they have no CID one.
        ''' </summary>
        Public Shared Function GetMIDParameter(ByVal paramGroup As BreezeHourlyParameterGroupEnum) As BreezeHourlyParameterEnum
            '-------------------------------------------------------------------
            '       Return MID param for the param group.  Return "Unknown" if
            '   argument isn't recognized.
            '-------------------------------------------------------------------
            Select Case paramGroup
                Case BreezeHourlyParameterGroupEnum.NOxppm
                    Return BreezeHourlyParameterEnum.NOxppm_MID
                Case BreezeHourlyParameterGroupEnum.NOxRate
                    Return BreezeHourlyParameterEnum.NOxRate_MID
                Case BreezeHourlyParameterGroupEnum.SO2ppm
                    Return BreezeHourlyParameterEnum.SO2ppm_MID
                Case BreezeHourlyParameterGroupEnum.Flow
                    Return BreezeHourlyParameterEnum.Flow_MID
                Case BreezeHourlyParameterGroupEnum.CO2
                    Return BreezeHourlyParameterEnum.CO2_MID
                Case BreezeHourlyParameterGroupEnum.O2Dry
                    Return BreezeHourlyParameterEnum.O2Dry_MID
                Case BreezeHourlyParameterGroupEnum.O2Wet
                    Return BreezeHourlyParameterEnum.O2Wet_MID
                Case BreezeHourlyParameterGroupEnum.Moisture
                    Return BreezeHourlyParameterEnum.Moisture_MID
                Case BreezeHourlyParameterGroupEnum.Gas
                    Return BreezeHourlyParameterEnum.Gas_MID
                Case BreezeHourlyParameterGroupEnum.Oil
                    Return BreezeHourlyParameterEnum.Oil_MID
                Case BreezeHourlyParameterGroupEnum.PM
                    Return BreezeHourlyParameterEnum.PMmgscm_MID
                Case Else
                    ' An unrecognized group gives the enum's zero value, as in GetCIDParameter.
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Returns the number of decimal places to round to before the value goes to the database,
        ''' or a null Integer? when none is set. The counts track the decimals in GetFormatString:
        ''' Oil_Sulfur gives 4 with "0.0000", and Oil_Density gives 5 with "0.00000". Parameters
        ''' that have a format string but no entry here get Nothing, as does every unlisted
        ''' parameter. Examples are Unit_Load, Unit_Bin and the control-status flags.
        ''' </summary>
        Public Shared Function GetRoundingDigits(ByVal param As BreezeHourlyParameterEnum) As Integer?
            '-------------------------------------------------------------------
            '       Determine rounding digits, if any, to be used when the
            '   parameter is passed into the database.
            '-------------------------------------------------------------------
            Select Case param
                ' The digits follow the parameter's kind. Every Bias parameter takes 3 and every
                ' time fraction takes 2. The VMC readings take 1, except Flow_VMC (0) and
                ' PMmgscm_VMC (Nothing).
                Case BreezeHourlyParameterEnum.NOxppm_VMC ' "NOxppm_VMC"
                    Return 1
                Case BreezeHourlyParameterEnum.NOxppm_PB_VMC  '"NOxppm_PB_VMC"
                    Return 1
                Case BreezeHourlyParameterEnum.NOxppm_Bias  '"NOxppm_Bias"
                    Return 3
                Case BreezeHourlyParameterEnum.NOxRate_Bias ',"NOxRate_Bias"
                    Return 3
                Case BreezeHourlyParameterEnum.NOxRate_PB_Bias ',"NOxRate_PB_Bias"
                    Return 3
                Case BreezeHourlyParameterEnum.SO2ppm_VMC '"SO2ppm_VMC"
                    Return 1
                Case BreezeHourlyParameterEnum.SO2ppm_Bias  '"SO2ppm_Bias"
                    Return 3
                Case BreezeHourlyParameterEnum.SO2ppm_VLSFuelTime ',"SO2ppm_VLSFuelTime"
                    Return 2
                Case BreezeHourlyParameterEnum.SO2RateF23_Time ',"SO2RateF23_Time":
                    Return 2
                Case BreezeHourlyParameterEnum.SO2RateCEM_Time ',"SO2RateCEM_Time"
                    Return 2

                ' Flow_VMC rounds to whole numbers, matching its "0" format string.
                Case BreezeHourlyParameterEnum.Flow_VMC ',"Flow_VMC"
                    Return 0
                Case BreezeHourlyParameterEnum.Flow_Bias ',"Flow_Bias"
                    Return 3
                Case BreezeHourlyParameterEnum.CO2_VMC ',"CO2_VMC"
                    Return 1
                Case BreezeHourlyParameterEnum.CO2_PB_VMC ',"CO2_PB_VMC"
                    Return 1
                Case BreezeHourlyParameterEnum.O2Dry_VMC ',"O2Dry_VMC"
                    Return 1
                Case BreezeHourlyParameterEnum.O2Dry_PB_VMC ',"O2Dry_PB_VMC"
                    Return 1
                Case BreezeHourlyParameterEnum.O2Wet_VMC ',"O2Wet_VMC"
                    Return 1
                Case BreezeHourlyParameterEnum.O2Wet_PB_VMC '"O2Wet_PB_VMC"
                    Return 1
                Case BreezeHourlyParameterEnum.Moisture_VMC '"Moisture_VMC"
                    Return 1
                ' PMmgscm_VMC is listed explicitly yet returns Nothing, so no rounding digit count
                ' is offered for it. Its format string "0.0#" allows one or two decimals instead.
                Case BreezeHourlyParameterEnum.PMmgscm_VMC '"PMmgscm_VMC"
                    Return Nothing

                Case BreezeHourlyParameterEnum.Gas_Time '"Gas_Time"
                    Return 2
                Case BreezeHourlyParameterEnum.Gas_FlowVMC             ',"Gas_FlowVMC"
                    Return 1
                Case BreezeHourlyParameterEnum.Gas_UncertifiedFlowVMC  ',"Gas_UncertifiedFlowVMC"
                    Return 1
                Case BreezeHourlyParameterEnum.Gas_GCV                 ',"Gas_GCV"
                    Return 1
                ' Gas_SO2DefaultRate keeps five decimals, the most its format "0.0000#" permits:
                ' four fixed digits plus one optional.
                Case BreezeHourlyParameterEnum.Gas_SO2DefaultRate      ',"Gas_SO2DefaultRate"
                    Return 5
                Case BreezeHourlyParameterEnum.Gas_Sulfur     ',"Gas_Sulfur"
                    Return 1
                Case BreezeHourlyParameterEnum.Gas_FdFactor     ',"Gas_FdFactor"
                    Return 1
                Case BreezeHourlyParameterEnum.Gas_FcFactor  ',"Gas_FcFactor"
                    Return 1

                Case BreezeHourlyParameterEnum.Oil_Time    ',"Oil_Time"
                    Return 2
                Case BreezeHourlyParameterEnum.Oil_MassFlowVMC   ',"Oil_MassFlowVMC"
                    Return 1
                Case BreezeHourlyParameterEnum.Oil_VolFlowVMC   ',"Oil_VolFlowVMC"
                    Return 1
                Case BreezeHourlyParameterEnum.Oil_GCV   ',"Oil_GCV"
                    Return 1
                Case BreezeHourlyParameterEnum.Oil_Density   ',"Oil_Density"
                    Return 5
                Case BreezeHourlyParameterEnum.Oil_Sulfur     ',"Oil_Sulfur"
                    Return 4
                Case BreezeHourlyParameterEnum.Oil_FdFactor     ',"Oil_FdFactor"
                    Return 1
                Case BreezeHourlyParameterEnum.Oil_FcFactor  ',"Oil_FcFactor"
                    Return 1

                Case BreezeHourlyParameterEnum.Unit_Time  ',"Unit_Time"
                    Return 2
                Case BreezeHourlyParameterEnum.Unit_HIRate   ',"Unit_HIRate"
                    Return 1
                Case BreezeHourlyParameterEnum.Unit_FdFactor   ',"Unit_FdFactor"
                    Return 1
                Case BreezeHourlyParameterEnum.Unit_FcFactor   ',"Unit_FcFactor"
                    Return 1
                Case BreezeHourlyParameterEnum.Unit_FwFactor   ',"Unit_FwFactor"
                    Return 1

                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Returns a custom numeric format string for a parameter, or Nothing for unlisted ones. It
        ''' covers every parameter that GetRoundingDigits lists, plus the unit integer fields
        ''' (Unit_Load, Unit_Bin, the control statuses, the MATS flag and the MATS load), which take
        ''' whole-number formats. A trailing "#" adds one optional decimal, so "0.0#" accepts 12.3
        ''' and 12.34 but not 12.345.
        ''' </summary>
        Public Shared Function GetFormatString(ByVal param As BreezeHourlyParameterEnum) As String
            '-------------------------------------------------------------------
            '   Input:  Param enum
            ' 
            '   Return: Breeze rounding digits and entire format string.
            '       For some fields the rounding digits vary.  But all fields have
            '       a format string that's defined at the point of the definition.
            '       When loading the parameter file or database file, we check that
            '       the PosStr conforms (more or less) to the format string.
            '       So we need a separate "rounding digits" data - to use instead
            '       of fixed rounding digits in PosStr - for the variable fields.
            '-------------------------------------------------------------------
            '   "#" indicates a TRUNCATING decimal like "100.050#" allows 100.05
            '   or 100.0501 - not 100.05111.
            '
            '-------------------------------------------------------------------
            Select Case param
                Case BreezeHourlyParameterEnum.NOxppm_VMC ' "NOxppm_VMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.NOxppm_PB_VMC  '"NOxppm_PB_VMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.NOxppm_Bias  '"NOxppm_Bias"
                    Return "0.000"
                Case BreezeHourlyParameterEnum.NOxRate_Bias ',"NOxRate_Bias"
                    Return "0.000"
                Case BreezeHourlyParameterEnum.NOxRate_PB_Bias ',"NOxRate_PB_Bias"
                    Return "0.000"
                Case BreezeHourlyParameterEnum.SO2ppm_VMC '"SO2ppm_VMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.SO2ppm_Bias  '"SO2ppm_Bias"
                    Return "0.000"
                Case BreezeHourlyParameterEnum.SO2ppm_VLSFuelTime ',"SO2ppm_VLSFuelTime"
                    Return "0.00"
                Case BreezeHourlyParameterEnum.SO2RateF23_Time ',"SO2RateF23_Time":
                    Return "0.00"
                Case BreezeHourlyParameterEnum.SO2RateCEM_Time ',"SO2RateCEM_Time"
                    Return "0.00"

                Case BreezeHourlyParameterEnum.Flow_VMC ',"Flow_VMC"
                    Return "0"
                Case BreezeHourlyParameterEnum.Flow_Bias ',"Flow_Bias"
                    Return "0.000"
                Case BreezeHourlyParameterEnum.CO2_VMC ',"CO2_VMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.CO2_PB_VMC ',"CO2_PB_VMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.O2Dry_VMC ',"O2Dry_VMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.O2Dry_PB_VMC ',"O2Dry_PB_VMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.O2Wet_VMC ',"O2Wet_VMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.O2Wet_PB_VMC '"O2Wet_PB_VMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Moisture_VMC '"Moisture_VMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.PMmgscm_VMC '"PMmgscm_VMC"
                    Return "0.0#"  ' "#" indicates a TRUNCATING decimal like "100.050#" allows 100.05 or 
                    '                                                        100.0501 - not 100.05111

                Case BreezeHourlyParameterEnum.Gas_Time '"Gas_Time"
                    Return "0.00"
                Case BreezeHourlyParameterEnum.Gas_FlowVMC             ',"Gas_FlowVMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Gas_UncertifiedFlowVMC  ',"Gas_UncertifiedFlowVMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Gas_GCV                 ',"Gas_GCV"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Gas_SO2DefaultRate      ',"Gas_SO2DefaultRate"
                    Return "0.0000#"
                Case BreezeHourlyParameterEnum.Gas_Sulfur     ',"Gas_Sulfur"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Gas_FdFactor     ',"Gas_FdFactor"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Gas_FcFactor  ',"Gas_FcFactor"
                    Return "0.0"

                Case BreezeHourlyParameterEnum.Oil_Time    ',"Oil_Time"
                    Return "0.00"
                Case BreezeHourlyParameterEnum.Oil_MassFlowVMC   ',"Oil_MassFlowVMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Oil_VolFlowVMC   ',"Oil_VolFlowVMC"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Oil_GCV   ',"Oil_GCV"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Oil_Density   ',"Oil_Density"
                    Return "0.00000"
                Case BreezeHourlyParameterEnum.Oil_Sulfur     ',"Oil_Sulfur"
                    Return "0.0000"
                Case BreezeHourlyParameterEnum.Oil_FdFactor     ',"Oil_FdFactor"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Oil_FcFactor  ',"Oil_FcFactor"
                    Return "0.0"

                Case BreezeHourlyParameterEnum.Unit_Time  ',"Unit_Time"
                    Return "0.00"
                Case BreezeHourlyParameterEnum.Unit_Load   ',"Unit_Load"
                    Return "0"
                Case BreezeHourlyParameterEnum.Unit_HIRate   ',"Unit_HIRate"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Unit_FdFactor   ',"Unit_FdFactor"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Unit_FcFactor   ',"Unit_FcFactor"
                    Return "0.0"
                Case BreezeHourlyParameterEnum.Unit_FwFactor   ',"Unit_FwFactor"
                    Return "0.0"
                ' Unit_Bin is the only "00" format here, so a bin value of 5 formats as "05".
                Case BreezeHourlyParameterEnum.Unit_Bin   ',"Unit_Bin"
                    Return "00"
                Case BreezeHourlyParameterEnum.Unit_NOxControlStatus   ',"Unit_NOxControlStatus"
                    Return "0"
                Case BreezeHourlyParameterEnum.Unit_SO2ControlStatus             ',"Unit_SO2ControlStatus"
                    Return "0"
                Case BreezeHourlyParameterEnum.Unit_MATSSUSDFlag  ',"Unit_MATSSUSDFlag"
                    Return "0"
                Case BreezeHourlyParameterEnum.Unit_MATSLoad   ',"Unit_MATSLoad"
                    Return "0"

                Case Else
                    Return Nothing
            End Select
        End Function


    

        ''' <summary>
        ''' Chooses the value type used to validate and convert an imported parameter's text. The
        ''' first list gets TermiteDecimalMC, the next three lists get TermiteDecimal, and every
        ''' other parameter gets String, so those receive no numeric type from this function.
        ''' </summary>
        Public Shared Function ExpectedDataTypeForBreezeHourlyParam(ByVal param As BreezeHourlyParameterEnum) As Type
            '------------------------------------------------------------------
            '   Identify the data type to use for a decimal-formatted value
            '   for the param.  (We change "0.00" to "1,000000000000.00" for
            '   validation purposes.)  The return values each have a ".FromText"
            '   function for returning a value for thedesired type.
            '
            '------------------------------------------------------------------
            '   "Text Only" fields not accommodated here:
            '       Site/Unit Name
            '       Fuel Analysis Plan Type
            '       SCAQS ID
            '       SCEMF ID
            '
            '       Dates
            '   Codes with meaningful/descriptive data need not be validated.
            '   So don't necessarily need to provide a type for them.
            '   Code values:
            '       QA test reason codes (these have text, though)
            '       Cal/cal test types
            '       Cal gas vendor codes
            '------------------------------------------------------------------
            Select Case param
                ' Unit_HIRate sits in this list while the other Unit_ factors map to
                ' TermiteDecimal. Moving a parameter between lists changes which type handles its
                ' text.
                Case BreezeHourlyParameterEnum.Unit_HIRate, _
                    BreezeHourlyParameterEnum.NOxppm_VMC, BreezeHourlyParameterEnum.NOxppm_PB_VMC, _
                    BreezeHourlyParameterEnum.SO2ppm_VMC, _
                    BreezeHourlyParameterEnum.Flow_VMC, BreezeHourlyParameterEnum.CO2_VMC, _
                    BreezeHourlyParameterEnum.CO2_PB_VMC, _
                    BreezeHourlyParameterEnum.O2Dry_VMC, BreezeHourlyParameterEnum.O2Dry_PB_VMC, _
                    BreezeHourlyParameterEnum.O2Wet_VMC, BreezeHourlyParameterEnum.O2Wet_PB_VMC, _
                    BreezeHourlyParameterEnum.Moisture_VMC, _
                    BreezeHourlyParameterEnum.Gas_FlowVMC, BreezeHourlyParameterEnum.Gas_UncertifiedFlowVMC, _
                    BreezeHourlyParameterEnum.Gas_GCV, _
                    BreezeHourlyParameterEnum.Gas_Sulfur, _
                    BreezeHourlyParameterEnum.Oil_MassFlowVMC, BreezeHourlyParameterEnum.Oil_VolFlowVMC, _
                    BreezeHourlyParameterEnum.Oil_GCV, _
                    BreezeHourlyParameterEnum.Oil_Sulfur, _
                    BreezeHourlyParameterEnum.PMmgscm_VMC
                    Return GetType(TermiteDecimalMC)

                ' This arm and the two that follow all return TermiteDecimal. They are split by
                ' kind (decimal factors and times, integer codes and source fields, QA hour
                ' counters), but they behave the same, so a parameter can move among them without
                ' effect.
                Case BreezeHourlyParameterEnum.Unit_Time, _
                    BreezeHourlyParameterEnum.Unit_FdFactor, BreezeHourlyParameterEnum.Unit_FcFactor, _
                    BreezeHourlyParameterEnum.Unit_FwFactor, _
                    BreezeHourlyParameterEnum.Unit_NOxBypass, _
                    BreezeHourlyParameterEnum.Unit_SO2Bypass, BreezeHourlyParameterEnum.Unit_FlowBypass, _
                    BreezeHourlyParameterEnum.NOxppm_Bias, BreezeHourlyParameterEnum.NOxRate_Bias, _
                    BreezeHourlyParameterEnum.NOxRate_PB_Bias, _
                    BreezeHourlyParameterEnum.SO2ppm_Bias, _
                    BreezeHourlyParameterEnum.SO2ppm_VLSFuelTime, _
                    BreezeHourlyParameterEnum.SO2RateF23_Time, _
                    BreezeHourlyParameterEnum.SO2RateCEM_Time, _
                    BreezeHourlyParameterEnum.Flow_Bias, _
                    BreezeHourlyParameterEnum.Gas_Time, _
                    BreezeHourlyParameterEnum.Gas_SO2DefaultRate, _
                    BreezeHourlyParameterEnum.Gas_FdFactor, _
                    BreezeHourlyParameterEnum.Gas_FcFactor, _
                    BreezeHourlyParameterEnum.Oil_Time, _
                    BreezeHourlyParameterEnum.Oil_Density, _
                    BreezeHourlyParameterEnum.Oil_FdFactor, BreezeHourlyParameterEnum.Oil_FcFactor
                    Return GetType(TermiteDecimal)

                ' The *Source parameters appear here but not in GetFormatString, so they get a
                ' numeric type but no format string.
                Case BreezeHourlyParameterEnum.Unit_Load, _
                         BreezeHourlyParameterEnum.Unit_Bin, _
                         BreezeHourlyParameterEnum.Unit_NOxControlStatus, _
                         BreezeHourlyParameterEnum.Unit_SO2ControlStatus, _
                         BreezeHourlyParameterEnum.Unit_MATSSUSDFlag, _
                         BreezeHourlyParameterEnum.Unit_MATSLoad, _
                         BreezeHourlyParameterEnum.Gas_GCVSource, _
                         BreezeHourlyParameterEnum.Gas_SulfurSource, _
                         BreezeHourlyParameterEnum.Oil_GCVSource, _
                         BreezeHourlyParameterEnum.Oil_DensitySource, _
                         BreezeHourlyParameterEnum.Oil_SulfurSource
                    Return GetType(TermiteDecimal)

                ' The QA hour counters have no entry in GetFormatString or GetRoundingDigits. For
                ' them, this type is the only per-parameter metadata this class provides.
                Case BreezeHourlyParameterEnum.NOxppm_QAHrsSinceOnlineCalHighRange, _
                    BreezeHourlyParameterEnum.NOxppm_QAHrsIntoSUGracePeriodHighRange, _
                    BreezeHourlyParameterEnum.NOxppm_QAHrsSinceAnyCalHighRange, _
                    BreezeHourlyParameterEnum.NOxppm_QAOpHrsSinceOnlineCalHighRange, _
                    BreezeHourlyParameterEnum.NOxppm_QAHrsSinceOnlineCalLowRange, _
                    BreezeHourlyParameterEnum.NOxppm_QAHrsIntoSUGracePeriodLowRange, _
                    BreezeHourlyParameterEnum.NOxppm_QAHrsSinceAnyCalLowRange, _
                    BreezeHourlyParameterEnum.NOxppm_QAOpHrsSinceOnlineCalLowRange, _
                         BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceOnlineCalHighRange, _
                         BreezeHourlyParameterEnum.SO2ppm_QAHrsIntoSUGracePeriodHighRange, _
                         BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceAnyCalHighRange, _
                         BreezeHourlyParameterEnum.SO2ppm_QAOpHrsSinceOnlineCalHighRange, _
                         BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceOnlineCalLowRange, _
                         BreezeHourlyParameterEnum.SO2ppm_QAHrsIntoSUGracePeriodLowRange, _
                         BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceAnyCalLowRange, _
                         BreezeHourlyParameterEnum.SO2ppm_QAOpHrsSinceOnlineCalLowRange, _
                         BreezeHourlyParameterEnum.Flow_QAHrsSinceOnlineCal, _
                         BreezeHourlyParameterEnum.Flow_QAHrsIntoSUGracePeriodCal, _
                         BreezeHourlyParameterEnum.Flow_QAHrsSinceAnyCal, _
                         BreezeHourlyParameterEnum.Flow_QAOpHrsSinceOnlineCal, _
                         BreezeHourlyParameterEnum.Flow_QAHrsSinceOnlineIntfCheck, _
                         BreezeHourlyParameterEnum.Flow_QAHrsIntoSUGracePeriodIntfCheck, _
                         BreezeHourlyParameterEnum.CO2_QAHrsSinceOnlineCal, _
                         BreezeHourlyParameterEnum.CO2_QAHrsIntoSUGracePeriod, _
                         BreezeHourlyParameterEnum.CO2_QAHrsSinceAnyCal, _
                         BreezeHourlyParameterEnum.CO2_QAOpHrsSinceOnlineCal, _
                         BreezeHourlyParameterEnum.CO2_QAHrsSinceOnlineCalLowRange, _
                         BreezeHourlyParameterEnum.CO2_QAHrsIntoSUGracePeriodLowRange, _
                         BreezeHourlyParameterEnum.CO2_QAHrsSinceAnyCalLowRange, _
                         BreezeHourlyParameterEnum.CO2_QAOpHrsSinceOnlineCalLowRange, _
                         BreezeHourlyParameterEnum.O2Dry_QAHrsSinceOnlineCal, _
                         BreezeHourlyParameterEnum.O2Dry_QAHrsIntoSUGracePeriod, _
                         BreezeHourlyParameterEnum.O2Dry_QAHrsSinceAnyCal, _
                         BreezeHourlyParameterEnum.O2Dry_QAOpHrsSinceOnlineCal, _
                         BreezeHourlyParameterEnum.O2Dry_QAHrsSinceOnlineCalLowRange, _
                         BreezeHourlyParameterEnum.O2Dry_QAHrsIntoSUGracePeriodLowRange, _
                         BreezeHourlyParameterEnum.O2Dry_QAHrsSinceAnyCalLowRange, _
                         BreezeHourlyParameterEnum.O2Dry_QAOpHrsSinceOnlineCalLowRange, _
                         BreezeHourlyParameterEnum.O2Wet_QAHrsSinceOnlineCal, _
                         BreezeHourlyParameterEnum.O2Wet_QAHrsIntoSUGracePeriod, _
                         BreezeHourlyParameterEnum.O2Wet_QAHrsSinceAnyCal, _
                         BreezeHourlyParameterEnum.O2Wet_QAOpHrsSinceOnlineCal, _
                         BreezeHourlyParameterEnum.O2Wet_QAHrsSinceOnlineCalLowRange, _
                         BreezeHourlyParameterEnum.O2Wet_QAHrsIntoSUGracePeriodLowRange, _
                         BreezeHourlyParameterEnum.O2Wet_QAHrsSinceAnyCalLowRange, _
                         BreezeHourlyParameterEnum.O2Wet_QAOpHrsSinceOnlineCalLowRange
                    Return GetType(TermiteDecimal)

                Case Else
                    Return GetType(String)
            End Select
        End Function

        ''' <summary>
        ''' Returns the MC codes that should not count as existing data when deciding whether an
        ''' import would overwrite a field. Only Gas_GCV has a list, holding
        ''' NAReportedCombustionBtuFuelMC. Every other parameter gets Nothing rather than an empty
        ''' array, so a caller that loops over the result with For Each must test for Nothing first.
        ''' </summary>
        Public Shared Function GetMCListToLeaveAloneForBreezeHourlyParam(ByVal param As BreezeHourlyParameterEnum) As MCFunctions.MCEnum()
            '------------------------------------------------------------------
            '       Return list of MCs to ignore when determining if a field
            '   has data to over-write for the parameter.
            '       Note that MC-less "interlude" records don't count as "data to
            '   overwrite" 
            '------------------------------------------------------------------
            Select Case param
                ' The array literal creates a new array on each call, so a caller can change its
                ' copy without affecting later calls.
                Case BreezeHourlyParameterEnum.Gas_GCV
                    Return {MCFunctions.MCEnum.NAReportedCombustionBtuFuelMC}

                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Runs the full parse with messages turned off and returns the parameter only when every
        ''' check passed. A name with a valid parameter but a bad ORIS or unit ID therefore still
        ''' yields Unknown.
        ''' </summary>
        Public Shared Function ParseItemName(ByVal itemName As String) As BreezeHourlyParameterEnum
            '------------------------------------------------------------------
            '   Input:  itemName for a data register or a coflict register.
            '   Return: Param enum based on the ItemName.
            '   Note:   Does NOT verify 4-digit ORIS or USP-ID value (just that 
            '           there's something there.
            '------------------------------------------------------------------
            Dim oris As Integer = 0, uspId As String = Nothing, _
                param As BreezeHourlyParameterEnum, fuelType As String = Nothing, _
                paramText As String = Nothing, subparamText As String = Nothing

            ' The empty data-source text is never shown, because createErrorMsgs is False.
            If ParseItemName(itemName, False, "", oris, uspId, param, fuelType, _
                    paramText, subparamText) Then
                Return param
            Else
                Return BreezeHourlyParameterEnum.Unknown
            End If
        End Function

        ''' <summary>
        ''' Splits an item name on "." and fills the ByRef outputs segment by segment, returning
        ''' False if any check fails. After the segment-count check it keeps going past failures, so
        ''' with createErrorMsgs True every problem is reported in one pass. For example,
        ''' "001234.GEN1.NOXPPM.CID" gives oris 1234, uspID "GEN1", paramText "NOXPPM", subparamText
        ''' "CID", param NOxppm_CID and an empty fuel type.
        ''' </summary>
        Friend Shared Function ParseItemName(ByVal itemName As String, _
            ByVal createErrorMsgs As Boolean, ByVal dataSourceTextForErrMsg As String, _
            ByRef oris As Integer, ByRef uspID As String, _
            ByRef param As BreezeHourlyParameterEnum, ByRef fuelType As String, _
            ByRef paramText As String, ByRef subparamText As String) As Boolean
            '------------------------------------------------------------------
            '       Provide base function and raise message unless the caller
            '   commanded us to passively return a failed indication.
            '------------------------------------------------------------------
            Dim success As Boolean = True   'assume until disproved

            ' Initialize ByRef returns so if we hit an error return, 
            ' we aren't accidentally returning a value the caller already had.
            oris = 0
            uspID = ""
            param = BreezeHourlyParameterEnum.Unknown
            fuelType = ""
            paramText = ""      'ex: "NOXC_CID"
            subparamText = ""

            ' Split returns a one-element array for text with no dots. Any extra dot, for instance
            ' inside a fuel type, pushes the count above four, and the name is rejected outright.
            Dim nameSegments As String() = Split(itemName, ".")
            Dim paramOK As Boolean

            ' Ensure we have 4 segments
            If nameSegments.Length <> 4 Then
                If createErrorMsgs Then
                    RaiseMessage(SeverityLevel.Err, "BDI-0005", "Can't parse ItemName.", _
                        "ItemName=" & itemName, _
                        "DataSource=" & dataSourceTextForErrMsg)
                End If
                ' This is the only early exit. With the wrong segment count, every output keeps
                ' the initial value set above.
                Return False
            End If

            ' Ensure that ORIS is numeric and in range.  
            If Not IsNumeric(nameSegments(0).Trim) Then
                If createErrorMsgs Then
                    RaiseMessage(SeverityLevel.Err, "BDI-0006", "Invalid ORIS code.", _
                        "ORIS=" & nameSegments(0), _
                        "ItemName=" & itemName, _
                        "DataSource=" & dataSourceTextForErrMsg)
                End If
                ' A non-numeric ORIS leaves the oris output at 0.
                success = False     'can't use, but still handle all the other stuff
            Else
                ' CInt rounds fractional text, so "1234.6" becomes 1235. Text beyond the Integer
                ' range makes CInt throw an OverflowException.
                oris = CInt(nameSegments(0).Trim)
                ' The oris output is already set when this range test fails, so a caller that
                ' ignores the Boolean still sees the out-of-range number.
                If oris < 0 OrElse oris > 999999 Then
                    If createErrorMsgs Then
                        RaiseMessage(SeverityLevel.Err, "BDI-0007", "Invalid ORIS code.", _
                            "ORIS=" & nameSegments(0), _
                            "ItemName=" & itemName, _
                            "DataSource=" & dataSourceTextForErrMsg)
                    End If
                    success = False     'can't use, but still handle all the other stuff
                End If

                ' A length mismatch raises BDI-0008 but leaves success unchanged: it is reported
                ' without failing the parse. The length is measured on the trimmed text, so
                ' leading zeros count; "001234" has six characters.
                If nameSegments(0).Trim.Length <> Lantarel.Breeze.General.Constants.OrisLength Then
                    If createErrorMsgs Then
                        RaiseMessage(SeverityLevel.Err, "BDI-0008", "ORIS must be " & _
                            CStr(Lantarel.Breeze.General.Constants.OrisLength) + " digits.", _
                            "ORIS=" & nameSegments(0), _
                            "ItemName=" & itemName, _
                            "DataSource=" & dataSourceTextForErrMsg)
                    End If
                End If
            End If

            ' Ensure that USP is not too long.  
            If nameSegments(1).Trim.Length > Lantarel.Breeze.General.Constants.UnitIDLength OrElse nameSegments(1).Trim.Length = 0 Then
                ' Reached for an empty or over-long trimmed ID. The uspID output then keeps its
                ' initial empty string.
                If createErrorMsgs Then
                    RaiseMessage(SeverityLevel.Err, "BDI-0009", "Unit/stack/pipe ID is invalid.", _
                        "UnitStackPipeID=" & nameSegments(1), _
                        "ItemName=" & itemName, _
                        "DataSource=" & dataSourceTextForErrMsg)
                End If
                success = False 'can't use, but still handle all the other stuff
            Else
                uspID = nameSegments(1).Trim
            End If

            ' Get the param group (parameter & fuel type)
            paramText = nameSegments(2).Trim.ToUpper
            ' Both parts are upper-cased, so the enum lookup and the fuel-type handling see the
            ' same case whatever the source used.
            subparamText = nameSegments(3).Trim.ToUpper

            ' Takes the text ExtractEnclosedString returns for the parentheses in the parameter
            ' segment as the fuel type. When it returns "PNG" for "GAS(PNG)", the Replace below
            ' leaves "GAS".
            fuelType = ExtractEnclosedString(paramText, "("c, ")"c, 0, True)
            ' The Length test skips the Replace when no fuel type was found. Replacing with
            ' Nothing deletes the matched "(FUEL)" text.
            If fuelType.Length > 0 Then
                paramText = paramText.Replace("(" & fuelType & ")", Nothing)
            End If
            ' The attempted parse is case-insensitive
            fuelType = fuelType.ToUpper

            ' Joining with "_" reverses the split made by AssembleShortItemName, and Enum.Parse is
            ' told to ignore case. Any exception, such as an ArgumentException for an unknown
            ' name, is caught and becomes paramOK = False, leaving param as Unknown.
            Try
                param = CType([Enum].Parse(GetType(BreezeHourlyParameterEnum), _
                    paramText & "_" & subparamText, True), BreezeHourlyParameterEnum)
                paramOK = True
            Catch
                paramOK = False
            End Try

            If Not paramOK Then
                If createErrorMsgs Then
                    RaiseMessage(SeverityLevel.Err, "BDI-0010", _
                        "Unknown parameter/subparameter combination.", _
                        "Param=" & paramText, "Subparam=" & subparamText, _
                        "ItemName=" & itemName, _
                        "DataSource=" & dataSourceTextForErrMsg)
                End If
                success = False     'can't use, but still handle all the other stuff
            End If

            ' For now, we require a fuel type to be included for the implied param group.
            'PB related T0 data for an afterburn unit supplies a fuel type, though the param processing
            'doesn't save it right now.
            Dim fuelTypeExpectedForParam As Boolean
            ' When the parameter did not parse, fuelTypeExpectedForParam keeps its default of
            ' False. A name with an unknown parameter plus a fuel type therefore also gets
            ' BDI-0012.
            If paramOK Then
                fuelTypeExpectedForParam = HourlyParameterFunctions.IsFuelTypeRequiredForParamGroup( _
                    HourlyParameterFunctions.GetParamGroupForParam(param))
            End If

            ' There's no tolerance yet for fuel types not provided, or not provided in the right place.
            'Note fuel type can also be missing for a global overage hrs record like NOxppm_QAHrssinceXXX_CID.
            If fuelTypeExpectedForParam AndAlso fuelType.Length = 0 Then
                ' BDI-0011 and BDI-0012 mirror IsFuelTypeRequiredForParamGroup. Fuel-type groups
                ' need a non-empty "(FUEL)", and all other groups must not have one.
                If createErrorMsgs Then
                    RaiseMessage(SeverityLevel.Err, "BDI-0011", _
                        String.Format("Fuel type is missing, but is required for {0}.", _
                            paramText), _
                        "ItemName=" & itemName, _
                        "DataSource=" & dataSourceTextForErrMsg)
                End If
                success = False
            ElseIf Not fuelTypeExpectedForParam AndAlso fuelType.Length <> 0 Then
                If createErrorMsgs Then
                    RaiseMessage(SeverityLevel.Err, "BDI-0012", _
                        String.Format("Fuel type is not allowed for {0}.", _
                            paramText), _
                        "ItemName=" & itemName, _
                        "DataSource=" & dataSourceTextForErrMsg)
                End If
                success = False
            ElseIf param = BreezeHourlyParameterEnum.Calibration_InjOffset OrElse _
                    param = BreezeHourlyParameterEnum.Calibration_Exclude Then
                'For PID type based items, CDAS now uses the PID that entered the CEDR database.
                If PIDFunctions.IsPID(fuelType, True) Then
                    ' Reached only for the two Calibration parameters with a fuel type present,
                    ' since the Calibration group requires one. The text is converted to a PID
                    ' through PIDFunctions and written back with ToString. Anything not recognized
                    ' as a PID becomes "" and then fails the IsNumeric test below.
                    fuelType = PIDFunctions.StrToPID(fuelType, True).ToString
                Else
                    fuelType = ""
                End If
                ' For these Calibration items, the fuelType output carries the PID's text form
                ' rather than a fuel code, and success turns False if that text is not numeric.
                If Not IsNumeric(fuelType) Then
                    If createErrorMsgs Then
                        RaiseMessage(SeverityLevel.Err, "BDI-0325", _
                            "Calibration config record does not specify a PID.", _
                            "ItemName=" & itemName, _
                            "DataSource=" & dataSourceTextForErrMsg)
                    End If
                    success = False
                End If
            End If

            ' success is True only when every check passed. The ORIS length test is the exception:
            ' it reports a problem but never fails the parse.
            Return success
        End Function

#End Region


    End Class


End Namespace
