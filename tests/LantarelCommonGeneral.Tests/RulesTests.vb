Imports Lantarel.Common.General
Imports MC = Lantarel.Common.General.MCFunctions.MCEnum
Imports PC = Lantarel.Common.General.PCFunctions.PCEnum

Public Class RulesTests

    <Fact>
    Public Sub MonitorCodeGroupsAndPriority()
        Assert.True(MCFunctions.IsMonitorCode(MC.MC_Calibration))
        ' Neither 5 nor 200 is accepted as a monitor code.
        Assert.False(MCFunctions.IsMonitorCode(CType(5, MC)))
        Assert.False(MCFunctions.IsMonitorCode(CType(200, MC)))
        Assert.True(MCFunctions.IsMonitorCodeDown(MC.MC_ProcessDownMaint))
        Assert.True(MCFunctions.IsMonitorCodeGood(MC.MC_Substitute_Manual))
        ' MC_Substitute_Manual counts as good, but not as good and unsubstituted.
        Assert.False(MCFunctions.IsMCGoodAndNotSubstituted(MC.MC_Substitute_Manual))
        ' Combining keeps the higher-priority code, here MC_Calibration over MC_Substitute_Manual.
        Assert.Equal(MC.MC_Calibration, MCFunctions.CombineMonitorCodes(MC.MC_Substitute_Manual, MC.MC_Calibration))
        Assert.Equal(MC.MC_Timeshare, MCFunctions.ConvertDownMonitorCodeToSCAQMDMonitorCode(MC.MC_TimeshareDown))
        ' MC_DownNA converts to MC_DarsMalf.
        Assert.Equal(MC.MC_DarsMalf, MCFunctions.ConvertDownMonitorCodeToSCAQMDMonitorCode(MC.MC_DownNA))
    End Sub

    <Fact>
    Public Sub ProcessCodesCombineByPriority()
        Assert.False(PCFunctions.IsProcessCode(CType(11, PC)))
        Assert.Equal(PC.PC_Startup, PCFunctions.CombineProcessCodes(PC.PC_Normal, PC.PC_Startup))
        ' The unknown 11 gives way to the other code, whether that is PC_Other or the value 10.
        Assert.Equal(PC.PC_Other, PCFunctions.CombineProcessCodes(CType(11, PC), PC.PC_Other))
        Assert.Equal(CType(10, PC), PCFunctions.CombineProcessCodes(CType(11, PC), CType(10, PC)))
    End Sub

    <Fact>
    Public Sub TermiteDecimalNullArithmetic()
        Dim five As New TermiteDecimal(5D)
        ' Null acts as zero in addition and subtraction, but makes a product Null.
        Assert.Equal(5D, (TermiteDecimal.Null + five).Value)
        Assert.Equal(-5D, (TermiteDecimal.Null - five).Value)
        Assert.True((TermiteDecimal.Null * five).IsNull)
        Assert.Equal(2.5D, (five / New TermiteDecimal(2D)).Value)
        ' Division by a zero value throws rather than giving Null.
        Assert.Throws(Of DivideByZeroException)(Function() five / New TermiteDecimal(0D))
    End Sub

    <Fact>
    Public Sub TermiteDecimalIsEqualComparesAtTheGivenDigits()
        ' At 1 digit, both values round to 1020.0.
        Assert.True(New TermiteDecimal(1020.04D).IsEqual(New TermiteDecimal(1020.02D), 1))
    End Sub

    <Fact>
    Public Sub TermiteDecimalMCKeepsAndOrdersByMonitorCode()
        Dim a As New TermiteDecimalMC(5D, MC.MC_PrimaryDrift)
        Dim b As New TermiteDecimalMC(5D, MC.MC_AncillaryDrift)
        Assert.True(a.IsEqual(b, 0))
        ' With equal values, the order follows the MC: MC_PrimaryDrift comes before
        ' MC_AncillaryDrift. A Null value sorts before any number.
        Assert.True(a.CompareTo(b) < 0)
        Assert.True(New TermiteDecimalMC(TermiteDecimal.Null, MC.MC_Normal).CompareTo(a) < 0)
        Assert.Equal(MC.MC_PrimaryDrift, CType(a.Clone(), TermiteDecimalMC).MC)
        ' 2.345 gives 2.35, so midpoints go away from zero.
        Assert.Equal(2.35D, TermiteDecimalMC.Round(New TermiteDecimal(2.345D), 2).Value)
    End Sub

    <Fact>
    Public Sub CalendarQuarterBounds()
        Dim d As New Date(2024, 8, 15, 13, 20, 0)
        Assert.Equal(3, CalendarRoutines.GetQuarterNumber(d))
        Assert.Equal(New Date(2024, 7, 1), CalendarRoutines.GetFirstDateInQuarter(d))
        Assert.Equal(New Date(2024, 9, 30), CalendarRoutines.GetLastDateInQuarter(d))
        Assert.Equal(New Date(2024, 9, 30, 23, 0, 0), CalendarRoutines.GetLastDateTimeInQuarter(d))
        Assert.Equal(New Date(2024, 4, 1), CalendarRoutines.GetFirstDateInPreviousQuarter(d))
        ' The previous quarter of a February date falls in the year before.
        Assert.Equal(New Date(2023, 10, 1), CalendarRoutines.GetFirstDateInPreviousQuarter(New Date(2024, 2, 1)))
        Assert.Equal(2184, CalendarRoutines.GetHoursInQuarter(New Date(2024, 2, 29)))
        ' The first quarter of 2023 has 90 days, which is 2160 hours; the first quarter of 2024
        ' has 91 days.
        Assert.Equal(2160, CalendarRoutines.GetHoursInQuarter(New Date(2023, 2, 28)))
        ' With 3600 seconds, False floors 13:20 to 13:00, and True moves it up to 14:00.
        Assert.Equal(New Date(2024, 8, 15, 13, 0, 0), CalendarRoutines.CurrentIntegralTime(d, 3600, False))
        Assert.Equal(New Date(2024, 8, 15, 14, 0, 0), CalendarRoutines.CurrentIntegralTime(d, 3600, True))
        Assert.True(CalendarRoutines.IsOzoneSeason(d))
        ' August is inside the ozone season, and 1 October is outside it.
        Assert.False(CalendarRoutines.IsOzoneSeason(New Date(2024, 10, 1)))
    End Sub

    <Theory>
    <InlineData("<!--c--><a/>", "<a/>")>
    <InlineData("<a/><!--c", "<a/><!--c")>
    Public Sub RemoveXmlCommentsTakesALeadingCommentAndKeepsAnOpenOne(text As String, expected As String)
        ' A leading comment is removed; a comment left unclosed stays in the text.
        Assert.Equal(expected, StringRoutines.RemoveXmlComments(text))
    End Sub

End Class
