' Packs five decimal fields into one Integer PID and converts between that Integer, its parts and
' text. The fields are unit (2 digits), parameter group (3), time type (1), regs (2) and group
' item (2). AssemblePID multiplies each part by its offset and sums them, and GetPIDPart undoes
' this with Mod and integer division. IsPID is the check that both the builders and the parser
' apply. StrToPID reads text from the right, calling ExtractPIDPartFromStr on one string that it
' shortens in place, so fields must be pulled from group item up to unit. AssemblePID and StrToPID
' return 0 for no PID, and the formatters return an empty string.
Option Explicit On

Public Class PIDFunctions

#Region "Constants"

    ''' <summary>
    ''' AssemblePID and ChangePIDUnit reject units above this, and 19 matches the leading digits of
    ''' cLargestPID.
    ''' </summary>
    Public Const cMaxUnitNumber As Integer = 19

    ''' <summary>
    ''' Formats 1412341234 as "14-123-4-12-34". A unit below 10 prints as a single digit because of
    ''' the leading #.
    ''' </summary>
    Private Const cPIDFormat As String = "#0-000-0-00-00"
    ''' <summary>
    ''' Prints the PID as plain digits, for example 100000 as "000100000", nine digits when the unit
    ''' is below 10.
    ''' </summary>
    Private Const cPIDShortFormat As String = "#000000000"

    ''' <summary>
    ''' This is parameter group 1 with every other field 0, so anything smaller has both unit and
    ''' parameter group at 0 and is not a PID.
    ''' </summary>
    Private Const cSmallestPID As Integer = 100000                    '00-001-0-00-00
    ''' <summary>
    ''' This equals the largest sum AssemblePID can form: 19*10^8 + 999*10^5 + 9*10^4 + 99*100 + 99,
    ''' which stays within Integer range.
    ''' </summary>
    Private Const cLargestPID As Integer = 1999999999                 '19-999-9-99-99

    ''' <summary>
    ''' Each offset is 10 raised to the number of digits to the field's right: 2+2+1+3 = 8 for the
    ''' unit, 2+2+1 = 5 for the parameter group, 2+2 = 4 for the time type, and so on.
    ''' </summary>
    Private Const cPIDOffset_Unit As Integer = 100000000
    Private Const cPIDOffset_ParamGroup As Integer = 100000
    Private Const cPIDOffset_TimeType As Integer = 10000
    Private Const cPIDOffset_Regs As Integer = 100
    Private Const cPIDOffset_GroupItem As Integer = 1

    ''' <summary>
    ''' These are the digits per field that ExtractPIDPartFromStr may take. They sum to 10 and must
    ''' stay consistent with the offsets above.
    ''' </summary>
    Private Const cPIDSize_Unit As Integer = 2
    Private Const cPIDSize_ParamGroup As Integer = 3
    Private Const cPIDSize_TimeType As Integer = 1
    Private Const cPIDSize_Regs As Integer = 2
    Private Const cPIDSize_GroupItem As Integer = 2

#End Region

#Region "Enums"

    ''' <summary>
    ''' These values only select a field in GetPIDPart and do not follow the field order in the
    ''' number. Any other value yields 0.
    ''' </summary>
    Public Enum PIDPartEnum
        PIDPart_Unit = 1
        PIDPart_ParamGroup = 2
        PIDPart_GroupItem = 3
        PIDPart_Regs = 4
        PIDPart_TimeType = 5
    End Enum

    ''' <summary>
    ''' IsPID accepts time types 0 to 4, 7 and 8. AssemblePID allows up to 9, but 5, 6 and 9 are
    ''' then turned into 0 by IsPID.
    ''' </summary>
    Public Enum PIDTimeTypeEnum
        PIDTimeTypeMin = 0
        PIDTimeType_None = 0
        PIDTimeType_RT = 1
        PIDTimeType_ShortAvg = 2
        PIDTimeType_LongAvg = 3
        PIDTimeType_DerivedAvg = 4
        PIDTimeType_InFreqRT7 = 7
        PIDTimeType_InFreqRT8 = 8
        PIDTimeTypeMax = 8
    End Enum

