''' <summary>
''' Packs five numeric fields into one integer and unpacks them again: unit, parameter group, time
''' type, register and group item, held as decimal digit groups of 2, 3, 1, 2 and 2 digits.
''' AssemblePID validates each field and multiplies it by its place value. GetPIDPart reverses this
''' with integer division and Mod. StrToPID parses dashed or plain digit text from the right by
''' calling ExtractPIDPartFromStr repeatedly on one ByRef string. IsPID is the common gate:
''' assembly, parsing and formatting return 0 or Nothing when it fails.
''' </summary>
Friend Class ZZPidMethods

    Public Enum PIDPart
        Unit = 1
        ParamGroup = 2
        TimeType = 5
        Regs = 4
        GroupItem = 3
        ''' <summary>
        ''' Not handled by GetPIDPart, so passing it there returns 0.
        ''' </summary>
        TimeType_Either7Or8 = -5     ' "Either 7 or 8" instead of just 7 or just 8 (to account for potential model difference).
    End Enum

    ''' <summary>
    ''' The digit value in the time-type position; 6 has no name here, and IsPID rejects 6 and 9.
    ''' </summary>
    Public Enum PIDTimeType
        None
        RT
        ShortAvg
        LongAvg
        DerivedAvg
        [Event]
        InFreqRT7 = 7
        InFreqRT8
#Region " Min/Max Values "
        _Min = None
        _Max = InFreqRT8
