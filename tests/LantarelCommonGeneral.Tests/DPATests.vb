Imports System.IO
Imports Lantarel.Common.General

Public Class DPATests

    ''' <summary>
    ''' 2024-01-01, the first hour of a leap-year quarter.
    ''' </summary>
    Private ReadOnly Q1 As New Date(2024, 1, 1)

    <Fact>
    Public Sub DPANumericSetsAndGetsByIndexAndTimestamp()
        Dim dpa As New DPANumeric(Of TermiteDecimal)("NOx", Q1, "NOX")
        ' With no count or interval given, the array covers its start's quarter hourly: 31 + 29 +
        ' 31 days, times 24.
        Assert.Equal(2184, dpa.Count) ' 91 days of 2024 Q1
        Assert.Equal(New Date(2024, 3, 31, 23, 0, 0), dpa.EndDate)
        dpa.SetValue(5, New TermiteDecimal(1.5D))
        ' A timestamp inside an hour lands in that hour's slot, so 07:30 is index 7.
        dpa.SetValueN(New Date(2024, 1, 1, 7, 30, 0), New TermiteDecimal(2D))
        Assert.Equal(1.5D, dpa.GetValue_Decimal(New Date(2024, 1, 1, 5, 0, 0)).Value)
        Assert.Equal(2D, dpa.GetValue(7).Value)
        Assert.True(dpa.GetValue(0).IsNull)
        Assert.True(dpa.IsAnyValueNonZero())
        Dim asInterface As IDPA = dpa
        ' Through IDPA the value comes back boxed, so the check compares by value.
        Assert.Equal(CObj(New TermiteDecimal(2D)), asInterface.GetValue(New Date(2024, 1, 1, 7, 0, 0)))
    End Sub

    <Fact>
    Public Sub DPANumericCloneCopyAndRound()
        Dim source As New DPANumeric(Of Double)("d", Q1.AddHours(2), 3, TimeInterval.OneHour, "A")
        source.SetAllValues(1.25)
        Dim copy As DPANumeric(Of Double) = source.Clone("B")
        Assert.Equal("B", copy.Key)
        copy.SetValue(0, 9.0)
        Assert.Equal(1.25, source.GetValue(0))

        Dim target As New DPANumeric(Of Double)("t", Q1, 24, TimeInterval.OneHour, "T")
        ' CopyFrom matches by timestamp. The source covers 02:00 to 04:00, so target indices 2 to
        ' 4 take 1.25 and index 1 keeps 0.0.
        target.CopyFrom(source)
        Assert.Equal(0.0, target.GetValue(1))
        Assert.Equal(1.25, target.GetValue(2))
        Assert.Equal(1.25, target.GetValue(4))
        ' The other way round, the 24-hour target doesn't fit inside the 3-hour source, and
        ' CopyFrom throws.
        Assert.Throws(Of ArgumentException)(Sub() source.CopyFrom(target))

        target.SetRoundingDigits("0.0")
        target.RoundAllValues()
        ' 1.25 rounded to one digit gives 1.3, so a midpoint goes away from zero.
        Assert.Equal(1.3, target.GetValue(3))
    End Sub

    <Fact>
    Public Sub DPANumericRejectsUnsupportedType()
        ' The type check fails in the constructor, before any value is set.
        Assert.Throws(Of InvalidOperationException)(Function() New DPANumeric(Of String)("s", Q1, "S"))
    End Sub

    <Fact>
    Public Sub DPASetsRangesAndMonitorCodes()
        Dim dpa As New DPA(Of TermiteStringMC)("s", Q1, 4, New TimeInterval(15, DateInterval.Minute), "S")
        ' The range is clipped to the array. Of 23:30 to 00:20, only the slots for 00:00 and 00:15
        ' exist, and both get A.
        dpa.SetValues(Q1.AddMinutes(-30), Q1.AddMinutes(20), New TermiteStringMC("A"))
        Assert.Equal(1, dpa.IndexForTimestamp(Q1.AddMinutes(29)))
        Assert.Equal("A", dpa.GetValue(1).Value)
        ' Slot 2 was never set, so its value is Nothing.
        Assert.Null(dpa.GetValue(2).Value)
        dpa.SetMC(1, MCFunctions.MCEnum.MC_Calibration)
        ' The clone keeps MCs; 00:15 is index 1.
        Assert.Equal(MCFunctions.MCEnum.MC_Calibration, dpa.Clone("C").GetMC(Q1.AddMinutes(15)))
        Assert.False(dpa.AreAllValuesTheSame())
        dpa.ClearAllValues()
        Assert.True(dpa.AreAllValuesNothing())
    End Sub

    <Fact>
    Public Sub DPAClonesCloneableValues()
        Dim dpa As New DPA(Of ArrayList)("l", Q1, 2, TimeInterval.OneHour, "L")
        dpa.SetAllValues(New ArrayList From {1}, True)
        ' With the second argument True, each slot gets its own clone of the value.
        Assert.NotSame(dpa.GetValue(0), dpa.GetValue(1))
        Dim clone As DPA(Of ArrayList) = dpa.Clone("C")
        Assert.NotSame(dpa.GetValue(1), clone.GetValue(1))
        Assert.Equal(1, clone.GetValue(1)(0))
    End Sub

    <Fact>
    Public Sub DPACloneCopiesCloneableValuesAfterAnUnsetFirstValue()
        Dim dpa As New DPA(Of ArrayList)("l", Q1, 2, TimeInterval.OneHour, "L")
        dpa.SetValue(1, New ArrayList From {1})
        ' Slot 0 is Nothing, yet slot 1 is still cloned.
        Dim clone As DPA(Of ArrayList) = dpa.Clone("C")
        Assert.NotSame(dpa.GetValue(1), clone.GetValue(1))
    End Sub

    <Fact>
    Public Sub WriteToCSVWritesHeaderAndSkipsZeroHours()
        Dim nox As New DPANumeric(Of TermiteDecimal)("n", Q1, 3, TimeInterval.OneHour, "NOX")
        nox.SetAllValues(New TermiteDecimal(0D))
        nox.SetValue(1, New TermiteDecimal(4.5D))
        Dim mc As New DPANumeric(Of TermiteDecimalMC)("m", Q1, 3, TimeInterval.OneHour, "SO2")
        Dim dictionary As New DPADictionary From {{"NOX", nox}, {"SO2", mc}}
        Dim file As String = Path.GetTempFileName()
        Try
            ' NOX hours at zero are skipped, so only hour 1 is written under the header.
            Assert.True(dictionary.WriteToCSV(file, {"NOX"}))
            Dim lines() As String = System.IO.File.ReadAllLines(file)
            ' The MC array adds an mc column after its own value column.
            Assert.Equal("Timestamp,NOX,SO2,mc", lines(0))
            Assert.Equal(2, lines.Length)
            Assert.Contains("4.5", lines(1))
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub WriteToCSVRefusesMixedIntervals()
        Dim hourly As New DPA(Of String)("h", Q1, 2, TimeInterval.OneHour, "H")
        Dim minutes As New DPA(Of String)("m", Q1, 2, New TimeInterval(1, DateInterval.Minute), "M")
        Dim dictionary As New DPADictionary From {{"H", hourly}, {"M", minutes}}
        Dim file As String = Path.Combine(Path.GetTempPath(), "dpa-mixed.csv")
        ' Hourly and one-minute arrays can't share timestamps, so the write is refused and no file
        ' is made.
        Assert.False(dictionary.WriteToCSV(file))
        Assert.False(System.IO.File.Exists(file))
    End Sub

End Class
