Imports Lantarel.Breeze.DataSubst
Imports Lantarel.Breeze.DataSubst.CDSDefs
Imports Lantarel.Breeze.DataSubst.SimpleWrappers

''' <summary>
''' Gaps in hourly data are filled through the wrappers the way the emissions program calls them:
''' construct with the start date, add the history, then ask for the substituted hours.
''' </summary>
Public Class SubstitutionTests

    Private Shared Function Series(ByVal start As Date, ByVal count As Integer, ByVal value As Func(Of Integer, Decimal), Optional ByVal missing As Func(Of Integer, Boolean) = Nothing, Optional ByVal down As Func(Of Integer, Boolean) = Nothing) As CDSMonitorDataArray
        Dim mda As New CDSMonitorDataArray(start, 3600, count, "")
        For i As Integer = 0 To count - 1
            If missing IsNot Nothing AndAlso missing(i) Then
                mda.StoreByIndex(i, New CDSMonitorData(0D, CDSValidityTags.Invalid))
            ElseIf down IsNot Nothing AndAlso down(i) Then
                mda.StoreByIndex(i, New CDSMonitorData(0D, CDSValidityTags.Down))
            Else
                mda.StoreByIndex(i, New CDSMonitorData(value(i), CDSValidityTags.Good))
            End If
        Next
        Return mda
    End Function

    Private Shared Function HourOf(ByVal subst As CDSSubstitutionDataArray, ByVal hour As Date) As CDSSubstitutionData
        For Each sd As CDSSubstitutionData In subst
            If sd.TimeStamp = hour Then Return sd
        Next
        Return Nothing
    End Function

    Private Shared Sub AssertHour(ByVal subst As CDSSubstitutionDataArray, ByVal hour As Date, ByVal expected As Double, ByVal method As CDSReplaceTags)
        Dim sd As CDSSubstitutionData = HourOf(subst, hour)
        Assert.NotNull(sd)
        Assert.Equal(expected, CDbl(sd.ReplacedData.Value), 6)
        Assert.Equal(method, sd.ReplacedData.ReplaceMethod)
    End Sub

    ' NOx (or stack flow) with load bins: even hours run in bin 3 (values 40/60), odd hours in
    ' bin 5 (values 80/120). The maximum potential value is 500.
    Private Shared Function NOxValue(ByVal i As Integer) As Decimal
        If i Mod 2 = 0 Then Return If(i Mod 4 = 0, 40D, 60D)
        Return If(i Mod 4 = 1, 80D, 120D)
    End Function

    <Fact>
    Public Sub NOxShortGapAtHighAvailabilityTakesTheLoadBinAverage()
        Dim start As New Date(2021, 7, 1)
        Dim n As Integer = 2208
        Dim gapLoads As New Dictionary(Of Integer, Integer) From {{2180, 3}, {2181, 5}, {2182, 4}, {2183, 7}, {2184, 3}}
        ' The first 20 hours lie beyond the 2160 quality-assured hours before the gap.
        Dim raw = Series(start, n, Function(i) If(i < 20, 1000D, NOxValue(i)), Function(i) gapLoads.ContainsKey(i))
        Dim mpc = Series(start, n, Function(i) 500D)
        Dim bins = Series(start, n, Function(i) If(gapLoads.ContainsKey(i), gapLoads(i), If(i Mod 2 = 0, 3, 5)))

        Dim messages As New List(Of CDSMessageInfo)
        Dim handler As CDSMessageRaising.CDSMessageEventHandler = Sub(s, e) messages.Add(e.MsgInfo)
        AddHandler CDSMessageRaising.CDSMessage, handler
        Dim mds As New NOxAndStackFlowStandardSubst(start, 10)
        Dim subst As CDSSubstitutionDataArray
        Try
            Assert.True(mds.AddDataWithAddonControlStatus(raw, mpc, bins, Nothing, Nothing))
            Assert.True(mds.HasEnoughData(start))
            Assert.True(CDbl(mds.GetAvailabilities(start.AddHours(2180), 1).RetrieveByIndex(0).Value) >= 95)
            subst = mds.GetSubstitutedValues(start.AddHours(2160), 48, True)
        Finally
            RemoveHandler CDSMessageRaising.CDSMessage, handler
        End Try

        Assert.Equal(5, subst.DataCount)
        AssertHour(subst, start.AddHours(2180), 50, CDSReplaceTags.LookBackAvg)
        AssertHour(subst, start.AddHours(2181), 100, CDSReplaceTags.LookBackAvg)
        ' Bin 4 has no lookback data: the maximum of the next higher bin with data (bin 5).
        AssertHour(subst, start.AddHours(2182), 120, CDSReplaceTags.LookBackMax)
        Assert.Contains(messages, Function(m) m.Code = "CDS-S092" AndAlso m.Category = CDSMessageTypes.InfoLimitedDisplay)
        ' No bin at or above 7 has data: the maximum potential value.
        AssertHour(subst, start.AddHours(2183), 500, CDSReplaceTags.MaxValue)
        AssertHour(subst, start.AddHours(2184), 50, CDSReplaceTags.LookBackAvg)
    End Sub

    <Fact>
    Public Sub NOxGapAtAvailabilityBelowNinetyTakesTheLoadBinMaximum()
        Dim start As New Date(2021, 4, 1)
        Dim n As Integer = 2700
        ' Three of every twenty hours are missing up to hour 2580, so availability is about 85%.
        Dim missing As Func(Of Integer, Boolean) = Function(i) (i < 2580 AndAlso i Mod 20 < 3) OrElse (i >= 2600 AndAlso i <= 2604)
        Dim raw = Series(start, n, Function(i)
                                       If i = 4 Then Return 500D ' before the 2160 hours of the lookback
                                       If i = 2590 Then Return 95D ' after the previous missing hours
                                       Return NOxValue(i)
                                   End Function, missing)
        Dim mpc = Series(start, n, Function(i) 700D)
        Dim bins = Series(start, n, Function(i) If(i Mod 2 = 0, 3, 5))

        Dim mds As New NOxAndStackFlowStandardSubst(start, 10)
        Assert.True(mds.AddDataWithAddonControlStatus(raw, mpc, bins, Nothing, Nothing))
        Dim pma As Double = CDbl(mds.GetAvailabilities(start.AddHours(2600), 1).RetrieveByIndex(0).Value)
        ' 2213 good hours against 387 missing hours and the first gap hour: 85.08%.
        Assert.Equal(85.1, pma)
        Dim subst = mds.GetSubstitutedValues(start.AddHours(2592), 24, True)

        Assert.Equal(5, subst.DataCount)
        AssertHour(subst, start.AddHours(2600), 95, CDSReplaceTags.LookBackMax)
        AssertHour(subst, start.AddHours(2601), 120, CDSReplaceTags.LookBackMax)
        AssertHour(subst, start.AddHours(2604), 95, CDSReplaceTags.LookBackMax)
    End Sub

    <Fact>
    Public Sub SO2GapsTakeHourBeforeAfterAverageOrNinetiethPercentile()
        Dim start As New Date(2021, 7, 1)
        Dim n As Integer = 1000
        ' A short gap at 900-902 and a 30-hour gap at 940-969, with 400 in between them.
        Dim missing As Func(Of Integer, Boolean) = Function(i) (i >= 900 AndAlso i <= 902) OrElse (i >= 940 AndAlso i <= 969)
        Dim raw = Series(start, n, Function(i)
                                       If i >= 903 AndAlso i <= 938 Then Return 400D
                                       Return If(i Mod 10 = 5, 250D, 50D)
                                   End Function, missing)
        Dim mpc = Series(start, n, Function(i) 2000D)

        Dim mds As New SO2StandardSubst(start)
        Assert.True(mds.AddData(raw, mpc))
        Assert.True(mds.HasEnoughData(start.AddHours(800)))
        Dim subst = mds.GetSubstitutedValues(start.AddHours(800), 200)

        Assert.Equal(33, subst.DataCount)
        ' Up to 24 hours: the average of the hour before (50) and the hour after (400).
        AssertHour(subst, start.AddHours(901), 225, CDSReplaceTags.HourBeforeAfter)
        ' Longer: the 90th percentile of the 720 hours before the gap (616 x 50, 68 x 250,
        ' 36 x 400) is 250, above the before/after average of 50.
        AssertHour(subst, start.AddHours(940), 250, CDSReplaceTags.LookBack90th)
        AssertHour(subst, start.AddHours(969), 250, CDSReplaceTags.LookBack90th)
    End Sub

    <Fact>
    Public Sub SO2MissingPeriodRunsAcrossDownHours()
        Dim start As New Date(2021, 7, 1)
        Dim n As Integer = 900
        ' 10 missing hours, 5 hours down, 19 missing hours: one 29-hour missing period.
        Dim raw = Series(start, n, Function(i) If(i Mod 10 = 5 OrElse i Mod 10 = 6, 250D, 50D),
                         Function(i) (i >= 800 AndAlso i <= 809) OrElse (i >= 815 AndAlso i <= 833),
                         Function(i) i >= 810 AndAlso i <= 814)
        Dim mpc = Series(start, n, Function(i) 2000D)

        Dim mds As New SO2StandardSubst(start)
        Assert.True(mds.AddData(raw, mpc))
        Dim subst = mds.GetSubstitutedValues(start.AddHours(700), 200)

        Assert.Equal(29, subst.DataCount)
        Assert.Null(HourOf(subst, start.AddHours(812)))
        ' More than 24 hours: the 90th percentile (576 x 50, 144 x 250) is above the before/after
        ' average of 50, for the hours on both sides of the downtime.
        AssertHour(subst, start.AddHours(800), 250, CDSReplaceTags.LookBack90th)
        AssertHour(subst, start.AddHours(833), 250, CDSReplaceTags.LookBack90th)
    End Sub

    <Fact>
    Public Sub SO2WithoutGapsGivesAResultThatEnumeratesEmpty()
        Dim start As New Date(2021, 7, 1)
        Dim mds As New SO2StandardSubst(start)
        Assert.True(mds.AddData(Series(start, 1000, Function(i) 50D), Series(start, 1000, Function(i) 2000D)))
        Dim subst = mds.GetSubstitutedValues(start.AddHours(800), 200)

        Assert.Equal(0, subst.DataCount)
        Assert.Null(HourOf(subst, start.AddHours(900)))
    End Sub

    <Fact>
    Public Sub OzoneOnlyAvailabilityCountsMissingHoursAfterTheWindowIsFull()
        ' Three ozone seasons of good hours, except 100 missing hours from 1 September 2021.
        Dim start As New Date(2019, 5, 1)
        Dim n As Integer = CInt((New Date(2021, 10, 1) - start).TotalHours)
        Dim gap As Integer = CInt((New Date(2021, 9, 1) - start).TotalHours)
        Dim avs As New CDSAvailabilitySummary(CDSAvailabilityRules.Part75OzoneOnly, start, True, "0.0")
        Assert.True(avs.AddData(Series(start, n, Function(i) 50D, Function(i) i >= gap AndAlso i < gap + 100)))

        Dim pma = avs.GetAvailabilities(start, n)
        ' The last 8760 ozone-season hours hold the 100 missing ones: 8660 / 8760 = 98.86%.
        Assert.Equal(98.9, CDbl(pma.RetrieveByIndex(n - 1).Value))
    End Sub

    <Fact>
    Public Sub MergingAnArrayWithoutPointsLeavesTheDataAsItWas()
        Dim start As New Date(2021, 7, 1)
        Dim mda = Series(start, 3, Function(i) 50D)

        Assert.False(mda.MergeDataArrays(New CDSMonitorDataArray(start.AddHours(1), 3600, 0, "")))
        Assert.Equal(3, mda.DataCount)
        Assert.Equal(start, mda.StartTime)
    End Sub

    <Fact>
    Public Sub TaggingDownTagsTheHoursSetUpAddedAndAnArrayWithoutHours()
        Dim start As New Date(2021, 7, 1)
        Dim mda = Series(start, 2, Function(i) 50D)
        mda.SetUp(start, 3600, 4)
        mda.ChangeAllTagsToDown()
        Call New CDSMonitorDataArray(start, 3600, 0, "").ChangeAllTagsToDown()

        Assert.True(mda.RetrieveByIndex(0).IsTagDown AndAlso mda.RetrieveByIndex(3).IsTagDown)
        Assert.Equal(50D, CDec(mda.RetrieveByIndex(0).Value))
    End Sub

    <Fact>
    Public Sub FuelLoadDataAfterRawLoadFuelDataTakesAMaximumForEachFuel()
        Dim start As New Date(2021, 7, 1)
        Dim later As Date = start.AddHours(24)
        Dim sbs As New CDSSubtitutionSummary(CDSSubstitutionRules.StandardFuel, start, Nothing)
        Assert.True(sbs.AddRawLoadFuelData(Series(start, 24, Function(i) 30D), {Series(start, 24, Function(i) 100D)}, Series(start, 24, Function(i) 3D),
                                           {Series(start, 24, Function(i) 10D), Series(start, 24, Function(i) 20D)}))

        Assert.True(sbs.AddFuelLoadData({Series(later, 24, Function(i) 10D), Series(later, 24, Function(i) 20D)},
                                        {Series(later, 24, Function(i) 100D), Series(later, 24, Function(i) 200D)}, Series(later, 24, Function(i) 3D)))
    End Sub

    <Fact>
    Public Sub MergingIntoAnArrayMadeWithOnlyAKeyTakesTheInputsSpan()
        Dim start As New Date(2021, 7, 1)
        Dim mda As New CDSMonitorDataArray("key")

        Assert.True(mda.MergeDataArrays(Series(start, 3, Function(i) 50D)))
        Assert.Equal(start, mda.StartTime)
        Assert.Equal(3, mda.DataCount)
    End Sub

    <Fact>
    Public Sub MergingAnInputHalfAnIntervalOffIsRefused()
        Dim start As New Date(2021, 7, 1)
        Dim mda = Series(start, 3, Function(i) 50D)

        Assert.False(mda.MergeDataArrays(Series(start.AddMinutes(30), 1, Function(i) 80D)))
        Assert.Equal(50D, CDec(mda.RetrieveByIndex(0).Value))
    End Sub

End Class