#End Region
    End Enum

    ''' <summary>
    ''' AssemblePID and ChangePIDUnit reject units above this. At 19, the largest PID stays within
    ''' cLargestPID and Int32.
    ''' </summary>
    Public Const cMaxUnitNumber As Integer = 19

    ''' <summary>
    ''' Ten digit placeholders with literal dashes between the groups. For example, 340511207
    ''' formats as "3-405-1-12-07", and 100000 as "0-001-0-00-00".
    ''' </summary>
    Private Const cPIDFormat As String = "#0-000-0-00-00"
    ''' <summary>
    ''' Pads to at least nine digits, so 100000 becomes "000100000".
    ''' </summary>
    Private Const cPIDShortFormat As String = "#000000000"

    ''' <summary>
    ''' This is unit 0 with parameter group 1; lower values, including 0, are not PIDs.
    ''' </summary>
    Private Const cSmallestPID As Integer = 100000
    Private Const cLargestPID As Integer = 1999999999

    ''' <summary>
    ''' Each offset is the place value of its field. Unit 3, group 405, time type 1, regs 12 and
    ''' item 7 assemble to 300000000+40500000+10000+1200+7 = 340511207.
    ''' </summary>
    Private Const cPIDOffset_Unit As Integer = 100000000 ' (Divide by this value to get units digits.)
    Private Const cPIDOffset_ParamGroup As Integer = 100000 ' (Divide by this value to get param group digits.)
    Private Const cPIDOffset_TimeType As Integer = 10000 ' (Divide by this value to get time type digits.)
    Private Const cPIDOffset_Regs As Integer = 100  ' (Divide by this value to get regs digits.)
    Private Const cPIDOffset_GroupItem As Integer = 1

    ''' <summary>
    ''' Maximum digit counts that StrToPID reads for each field, working from the right.
    ''' </summary>
    Private Const cPIDSize_Unit As Integer = 2
    Private Const cPIDSize_ParamGroup As Integer = 3
    Private Const cPIDSize_TimeType As Integer = 1
    Private Const cPIDSize_Regs As Integer = 2
    Private Const cPIDSize_GroupItem As Integer = 2

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function StrToPID(ByVal sourceString As String, Optional ByVal lookForBrackets As Boolean = False) As Integer
        ' A null or empty string returns 0, the value used throughout as "not a PID".
        If String.IsNullOrEmpty(sourceString) Then Return 0
        sourceString = sourceString.Trim
        If lookForBrackets Then
            sourceString = ZZStringMethods.ExtractEnclosedString(sourceString, "["c, "]"c)
            ' Bracket content that does not start with a digit is blanked, so the parse below
            ' returns 0.
            If sourceString.Length > 0 AndAlso Not Char.IsDigit(sourceString(0)) Then sourceString = ""
        End If
        ' The order matters: each call consumes digits from the end of sourceString (ByRef), so
        ' the fields are read right to left. For "3-405-1-12-07" the calls yield 7, 12, 1, 405 and
        ' 3.
        Dim itemValue As Integer = ExtractPIDPartFromStr(sourceString, cPIDSize_GroupItem)
        Dim regsValue As Integer = ExtractPIDPartFromStr(sourceString, cPIDSize_Regs)
        Dim timeTypeValue As Integer = ExtractPIDPartFromStr(sourceString, cPIDSize_TimeType)
        Dim paramGroupValue As Integer = ExtractPIDPartFromStr(sourceString, cPIDSize_ParamGroup)
        Dim unitValue As Integer = ExtractPIDPartFromStr(sourceString, cPIDSize_Unit)
        ' If text runs out early, the next part returns -1, and the function then returns its
        ' default 0. For example, "1207" runs out after the regs field.
        If unitValue <> -1 AndAlso paramGroupValue <> -1 AndAlso itemValue <> -1 AndAlso regsValue <> -1 AndAlso timeTypeValue <> -1 Then
            StrToPID = AssemblePID(unitValue, paramGroupValue, timeTypeValue, regsValue, itemValue)
            If Not IsPID(StrToPID) Then StrToPID = 0
        End If
    End Function

    ''' <summary>
    ''' Walks backward from the last character and removes each character it looks at. Non-digits
    ''' before the first digit are skipped. Reading stops after maxDigits digits, or at the first
    ''' non-digit after a digit, and that separator is consumed too.
    ''' </summary>
    Private Shared Function ExtractPIDPartFromStr(ByRef pidString As String, ByVal maxDigits As Integer) As Integer
        If String.IsNullOrEmpty(pidString) Then Return -1
        Dim bDone As Boolean
        Dim returnValue As Integer
        Dim nDigitIdx As Integer
        Dim bFoundDigit As Boolean
        Dim ch As Char
        Do
            ch = pidString.Chars(pidString.Length - 1)
            If Char.IsDigit(ch) Then
                ' Adds the digit at place value 10^nDigitIdx, so for "12" the '2' counts as 2 and
                ' the '1' as 10.
                returnValue = returnValue + (AscW(ch) - Asc("0"c)) * CInt(Math.Pow(10, nDigitIdx))
                bFoundDigit = True
                nDigitIdx = nDigitIdx + 1
                If nDigitIdx = maxDigits Then bDone = True
            ElseIf nDigitIdx > 0 Then
                bDone = True
            End If
            pidString = pidString.Substring(0, pidString.Length - 1)
            If pidString = "" Then bDone = True
        Loop While Not bDone
        ' -1 marks "no digit found" so that StrToPID can tell it apart from a real 0 field.
        If Not bFoundDigit Then returnValue = -1
        Return returnValue
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function PIDToStr(ByVal pid As Integer) As String
        If IsPID(pid) Then
            ' Uses the VB Format function with the dashed pattern; an invalid pid gives Nothing
            ' rather than a string.
            Return Format(pid, cPIDFormat)
        Else
            Return Nothing
        End If
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function PIDToShortStr(ByVal pid As Integer) As String
        If IsPID(pid) Then
            Return Format(pid, cPIDShortFormat)
        Else
            Return Nothing
        End If
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function AssembleUnitPID(ByVal pidOrUnit As Integer) As Integer
        ' A value above the unit range is treated as a full PID and reduced to its unit, so
        ' 340511207 gives 3 and the result is 300100000.
        If pidOrUnit > cMaxUnitNumber Then pidOrUnit = GetPIDPart(pidOrUnit, PIDPart.Unit)
        ' Nothing for an Integer argument is 0, so the time type, regs and item are all zero.
        Return AssemblePID(pidOrUnit, 1, Nothing, Nothing, Nothing)
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function AssemblePID(
                                        ByVal inputUnit As Integer,
                                        ByVal inputParamGroup As Integer,
                                        ByVal inputTimeType As Integer,
                                        ByVal inputRegs As Integer,
                                        ByVal inputGroupItem As Integer) As Integer
        Dim bAssembledParamIsOkay As Boolean = True
        ' Validate inputUnit
        If inputUnit < 0 OrElse inputUnit > cMaxUnitNumber Then
            bAssembledParamIsOkay = False   ' Bad.
        Else                                ' Validate inputParamGroup.
            If inputParamGroup < 0 OrElse inputParamGroup >= 1000 Then
                bAssembledParamIsOkay = False   ' Bad.
            Else                            ' Validate inputGroupItem.
                If inputGroupItem < 0 OrElse inputGroupItem >= cPIDOffset_Regs Then
                    bAssembledParamIsOkay = False   ' Bad.
                Else                        ' Validate inputRegs.
                    If inputRegs < 0 OrElse inputRegs >= cPIDOffset_Regs Then
                        bAssembledParamIsOkay = False   ' Bad.
                    Else                    ' Validate inputTimeType.
                        ' This allows 6 and 9, but the IsPID check below then turns them into 0.
                        If inputTimeType < 0 OrElse inputTimeType >= 10 Then
                            bAssembledParamIsOkay = False   ' Bad.
                        End If
                    End If
                End If
            End If
        End If
        If bAssembledParamIsOkay Then
            AssemblePID = inputUnit * cPIDOffset_Unit _
                + inputParamGroup * cPIDOffset_ParamGroup _
                + inputTimeType * cPIDOffset_TimeType _
                + inputRegs * cPIDOffset_Regs _
                + inputGroupItem * cPIDOffset_GroupItem
            ' Also catches all-zero inputs, such as unit 0 with group 0, which fall below
            ' cSmallestPID.
            If Not IsPID(AssemblePID) Then AssemblePID = 0
        End If
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function GetPIDPart(ByVal pid As Integer, ByVal pidPart As PIDPart) As Integer
        Select Case pidPart
            Case PIDPart.Unit
                ' Each case drops the higher fields with Mod and the lower fields with \. For
                ' 340511207, ParamGroup is (340511207 Mod 100000000) \ 100000 = 405.
                Return pid \ cPIDOffset_Unit
            Case PIDPart.ParamGroup
                Return (pid Mod cPIDOffset_Unit) \ cPIDOffset_ParamGroup
            Case PIDPart.TimeType
                Return (pid Mod cPIDOffset_ParamGroup) \ cPIDOffset_TimeType
            Case PIDPart.Regs
                Return (pid Mod cPIDOffset_TimeType) \ cPIDOffset_Regs
            Case PIDPart.GroupItem
                ' Any PIDPart not listed, such as TimeType_Either7Or8, falls out of the Select and
                ' returns 0.
                Return pid Mod cPIDOffset_Regs
        End Select
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function GetPIDTimeType(ByVal pid As Integer) As PIDTimeType
        ' The same digit as GetPIDPart TimeType, cast to the enum without range checking.
        GetPIDTimeType = CType((pid Mod cPIDOffset_ParamGroup) \ cPIDOffset_TimeType, PIDTimeType)
    End Function


    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsPID(ByVal pid As Integer) As Boolean
        ' The listed time types fall through the empty first Case and keep this True result.
        IsPID = True
        ' The range check runs first, so the time-type digit is only examined for values of the
        ' PID size.
        If pid < cSmallestPID OrElse pid > cLargestPID Then Return False
        Select Case GetPIDTimeType(pid)
            Case _
                PIDTimeType.None,
                PIDTimeType.RT,
                PIDTimeType.ShortAvg,
                PIDTimeType.LongAvg,
                PIDTimeType.DerivedAvg,
                PIDTimeType.Event,
                PIDTimeType.InFreqRT7,
                PIDTimeType.InFreqRT8

            Case Else
                Return False
        End Select
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsPID(ByVal pid As String, Optional ByVal lookForBrackets As Boolean = False) As Boolean
        ' True whenever the parse gives any nonzero result, because Nothing compares as 0 here.
        IsPID = (StrToPID(pid, lookForBrackets) <> Nothing)
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function ChangePIDUnitUsingSrcAndDestUnitNumbers(
                                                            ByVal pid As Integer,
                                                            ByVal oldUnitNumber As Integer,
                                                            ByVal newUnitNumber As Integer
                                                            ) As Integer
        ' A pid of 0 is returned unchanged.
        If pid = Nothing Then Return pid
        If GetPIDPart(pid, PIDPart.Unit) = oldUnitNumber Then
            Return ChangePIDUnit(pid, newUnitNumber)
        Else
            Return pid
        End If
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function ChangePIDUnit(ByVal pid As Integer, ByVal newUnitNumber As Integer) As Integer
        ' An out-of-range unit asserts in Debug builds and leaves the pid untouched instead of
        ' throwing.
        If newUnitNumber < 0 OrElse newUnitNumber > cMaxUnitNumber Then
            Diagnostics.Debug.Assert(False, "[ZZ-0153]")
            Return pid
        Else
            ' Replaces only the top field and does not validate the result. For example, 340511207
            ' moved to unit 12 gives 40511207 + 1200000000 = 1240511207.
            Return pid Mod cPIDOffset_Unit + newUnitNumber * cPIDOffset_Unit
        End If
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsPIDGroupForOpTime(ByVal pid As Integer) As Boolean
        Select Case GetPIDPart(pid, PIDPart.ParamGroup)
            ' These four parameter-group numbers give True; every other group gives False.
            Case 430, 405, 401, 409
                Return True
        End Select
        Return False
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsPIDGroupForPC(ByVal pid As Integer) As Boolean
        Dim paramGroup As Integer = GetPIDPart(pid, PIDPart.ParamGroup)
        Return paramGroup = 88
    End Function

End Class
