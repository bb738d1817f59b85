''' <summary>
''' Checks how PIDs are read, printed, split and changed. A PID is one Integer whose decimal digits
''' hold unit, parameter group, time interval, register and group item, so 3-088-2-05-07 is
''' 308820507. StrToPID takes the dashed form or the plain digits and gives 0 for text it can't
''' read. PIDToStr gives an empty string for a number that isn't a PID.
''' </summary>
Public Class PIDFunctionsTests

    <Fact>
    Public Sub PIDReadAndPrintedInBothForms()
        Assert.Equal(308820507, PIDFunctions.StrToPID("3-088-2-05-07"))
        Assert.Equal(308820507, PIDFunctions.StrToPID("308820507"))
        ' Spaces around the text are trimmed, and a unit may take two digits.
        Assert.Equal(1208820507, PIDFunctions.StrToPID(" 12-088-2-05-07 "))
        Assert.Equal("3-088-2-05-07", PIDFunctions.PIDToStr(308820507))
        Assert.Equal("008820507", PIDFunctions.PIDToShortStr(8820507))
        ' The zero-padded form of a unit-0 number reads back, though the same digits unpadded give
        ' 0 below.
        Assert.Equal(8820507, PIDFunctions.StrToPID(PIDFunctions.PIDToShortStr(8820507)))
    End Sub

    <Fact>
    Public Sub PIDInBracketsOfAMessage()
        ' With the second argument True, the PID is sought inside square brackets in the text.
        Assert.Equal(308820507, PIDFunctions.StrToPID("Value of [3-088-2-05-07] too high", True))
        ' Bracket text that starts with a letter is no PID.
        Assert.Equal(0, PIDFunctions.StrToPID("Alarm [A24-1] set", True))
        Assert.False(PIDFunctions.IsPID("[x]", True))
    End Sub

    <Fact>
    Public Sub InvalidPIDsGiveZeroOrEmpty()
        ' Too short to hold a unit part, a time type of 5, and empty text.
        Assert.Equal(0, PIDFunctions.StrToPID("8820507"))
        Assert.Equal(0, PIDFunctions.StrToPID("3-088-5-05-07"))
        Assert.Equal(0, PIDFunctions.StrToPID(""))
        ' Unit 20 is outside the accepted range, as is time interval 6 on the next line.
        Assert.Equal(0, PIDFunctions.AssemblePID(20, 88, 2, 5, 7))
        Assert.Equal(0, PIDFunctions.AssemblePID(3, 88, 6, 5, 7))
        Assert.Equal(0, PIDFunctions.AssemblePID(0, 0, 0, 0, 0))
        Assert.Equal("", PIDFunctions.PIDToStr(99999))
        Assert.False(PIDFunctions.IsPID(2000000000))
    End Sub

    <Fact>
    Public Sub PartsAssembleAndSplit()
        Dim pid As Integer = PIDFunctions.AssemblePID(19, 999, 4, 99, 99)
        ' Worked: 19×100000000 + 999×100000 + 4×10000 + 99×100 + 99 gives 1999949999.
        Assert.Equal(1999949999, pid)
        Assert.Equal(19, PIDFunctions.GetPIDPart(pid, PIDFunctions.PIDPartEnum.PIDPart_Unit))
        Assert.Equal(999, PIDFunctions.GetPIDPart(pid, PIDFunctions.PIDPartEnum.PIDPart_ParamGroup))
        Assert.Equal(4, PIDFunctions.GetPIDPart(pid, PIDFunctions.PIDPartEnum.TimeInterval_))
        Assert.Equal(99, PIDFunctions.GetPIDPart(pid, PIDFunctions.PIDPartEnum.PIDPart_Regs))
        Assert.Equal(99, PIDFunctions.GetPIDPart(pid, PIDFunctions.PIDPartEnum.PIDPart_GroupItem))
        ' Only the unit is kept, with group 1 and the other parts zero. This holds whether the
        ' input is a whole PID or the bare unit 3.
        Assert.Equal(300100000, PIDFunctions.AssembleUnitPID(308820507))
        Assert.Equal(300100000, PIDFunctions.AssembleUnitPID(3))
    End Sub

    <Fact>
    Public Sub UnitChangesOnlyFromTheGivenUnit()
        Assert.Equal(1208820507, PIDFunctions.ChangePIDUnitUsingSrcAndDestUnitNumbers(308820507, 3, 12))
        ' The unit changes only when the PID's unit equals the source unit. Here the source is 4,
        ' so the PID is returned as it is.
        Assert.Equal(308820507, PIDFunctions.ChangePIDUnitUsingSrcAndDestUnitNumbers(308820507, 4, 12))
        Assert.Equal(0, PIDFunctions.ChangePIDUnitUsingSrcAndDestUnitNumbers(0, 0, 5))
        ' A destination unit of 20 is out of range, and the PID is returned unchanged.
        Assert.Equal(308820507, PIDFunctions.ChangePIDUnit(308820507, 20))
    End Sub

    <Fact>
    Public Sub GroupsForOperatingTimeAndProcessCodes()
        ' Only the group part differs: 405 counts as an operating-time group, 406 does not.
        Assert.True(PIDFunctions.IsPIDGroupForOpTime(PIDFunctions.AssemblePID(1, 405, 2, 0, 1)))
        Assert.False(PIDFunctions.IsPIDGroupForOpTime(PIDFunctions.AssemblePID(1, 406, 2, 0, 1)))
        ' These two PIDs differ only in the group part, 088 against 089.
        Assert.True(PIDFunctions.IsPIDGroupForPC(308820507))
        Assert.False(PIDFunctions.IsPIDGroupForPC(308920507))
    End Sub

End Class