#End Region

#Region "String Conversion Functions"


    ''' <summary>
    ''' Example: "14-123-4-12-34" yields item 34, regs 12, time 4, group 123 and unit 14, giving
    ''' 1412341234. An unseparated "1412341234" yields the same value because each field stops at
    ''' its width. Digits left of the unit are ignored.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function StrToPID(ByVal sourceString As String, Optional ByVal lookForBrackets As Boolean = False) As Integer

        Dim timeType, regs, paramGroup, unitNum, groupItem As Integer
        ' Stays 0 unless all five fields are found, so a short string such as "1-2" returns 0.
        Dim result As Integer

        If StringRoutines.IsStringNZ(sourceString) Then
            Return 0
        End If

        sourceString = sourceString.Trim()

        ' Keeps the text after the first '[' up to the next ']' or to the end of the string. Text
        ' with no '[' becomes empty and so parses to 0.
        If lookForBrackets Then
            sourceString = StringRoutines.ExtractEnclosedString(sourceString, "["c, "]"c, , True)

            ' Content that does not start with a digit, including a leading space inside the
            ' brackets, is cleared so that parsing fails.
            If sourceString.Length > 0 AndAlso Not Char.IsDigit(sourceString.Chars(0)) Then
                sourceString = ""
            End If
        End If

        'Pull Group Item
        groupItem = ExtractPIDPartFromStr(sourceString, cPIDSize_GroupItem)
        'Pull Regs
        regs = ExtractPIDPartFromStr(sourceString, cPIDSize_Regs)
        'Pull Time Type
        timeType = ExtractPIDPartFromStr(sourceString, cPIDSize_TimeType)
        'Pull Param Group
        paramGroup = ExtractPIDPartFromStr(sourceString, cPIDSize_ParamGroup)
        'Pull Unit Num
        unitNum = ExtractPIDPartFromStr(sourceString, cPIDSize_Unit)



        ' ExtractPIDPartFromStr returns -1 only when the text ran out before a digit was found for
        ' that field.
        If (unitNum <> -1) AndAlso (paramGroup <> -1) AndAlso (groupItem <> -1) AndAlso (timeType <> -1) AndAlso (regs <> -1) Then
            result = AssemblePID(unitNum, paramGroup, timeType, regs, groupItem)

            ' 0 is the not-a-PID result that IsPID(String) tests for.
            If Not IsPID(result) Then
                result = 0
            End If
        End If

        Return result


    End Function

    ''' <summary>
    ''' Builds one field from the end of pidString, which is passed ByRef and loses every character
    ''' examined, including the separator that ended the field. Example with maxDigits 2 on
    ''' "14-123-4-12-34": it reads '4' then '3' to get 34 and leaves "14-123-4-12-". The next call
    ''' skips the '-' and reads 12.
    ''' </summary>
    Private Shared Function ExtractPIDPartFromStr(ByRef pidString As String, ByVal maxDigits As Integer) As Integer

        Dim eachChar As Char
        Dim isPidComplete As Boolean
        Dim countDigitsInPIDPart, digitValue As Integer
        Dim landedOnADigit As Boolean
        Dim result As Integer

        If StringRoutines.IsStringNZ(pidString) Then
            Return -1
        End If

        ' The string is non-empty here and at each pass, because the empty check below ends the
        ' loop before Chars could be read from an empty string.
        Do
            'Read chars from the back until we hit a non-digit.
            eachChar = pidString.Chars(pidString.Length - 1)

            If Char.IsDigit(eachChar) Then
                'Assemble a value for the digit.
                digitValue = AscW(eachChar) - 48                        'Isolate the digit value.
                ' Reading right to left, the nth digit found is worth 10^(n-1), so "34" becomes
                ' 4*1 + 3*10.
                digitValue *= CInt(Math.Pow(10.0, countDigitsInPIDPart))     'Multiply the digit value by the correct power of 10.
                result += digitValue                                    'Add the digit value to the result accum.
                'increment # digits in groupItem
                landedOnADigit = True
                countDigitsInPIDPart += 1

                ' The field ends at its width even without a separator, which is what splits
                ' unseparated digit runs.
                If countDigitsInPIDPart = maxDigits Then
                    isPidComplete = True
                End If
            Else
                ' A non-digit seen before any digit is skipped. After digits, it ends the field.
                If countDigitsInPIDPart > 0 Then
                    isPidComplete = True
                End If
            End If

            'Strip that character off the string.
            pidString = pidString.Substring(0, pidString.Length - 1)

            ' When the string runs out, the field ends with whatever digits were found. The next
            ' call then returns -1.
            If pidString = "" Then
                isPidComplete = True
            End If
        Loop Until isPidComplete

        ' -1 is returned instead of 0 because 0 is a valid field value.
        If Not landedOnADigit Then
            result = -1
        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns "" for 0 and for any value that IsPID rejects.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function PIDToStr(ByVal pid As Integer) As String
        If IsPID(pid) Then
            Return Format(pid, cPIDFormat)
        Else
            Return ""
        End If
    End Function

    <DebuggerStepThrough()> _
    Public Shared Function PIDToShortStr(ByVal pid As Integer) As String
        If IsPID(pid) Then
            Return Format(pid, cPIDShortFormat)
        Else
            Return ""
        End If
    End Function

#End Region

#Region "Assembly and Disassembly"

    ''' <summary>
    ''' Accepts either a unit number or a full PID. Any value above 19 is treated as a PID and
    ''' reduced to its unit. Example: 1412341234 becomes unit 14, giving 1400100000. Unit 0 gives
    ''' 100000.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function AssembleUnitPID(ByVal pidOrUnit As Integer) As Integer
        If (pidOrUnit > cMaxUnitNumber) Then
            pidOrUnit = PIDFunctions.GetPIDPart(pidOrUnit, PIDPartEnum.PIDPart_Unit)
        End If

        Return AssemblePID(pidOrUnit, 1, 0, 0, 0)
    End Function

    ''' <summary>
    ''' Returns 0 if any part is out of range or the sum fails IsPID. Example: (14, 123, 4, 12, 34)
    ''' gives 1412341234.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function AssemblePID(ByVal inputUnit As Integer, ByVal inputParamGroup As Integer, ByVal inputTimeType As Integer, ByVal inputRegs As Integer, ByVal inputGroupItem As Integer) As Integer

        Dim isOkay As Boolean

        isOkay = True

        ' The bounds match each field's digit width, except the unit, which is capped at
        ' cMaxUnitNumber.
        If inputUnit < 0 OrElse inputUnit > cMaxUnitNumber Then
            isOkay = False
        ElseIf inputParamGroup < 0 OrElse inputParamGroup > 999 Then
            isOkay = False
        ElseIf inputGroupItem < 0 OrElse inputGroupItem > 99 Then
            isOkay = False
        ElseIf inputRegs < 0 OrElse inputRegs > 99 Then
            isOkay = False
        ElseIf inputTimeType < 0 OrElse inputTimeType > 9 Then
            isOkay = False
        End If

        If isOkay Then
            Dim pid As Integer

            pid = _
                inputUnit * cPIDOffset_Unit + _
                inputParamGroup * cPIDOffset_ParamGroup + _
                inputTimeType * cPIDOffset_TimeType + _
                inputRegs * cPIDOffset_Regs + _
                inputGroupItem * cPIDOffset_GroupItem

            ' This catches an all-zero unit and group (sum below 100000) and time types 5, 6 and
            ' 9.
            If Not IsPID(pid) Then
                pid = 0
            End If

            Return pid

        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Mod drops the fields above the one wanted, and \ drops those below. Example on 1412341234:
    ''' group is 12341234 \ 100000 = 123, time type is 41234 \ 10000 = 4, and regs is 1234 \ 100 =
    ''' 12.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function GetPIDPart(ByVal pid As Integer, ByVal pidPart As PIDPartEnum) As Integer

        Select Case pidPart
            Case PIDPartEnum.PIDPart_Unit
                Return pid \ cPIDOffset_Unit
            Case PIDPartEnum.PIDPart_ParamGroup
                Return (pid Mod cPIDOffset_Unit) \ cPIDOffset_ParamGroup
            Case PIDPartEnum.PIDPart_TimeType
                Return (pid Mod cPIDOffset_ParamGroup) \ cPIDOffset_TimeType
            Case PIDPartEnum.PIDPart_Regs
                Return (pid Mod cPIDOffset_TimeType) \ cPIDOffset_Regs
            Case PIDPartEnum.PIDPart_GroupItem
                Return (pid Mod cPIDOffset_Regs) \ cPIDOffset_GroupItem
            Case Else
                Return 0
        End Select
    End Function 'GetPIDPart()

#End Region

#Region "IsPID"

    '''<summary>
    ''' Input a PID and this function will return True or False based on whether the 
    ''' pid param is a valid PID or not.
    ''' </summary>
    ''' <param name="pid">A PID as an Integer.</param>
    ''' <returns>True if given pid is a valid PID else false.</returns>
    <DebuggerStepThrough()> _
    Public Shared Function IsPID(ByVal pid As Integer) As Boolean

        ' Valid PIDs lie between the two bounds and have time type 0 to 4, 7 or 8.
        Dim isOkay As Boolean
        Dim timeType As Integer


        '0 is not a PID.
        '1,999,999,999 is max.

        isOkay = True

        If pid < cSmallestPID OrElse pid > cLargestPID Then
            isOkay = False
        Else
            timeType = GetPIDPart(pid, PIDPartEnum.PIDPart_TimeType)
            ' The empty Case branches accept those values by leaving isOkay True. Only Case Else
            ' rejects.
            Select Case timeType
                Case PIDTimeTypeEnum.PIDTimeType_None
                Case PIDTimeTypeEnum.PIDTimeType_RT
                Case PIDTimeTypeEnum.PIDTimeType_ShortAvg
                Case PIDTimeTypeEnum.PIDTimeType_LongAvg
                Case PIDTimeTypeEnum.PIDTimeType_DerivedAvg
                Case PIDTimeTypeEnum.PIDTimeType_InFreqRT7
                Case PIDTimeTypeEnum.PIDTimeType_InFreqRT8
                Case Else
                    isOkay = False
            End Select
        End If

        Return isOkay

    End Function

    ''' <summary>
    ''' Pass in a string which looks like it MAY be a PID (14-123-9-123-12, [14-123-9-123-12],
    ''' 14-123-9-123-12, or 141239123 12, for example) and this function will return True 
    ''' if the string can be converted to a PID.
    ''' </summary>
    ''' <param name="pid">String which may be a PID.</param>
    ''' <returns>True if the given string can be converted to a valid PID.</returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Shared Function IsPID(ByVal pid As String, Optional ByVal lookForBrackets As Boolean = False) As Boolean
        ' Any parse failure shows up as 0, because StrToPID returns 0 in each failing path.
        Dim pidAsInt As Integer

        pidAsInt = PIDFunctions.StrToPID(pid, lookForBrackets)
        Return pidAsInt <> 0

    End Function

