Imports DIWrapper = Lantarel.Common.CedarAxBridge.DIWrapper
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlQACert
Imports IndicatorType = Lantarel.Breeze.XmlQACert.IndicatorType

''' <summary>
''' The data import jobs against the host stand-in, as the emissions and hourly data programs run
''' them. One collection, since the host folder is named by an environment variable.
''' </summary>
<Collection("Host")>
Public Class DataImportTests
    Implements IDisposable

    Private Const cSO2 As Integer = 130120001    ' CeDAR unit 1, group 301
    Private ReadOnly mPlant As New PlantFixture()
    Private ReadOnly mQuarter As New Date(2020, 1, 1)
    Private ReadOnly mQuarterEnd As Date = CalendarRoutines.GetLastDateTimeInQuarter(New Date(2020, 1, 1))

    Public Sub Dispose() Implements IDisposable.Dispose
        mPlant.Dispose()
    End Sub

    ''' <summary>
    ''' Hourly op time 1 for the quarter of unit 1, as the import reads it before the cals.
    ''' </summary>
    Private Function OpTimes() As DPADictionary
        Dim key As String = HourlyParameterFunctions.AssembleItemName(1234, "1", BreezeHourlyParameterEnum.Unit_Time)
        Dim opTime As New DPANumeric(Of TermiteDecimal)("op", mQuarter, key)
        opTime.SetAllValues(New TermiteDecimal(1D))
        Dim raw As New DPADictionary
        raw.Add(key, opTime)
        Return raw
    End Function

    <Fact>
    Public Sub HourlyConfigurationFromTheHostIsCheckedAgainstThePlan()
        mPlant.WriteTable("breezeecmps",
            Row("ID=1", "ItemName=001234.1.UNIT.TIME", "DataSource=1-405-2-00-01"),
            Row("ID=2", "ItemName=001234.1.UNIT.LOAD", "DataSource=1-406-2-00-01"),
            Row("ID=3", "ItemName=001234.1.NOXRATE.MID", "DataSource=NOX1"),
            Row("ID=4", "ItemName=009999.1.UNIT.TIME", "DataSource=1-405-2-00-01"),
            Row("ID=5", "ItemName=001234.1.GAS.TIME", "DataSource=1-405-2-00-02"))
        Dim records As BreezeHourlyConfigDictionary
        Using di As DIWrapper = mPlant.OpenDI()
            records = BreezeHourlyConfigLoader.LoadRecords(di, 1234, New List(Of String) From {"1", "CS001"})
        End Using

        ' Another plant's record is skipped; a gas record without its fuel type is refused.
        Assert.Equal({"001234.1.NOXRATE.MID", "001234.1.UNIT.LOAD", "001234.1.UNIT.TIME"}, records.Keys.ToArray())
        Assert.True(mPlant.HasMessage("BDI-0011", "001234.1.GAS.TIME"))
        Dim opTime As BreezeHourlyConfigRecord = records.Item(1234, "1", BreezeHourlyParameterEnum.Unit_Time)
        Assert.True(opTime.IsUSPOpTime AndAlso opTime.CanLoadDPAForQuarter)
        Assert.Equal(140520001, opTime.DataSourcePID)

        ' The stack has no UNIT.TIME: a fault. NOx rate is not in the plan: that record is dropped.
        Assert.False(BreezeHourlyConfigLoader.CheckRecords(records, mPlant.Plan, mQuarter, mQuarterEnd, False))
        Assert.True(mPlant.HasMessage("BDI-0188", "USP ID=CS001"))
        Assert.False(mPlant.HasMessage("BDI-0188", "USP ID=1"))
        Assert.True(mPlant.HasMessage("BDI-0055", "001234.1.NOXRATE.MID"))
        Assert.False(records.ItemExists("001234.1.NOXRATE.MID"))
        Assert.True(records.ItemExists("001234.1.UNIT.TIME"))

        ' UNIT.LOAD reads a PID the DAHS does not have: reported and dropped.
        mPlant.WriteTable("params", Row("PID=140520001", "Name=Op time"))
        Using di As DIWrapper = mPlant.OpenDI()
            Assert.False(BreezeHourlyConfigLoader.CheckRecordsAgainstCedarConfig(records, mPlant.Plan, di, mQuarter, mQuarterEnd))
        End Using
        Assert.True(mPlant.HasMessage("BDI-0598", "001234.1.UNIT.LOAD"))
        Assert.Equal({"001234.1.UNIT.TIME"}, records.Keys.ToArray())
    End Sub

    <Fact>
    Public Sub HourlyDataIsReadWithItsOverridePeriods()
        Dim records As New BreezeHourlyConfigDictionary
        Dim opTime As New BreezeHourlyConfigRecord("001234.1.UNIT.TIME", "1-405-2-00-01")
        records.Add(opTime.ItemName, opTime)
        Dim period As New Lantarel.Breeze.General.BreezeConfigFacilityUnitDataImportOverridePeriod With {
            .BreezeHourlyConfigItemName = "001234.1.unit.time", .FirstDateHour = mQuarter.AddHours(1), .LastDateHour = mQuarter.AddHours(2), .OverrideValue = "0.5"}
        Dim stray As New Lantarel.Breeze.General.BreezeConfigFacilityUnitDataImportOverridePeriod With {
            .BreezeHourlyConfigItemName = "001234.1.UNIT.LOAD", .FirstDateHour = mQuarter, .LastDateHour = mQuarter, .OverrideValue = "1"}
        ' A period naming a record that does not exist is reported; the others still attach.
        Assert.False(BreezeHourlyConfigLoader.LoadDataImportOverridePeriods(records, {period, stray}, mQuarter, mQuarterEnd))
        Assert.True(mPlant.Messages.Any(Function(m) m.SourceLocation = "BDI-0505" AndAlso m.BasicText.Contains("001234.1.UNIT.LOAD")))

        Dim dpa As IDPANumeric
        Using di As DIWrapper = mPlant.OpenDI()
            For hour As Integer = 0 To 3
                di.Param_WriteVMC_Real(140520001, mQuarter.AddHours(hour), 0.6 + hour / 10, MCFunctions.MCEnum.MC_Normal)
            Next
            dpa = DirectCast(opTime.GetDPAForQuarter(mPlant.Plan, mQuarter, di, False, True), IDPANumeric)
        End Using
        Assert.Equal("001234.1.UNIT.TIME", dpa.Key)
        ' Op times come rounded to the quarter hour; the override sets hours 1 and 2.
        Assert.Equal({0.5D, 0.5D, 0.5D, 1D}, Enumerable.Range(0, 4).Select(Function(i) dpa.GetValue_Decimal(i).Value).ToArray())
        Assert.False(dpa.GetValue_Decimal(4).HasValue)
    End Sub

    <Fact>
    Public Sub AQuartersDailyCalibrationsAreReadAndMarkTheirHour()
        mPlant.WriteTable("params", Row("PID=" & cSO2, "Name=SO2 Cal", "Lists=75Cal"))
        mPlant.WriteTable("dailyqa", DailyCal(1, New Date(2020, 2, 10, 8, 0, 0), cSO2, "A01", "HIGH", "500", {"0", "2"}, {"400", "405"}, Nothing))
        Dim config As New BreezeHourlyConfigDictionary
        Dim calStatus As New BreezeHourlyConfigRecord("001234.1.SO2PPM.QACALSTATUSHIGHRANGE", "FROMCALDATA")
        config.Add(calStatus.ItemName, calStatus)
        Dim raw As DPADictionary = OpTimes()
        Dim cals As New List(Of DailyTestSummaryData)

        Using di As DIWrapper = mPlant.OpenDI()
            Assert.True(CalData.GetCalsForQuarterC5(cals, mPlant.Plan, di, config, New Date(2020, 2, 1), raw))
        End Using

        Dim cal As DailyTestSummaryData = Assert.Single(cals)
        Assert.Equal("A01", cal.CID_)
        Assert.Equal(New Date(2020, 2, 10, 8, 12, 0), cal.DateHourMinute_)
        Assert.Equal(TestResultCodeType.PASSED, cal.TestResultCode)
        Assert.Equal(2D, cal.DailyCalibrationData_.ZeroMeasuredValue_.Value)
        Assert.Equal(405D, cal.DailyCalibrationData_.UpscaleMeasuredValue_.Value)

        ' The cal (zero injection to upscale injection) marks its hour, and the
        ' hours-since-online-cal counter restarts there.
        Assert.True(CalData.GetHourlyCalStatusDataForQuarter(mPlant.Plan, config, mQuarter, cals, raw))
        Dim status As IDPA = raw.ItemOrNothing(calStatus.ItemName)
        Dim hour As New Date(2020, 2, 10, 8, 0, 0)
        Dim parsed As CalData.HourlyCalStatusInfo = CalData.ParseCalStatusString(CStr(status.GetValue(hour)))
        Dim one As CalData.OneCalResult = Assert.Single(parsed.CalsInHour)
        Assert.Equal(New TimeSpan(8, 5, 0), one.CalStartTime.TimeOfDay)
        Assert.Equal(New TimeSpan(8, 12, 0), one.CalEndTime.TimeOfDay)
        Assert.False(one.Failed OrElse one.IsOffline)
        Dim sinceCal As IDPANumeric = DirectCast(raw.ItemOrNothing("001234.1.SO2PPM.QAHRSSINCEONLINECALHIGHRANGE"), IDPANumeric)
        Assert.Equal(1D, sinceCal.GetValue_Decimal(hour).Value)
        Assert.Equal(2D, sinceCal.GetValue_Decimal(hour.AddHours(1)).Value)
    End Sub

    <Fact>
    Public Sub ALinearityTestIsReadWithItsSummaryComputed()
        mPlant.WriteTable("params", Row("PID=" & cSO2, "Name=SO2 Lin", "Lists=75Linearity"))
        mPlant.WriteTable("cgalin", LinearityRow(cSO2))

        Dim tests As List(Of TestSummaryData)
        Using di As DIWrapper = mPlant.OpenDI()
            tests = LinearityData.GetLinearitiesForQuarter(mPlant.Plan, di, New Date(2020, 2, 1))
        End Using

        Dim test As TestSummaryData = Assert.Single(tests)
        Assert.Equal("1", test.USPID)
        Assert.Equal("A01", test.ComponentID)
        ' The low level misses the 5% error limit (6.0%) but is within 5 ppm of its reference.
        Assert.Equal(TestSummaryTestResultCodeType.PASSAPS, test.TestResultCode)
        Assert.Equal(New Date(2020, 2, 15, 10, 10, 0), test.BeginDateTime_.Value)
        Assert.Equal(New Date(2020, 2, 15, 10, 50, 0), test.EndDateTime_.Value)
        Dim low As LinearitySummaryData = test.GetLinearityGasSummary_(GasLevelCodeType.CAL_L)
        Assert.Equal(53D, low.MeanMeasuredValue_.Value)
        Assert.Equal(IndicatorType.Y, low.APSIndicator)
        Assert.Equal("3", low.PercentError)
        Dim mid As LinearitySummaryData = test.GetLinearityGasSummary_(GasLevelCodeType.CAL_M)
        Assert.Equal(IndicatorType.N, mid.APSIndicator)
        Assert.Equal(0.8D, mid.PercentError_.Value)

        ' A test without its high level is still read, with the summaries of the levels it has.
        mPlant.WriteTable("cgalin", LinearityRow(cSO2, 2))
        Using di As DIWrapper = mPlant.OpenDI()
            test = Assert.Single(LinearityData.GetLinearitiesForQuarter(mPlant.Plan, di, New Date(2020, 2, 1)))
        End Using
        Assert.Equal(53D, test.GetLinearityGasSummary_(GasLevelCodeType.CAL_L).MeanMeasuredValue_.Value)
        Assert.Null(test.GetLinearityGasSummary_(GasLevelCodeType.CAL_H))
    End Sub

    <Fact>
    Public Sub ACalInAnHourWithoutOpTimeKeepsItsOnlineFlag()
        mPlant.WriteTable("params", Row("PID=" & cSO2, "Name=SO2 Cal", "Lists=75Cal"))
        mPlant.WriteTable("dailyqa", DailyCal(1, New Date(2020, 2, 10, 8, 0, 0), cSO2, "A01", "HIGH", "500", {"0", "2"}, {"400", "405"}, Nothing))
        Dim raw As DPADictionary = OpTimes()
        DirectCast(raw.Values.Single(), IDPANumeric).SetValue(New Date(2020, 2, 10, 8, 0, 0), TermiteDecimal.Null)
        Dim cals As New List(Of DailyTestSummaryData)

        Using di As DIWrapper = mPlant.OpenDI()
            Assert.True(CalData.GetCalsForQuarterC5(cals, mPlant.Plan, di, New BreezeHourlyConfigDictionary, New Date(2020, 2, 1), raw))
        End Using

        ' The plan reports no offline cals: an online cal flagged offline would be left out.
        Dim cal As DailyTestSummaryData = Assert.Single(cals)
        Assert.True(cal.DailyCalibrationData_.IsOnlineCal_)
    End Sub

    <Fact>
    Public Sub AStartupAfterAnOfflineCalHasNoGracePeriod()
        mPlant.Plan.ReportsOfflineCals_ = True
        Dim config As New BreezeHourlyConfigDictionary
        Dim calStatus As New BreezeHourlyConfigRecord("001234.1.SO2PPM.QACALSTATUSHIGHRANGE", "FROMCALDATA")
        config.Add(calStatus.ItemName, calStatus)
        Dim raw As DPADictionary = OpTimes()
        ' An online cal in hour 0, the unit off from hour 1 to 39 with an offline cal in hour 1.
        Dim opTime As IDPANumeric = DirectCast(raw.Values.Single(), IDPANumeric)
        For hour As Integer = 1 To 39
            opTime.SetValue(mQuarter.AddHours(hour), New TermiteDecimal(0D))
        Next
        Dim status As New DPA(Of String)("test", mQuarter, calStatus.ItemName)
        status.SetValue(mQuarter, "00:05-00:12")
        status.SetValue(mQuarter.AddHours(1), "(01:05-01:12)")
        raw.Add(status.Key, status)

        Assert.True(CalData.GetHourlyCalStatusDataForQuarter(mPlant.Plan, config, mQuarter, Nothing, raw))

        ' The online cal has expired at the startup in hour 40, and the most recent cal was offline.
        Assert.Equal("OOC-expired-noSGP", status.GetValue(mQuarter.AddHours(40)))
    End Sub

    <Fact>
    Public Sub RecordsTheChecksIgnoreFailNoCheckAndABadTTTTStartIsDropped()
        Dim records As New BreezeHourlyConfigDictionary
        For Each rec In {New BreezeHourlyConfigRecord("001234.CS001.FLOW.MDPSTART", "2019-01-01"),
                         New BreezeHourlyConfigRecord("001234.CS001.SO2PPM.SUBSTITUTION", "FROMMONPLAN"),
                         New BreezeHourlyConfigRecord("001234.1.UNIT.TTTTLIMIT", "CTOUT"),
                         New BreezeHourlyConfigRecord("001234.1.UNIT.TTTTSTART", "2020-01-15")}
            records.Add(rec.ItemName, rec)
        Next
        BreezeHourlyConfigLoader.CheckRecords(records, mPlant.Plan, mQuarter, mQuarterEnd, False)

        ' The plan's stack monitors neither flow nor SO2.
        Assert.True(mPlant.HasMessage("BDI-0096", "001234.CS001.FLOW.MDPSTART"))
        Assert.False(mPlant.HasMessage("BDI-0097", "Unit/stack ID=CS001"))
        Assert.True(mPlant.HasMessage("BDI-0511", "001234.CS001.SO2PPM.SUBSTITUTION"))
        Assert.False(mPlant.HasMessage("BDI-0086", "Unit/stack ID=CS001"))
        ' A Subpart TTTT start that is not the first of a month leaves the unit without TTTT records.
        Assert.True(mPlant.HasMessage("BDI-0543", "001234.1.UNIT.TTTTSTART"))
        Assert.Empty(records)
    End Sub

End Class
