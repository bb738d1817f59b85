Option Explicit On
Imports Lantarel.Common.General

Public Class PIDFunctions
    ' The max unit number is hard-wired to min value of 0 and max value of 19; special
    ' processing is required to assemble / validate a PID for Unit > 19
    Public Const cMaxUnitNumber As Integer = 19
    ''' <summary>
    ''' 301210507 prints as "3-012-1-05-07"; "#0" keeps a leading 0 for unit 0.
    ''' </summary>
    Private Const cPIDFormat As String = "#0-000-0-00-00"
    Private Const cPIDShortFormat As String = "#000000000"
    ''' <summary>
    ''' 100000 is param group 1 with every other part 0, so a PID needs a non-zero unit or param
    ''' group. 1999999999 is unit 19 with every lower part at its maximum, which still fits in an
    ''' Integer.
    ''' </summary>
    Private Const cSmallestPID As Integer = 100000
    Private Const cLargestPID As Integer = 1999999999
    Private Const cPIDOffset_Unit As Integer = 100000000
    Private Const cPIDOffset_ParamGroup As Integer = 100000
    Private Const cPIDOffset_TimeType As Integer = 10000
    Private Const cPIDOffset_Regs As Integer = 100
    Private Const cPIDOffset_GroupItem As Integer = 1
    Private Const cPIDSize_Unit As Integer = 2
    Private Const cPIDSize_ParamGroup As Integer = 3
    Private Const cPIDSize_TimeType As Integer = 1
    Private Const cPIDSize_Regs As Integer = 2
    Private Const cPIDSize_GroupItem As Integer = 2

    Enum PIDPartEnum
        PIDPart_Unit = 1
        PIDPart_ParamGroup = 2
        PIDPart_TimeType = 5
        PIDPart_Regs = 4
        PIDPart_GroupItem = 3
    End Enum

    Enum PIDTimeTypeEnum
        PIDTimeType_None = 0
        PIDTimeType_RT = 1
        PIDTimeType_ShortAvg = 2
        PIDTimeType_LongAvg = 3
        PIDTimeType_DerivedAvg = 4
        PIDTimeType_InFreqRT7 = 7
        PIDTimeType_InFreqRT8 = 8
        ''' <summary>
        ''' Min and Max span 0 to 8, but 5 and 6 are not members and IsPID rejects them. A range
        ''' test on these two would accept values that IsPID refuses.
        ''' </summary>
        PIDTimeTypeMin = PIDTimeType_None
        PIDTimeTypeMax = PIDTimeType_InFreqRT8
    End Enum
    ''' <summary>
    ''' Returns 0 for empty, unparsable or invalid input. 0 is never a valid PID because it is below
    ''' cSmallestPID.
    ''' </summary>
    Public Shared Function StrToPID(ByVal sourceString As String, Optional ByVal lookForBrackets As Boolean = False) As Integer
        If sourceString Is Nothing OrElse sourceString.Length = 0 Then
            Return 0
        End If
        sourceString = sourceString.Trim
        If lookForBrackets Then
            sourceString = StringRoutines.ExtractEnclosedString(sourceString, "["c, "]"c, 0, True)
            ' If the enclosed PID string doesn't exist or doesn't start with a number: the ExtractPIDPartFromStr           
            ' function can terminate the loop based on a period character (.) and report that a PID value is present.
            If sourceString.Length > 0 AndAlso Not Char.IsDigit(CChar(sourceString.Substring(0, 1))) Then
                sourceString = ""
            End If
        End If
        ' From the right side of the string: put together the various PID parts
        ' When processing the string, the value of each PID part is shifted one left
        ' Most significant to least significant order is: Unit, Param Group, Time Type, Regs, Group Item
        Dim GroupItem As Integer = ExtractPIDPartFromStr(sourceString, cPIDSize_GroupItem)
        Dim Regs As Integer = ExtractPIDPartFromStr(sourceString, cPIDSize_Regs)
        Dim TimeType As Integer = ExtractPIDPartFromStr(sourceString, cPIDSize_TimeType)
        Dim ParamGroup As Integer = ExtractPIDPartFromStr(sourceString, cPIDSize_ParamGroup)
        Dim Unit As Integer = ExtractPIDPartFromStr(sourceString, cPIDSize_Unit)
        Dim HoldStr As Integer
        ' Only try to assemble a PID if have valid values for each part 
        ' (0 is OK but -1 means the part was not found in the string)
        If Unit <> -1 AndAlso ParamGroup <> -1 AndAlso TimeType <> -1 AndAlso Regs <> -1 AndAlso GroupItem <> -1 Then
            HoldStr = AssemblePID(Unit, ParamGroup, TimeType, Regs, GroupItem)
            If Not IsPID(HoldStr) Then
                HoldStr = 0
            End If
        Else
            HoldStr = 0
        End If
        ' return result
        StrToPID = HoldStr
    End Function

    ' Pulls one group of digits out of the pidString from the right, returning a string with those digits removed
    ' (so the next group can be extracted the next time the function is called)
    Private Shared Function ExtractPIDPartFromStr(ByRef pidString As String, ByVal maxDigits As Integer) As Integer
        If pidString.Length = 0 Then
            Return -1
        End If
        Dim Idx As Integer
        Dim RightMostChar As Char
        Dim bDoneWithPart As Boolean
        Dim bPIDPartFound As Boolean
        Dim PIDPartValue As Integer
        Do
            ' Look for Digits (Numbers) from the right of the pidString
            ' The PID is just digits, built setting the lower digits first and "building up" the value as you move left
            RightMostChar = pidString.Chars(pidString.Length - 1)
            If Char.IsDigit(CChar(RightMostChar)) Then
                ' Idx is the place value of the digit: for "12" the 2 adds 2*1 and the 1 adds
                ' 1*10.
                PIDPartValue += (Asc(RightMostChar) - 48) * CInt(Math.Pow(10.0#, Idx))
                bPIDPartFound = True
                Idx += 1
                ' If reached the max number of digits for this part, then at end of this group of digits 
                If Idx = maxDigits Then
                    bDoneWithPart = True
                End If
                ' Found a non-digit, and if had already found Temp value digits (Idx > 0), then at end of this part
            ElseIf Idx > 0 Then
                bDoneWithPart = True
            End If
            ' Remove the Right digit so that go on to the next digit (to the left) next time through 
            pidString = pidString.Substring(0, pidString.Length - 1)
            ' If the end of the string was reached then at end of this part
            If pidString = "" Then
                bDoneWithPart = True
            End If
        Loop Until bDoneWithPart
        ' If no digits were found, indicate this fact by returning an invalid value
        If Not bPIDPartFound Then
            PIDPartValue = -1
        End If
        Return PIDPartValue
    End Function

    ''' <summary>
    ''' Returns "" for anything IsPID rejects, including 0.
    ''' </summary>
    Public Shared Function PIDToStr(ByVal pid As Integer) As String
        If IsPID(pid) = True Then
            PIDToStr = Format(pid, cPIDFormat)
        Else
            PIDToStr = ""
        End If
    End Function

    Public Shared Function PIDToShortStr(ByVal pid As Integer) As String
        If IsPID(pid) = True Then
            ' Always at least nine digits: 1210507 (unit 0) gives "001210507", and a unit of 10 or
            ' more gives ten digits.
            PIDToShortStr = Format(pid, cPIDShortFormat)
        Else
            PIDToShortStr = ""
        End If
    End Function
    ' Assembles a new PID using PID value for unit
    Public Shared Function AssembleUnitPID(ByVal pidOrUnit As Integer) As Integer
        If pidOrUnit > cMaxUnitNumber Then
            pidOrUnit = PIDFunctions.GetPIDPart(pidOrUnit, PIDFunctions.PIDPartEnum.PIDPart_Unit)
        End If
        Return AssemblePID(pidOrUnit, 1, PIDTimeTypeEnum.PIDTimeType_None, 0, 0)
    End Function
    ''' <summary>
    ''' Returns 0 when any part is out of range or the result fails IsPID. Time types up to 9 pass
    ''' the range check, but 5, 6 and 9 then fail IsPID. Example: (3, 12, 1, 5, 7) gives 301210507.
    ''' </summary>
    Public Shared Function AssemblePID(ByVal inputUnit As Integer, ByVal inputParamGroup As Integer, _
    ByVal inputTimeType As Integer, ByVal inputRegs As Integer, ByVal inputGroupItem As Integer) As Integer
        Dim bAllIsVerified As Boolean = True
        ' check to make sure that the inputs are within acceptable values
        If inputUnit < 0 OrElse inputUnit > cMaxUnitNumber Then
            bAllIsVerified = False
        ElseIf inputParamGroup < 0 OrElse inputParamGroup >= 1000 Then
            bAllIsVerified = False
        ElseIf inputGroupItem < 0 OrElse inputGroupItem >= cPIDOffset_Regs Then
            bAllIsVerified = False
        ElseIf inputRegs < 0 OrElse inputRegs >= cPIDOffset_Regs Then
            bAllIsVerified = False
        ElseIf inputTimeType < 0 OrElse inputTimeType >= 10 Then
            bAllIsVerified = False
        End If
        Dim HoldPID As Integer
        If bAllIsVerified Then
            HoldPID = (inputUnit * cPIDOffset_Unit) + (inputParamGroup * cPIDOffset_ParamGroup) + _
                      (inputTimeType * cPIDOffset_TimeType) + (inputRegs * cPIDOffset_Regs) + (inputGroupItem * cPIDOffset_GroupItem)
            ' if we didn't successfully assemble an apparently valid PID then defaults to 0 (invalid)
            If Not IsPID(HoldPID) Then
                HoldPID = 0
            End If
        End If
        Return HoldPID
    End Function

    ''' <summary>
    ''' The pid is not validated. 301210507 gives unit 3, param group 12, time type 1, regs 5 and
    ''' item 7. An unknown part gives 0, which cannot be told apart from a real zero part.
    ''' </summary>
    Public Shared Function GetPIDPart(ByVal pid As Integer, ByVal pidPart As PIDPartEnum) As Integer
        Select Case pidPart
            Case PIDPartEnum.PIDPart_Unit
                Return CInt(pid \ cPIDOffset_Unit)
            Case PIDPartEnum.PIDPart_ParamGroup
                Return CInt((pid Mod cPIDOffset_Unit) \ cPIDOffset_ParamGroup)
            Case PIDPartEnum.PIDPart_TimeType
                Return CInt((pid Mod cPIDOffset_ParamGroup) \ cPIDOffset_TimeType)
            Case PIDPartEnum.PIDPart_Regs
                Return CInt((pid Mod cPIDOffset_TimeType) \ cPIDOffset_Regs)
            Case PIDPartEnum.PIDPart_GroupItem
                Return CInt(pid Mod cPIDOffset_Regs)
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' The unit is not checked directly; cLargestPID caps it at 19.
    ''' </summary>
    Public Shared Function IsPID(ByVal pid As Integer) As Boolean
        Dim bAllIsVerified As Boolean = True
        If pid < cSmallestPID OrElse pid > cLargestPID Then
            bAllIsVerified = False
            ' The time type in the PID is range limited
        Else
            Dim HoldTimeType As Integer = PIDFunctions.GetPIDPart(pid, PIDFunctions.PIDPartEnum.PIDPart_TimeType)
            ' minimum and maximum values: for time types none, RT, and short through long time averages
            If HoldTimeType <> PIDTimeTypeEnum.PIDTimeType_None AndAlso HoldTimeType <> PIDTimeTypeEnum.PIDTimeType_RT AndAlso HoldTimeType <> PIDTimeTypeEnum.PIDTimeType_ShortAvg AndAlso _
               HoldTimeType <> PIDTimeTypeEnum.PIDTimeType_LongAvg AndAlso HoldTimeType <> PIDTimeTypeEnum.PIDTimeType_DerivedAvg AndAlso _
               HoldTimeType <> PIDTimeTypeEnum.PIDTimeType_InFreqRT7 AndAlso HoldTimeType <> PIDTimeTypeEnum.PIDTimeType_InFreqRT8 Then
                bAllIsVerified = False
            End If
        End If
        IsPID = bAllIsVerified
    End Function

    Public Shared Function IsPID(ByVal pid As String, Optional ByVal lookForBrackets As Boolean = False) As Boolean
        IsPID = (PIDFunctions.StrToPID(pid, lookForBrackets) <> 0)
    End Function

    Public Shared Function ChangePIDUnitUsingSrcAndDestUnitNumbers(ByVal pid As Integer, ByVal oldUnitNumber As Integer, ByVal newUnitNumber As Integer) As Integer
        Dim retPid As Integer = pid
        If pid = 0 Then
            Return pid
        End If
        ' Returns pid unchanged when its unit differs from oldUnitNumber.
        If PIDFunctions.GetPIDPart(pid, PIDFunctions.PIDPartEnum.PIDPart_Unit) = oldUnitNumber Then
            retPid = (PIDFunctions.ChangePIDUnit(pid, newUnitNumber))
        End If
        Return retPid
    End Function
    ''' <summary>
    ''' Keeps the lower eight digits and replaces the unit, so 301210507 with unit 12 gives
    ''' 1201210507. An out-of-range unit returns pid unchanged, and pid itself is not validated.
    ''' </summary>
    Public Shared Function ChangePIDUnit(ByVal pid As Integer, ByVal newUnitNumber As Integer) As Integer
        If newUnitNumber < 0 OrElse newUnitNumber > cMaxUnitNumber Then
            Return pid
        End If
        Return ((pid Mod cPIDOffset_Unit) + (newUnitNumber * cPIDOffset_Unit))
    End Function
End Class