#End Region

#Region "Assorted"

    ''' <summary>
    ''' A zero PID, or one whose unit differs from oldUnitNumber, is returned unchanged.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function ChangePIDUnitUsingSrcAndDestUnitNumbers(ByVal pid As Integer, ByVal oldUnitNumber As Integer, ByVal newUnitNumber As Integer) As Integer
        If pid = 0 Then
            Return pid
        End If

        If GetPIDPart(pid, PIDPartEnum.PIDPart_Unit) = oldUnitNumber Then
            Return ChangePIDUnit(pid, newUnitNumber)
        Else
            Return pid
        End If

    End Function

    ''' <summary>
    ''' Keeps the lower eight digits and sets a new unit, for example 1412341234 with unit 3 becomes
    ''' 312341234. An out-of-range unit asserts and returns pid unchanged. The other fields are not
    ''' validated.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Function ChangePIDUnit(ByVal pid As Integer, ByVal newUnitNumber As Integer) As Integer
        If newUnitNumber < 0 OrElse newUnitNumber > cMaxUnitNumber Then
            Debug.Assert(False, "[CCAXB-0067]")
            Return pid
        End If

        Return pid Mod cPIDOffset_Unit + newUnitNumber * cPIDOffset_Unit
    End Function

    ''' <summary>
    ''' True only for parameter groups 430, 405, 401 and 409.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function IsPIDGroupForOpTime(ByVal pid As Integer) As Boolean
        Dim paramGroup As Integer

        paramGroup = GetPIDPart(pid, PIDPartEnum.PIDPart_ParamGroup)

        Select Case paramGroup
            Case 430, 405, 401, 409
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' True only for parameter group 88.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function IsPIDGroupForPC(ByVal pid As Integer) As Boolean
        Dim paramGroup As Integer

        paramGroup = GetPIDPart(pid, PIDPartEnum.PIDPart_ParamGroup)

        Return (paramGroup = 88)

    End Function

    ''' <summary>
    ''' Ranges are tested in order and do not overlap. Groups 240 and 243 both map to "O2DRY", and
    ''' 681 joins the flow range. Gaps such as 190 to 199, 210 to 219 and 244 to 249 fall through to
    ''' "???".
    ''' </summary>
    Public Shared Function GetDefaultParameterGroupNameForPID(ByVal pid As Integer) As String
        Dim pidGroup As Integer

        pidGroup = GetPIDPart(pid, PIDPartEnum.PIDPart_ParamGroup)

        If pidGroup >= 100 AndAlso pidGroup <= 119 Then
            Return "NOX"

        ElseIf pidGroup >= 120 AndAlso pidGroup <= 139 Then
            Return "SO2"

        ElseIf pidGroup >= 140 AndAlso pidGroup <= 149 Then
            Return "CO"

        ElseIf pidGroup >= 150 AndAlso pidGroup <= 159 Then
            Return "PM"

        ElseIf pidGroup >= 160 AndAlso pidGroup <= 169 Then
            Return "NH3"

        ElseIf pidGroup >= 170 AndAlso pidGroup <= 179 Then
            Return "VOC"

        ElseIf pidGroup >= 180 AndAlso pidGroup <= 189 Then
            Return "TRS"

        ElseIf pidGroup >= 200 AndAlso pidGroup <= 209 Then
            Return "THC"

        ElseIf pidGroup >= 220 AndAlso pidGroup <= 239 Then
            Return "CO2"

        ElseIf pidGroup = 240 Then
            Return "O2DRY"

        ElseIf pidGroup = 241 Then
            Return "O2WET"

        ElseIf pidGroup = 242 Then
            Return "MOISTURE"

        ElseIf pidGroup = 243 Then
            Return "O2DRY"

        ElseIf pidGroup = 250 Then
            Return "OPACITY"

        ElseIf pidGroup = 251 Then
            Return "TSP"

        ElseIf (pidGroup >= 260 AndAlso pidGroup <= 269) OrElse pidGroup = 681 Then
            Return "FLOW"

        Else
            Return "???"

        End If

    End Function

#End Region

End Class
