Imports System.IO
Imports Lantarel.Breeze.XmlQACert

''' <summary>
''' Each instance writes its own GUID-named temp file, and Dispose deletes it if the test created
''' it.
''' </summary>
Public Class QACertWrapperTests
    Implements IDisposable

    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), "qacert-" & Guid.NewGuid().ToString("N") & ".xml")

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(mFile) Then File.Delete(mFile)
    End Sub

    ''' <summary>
    ''' Writes through one wrapper and reads through a fresh one, so the returned data comes from
    ''' the file alone; mFile keeps the text for inspection.
    ''' </summary>
    Private Function WriteAndReadBack(ByVal data As QualityAssuranceAndCert) As QualityAssuranceAndCert
        Assert.True(New QACertWrapper(data).WriteToFile(mFile))
        Dim reader As New QACertWrapper()
        Assert.True(reader.ReadFromFile(mFile))
        Return reader.RawQACert
    End Function

    ''' <summary>
    ''' Run n starts at hour 8 + n and lasts 21 minutes, so run 1 starts at 09:00 and run 3 ends at
    ''' 11:21, matching the summary's begin and end. Every run reports a load of 250 and is marked
    ''' used.
    ''' </summary>
    Private Shared Function NewRun(ByVal number As Integer, ByVal cem As Decimal, ByVal reference As Decimal) As RATARunData
        Return New RATARunData With {.RunNumber = number, .BeginDateTime_ = New Date(2024, 5, 7, 8 + number, 0, 0),
                                     .EndDateTime_ = New Date(2024, 5, 7, 8 + number, 21, 0), .CemValue_ = cem,
                                     .RATAReferenceValue_ = reference, .GrossUnitLoad_ = 250D, .RunStatusCode = RunStatusCodeType.RUNUSED}
    End Function

    ' A NOx RATA at one load level with three runs; the summary numbers are the test's own.
    Private Shared Function NewRATATest() As TestSummaryData
        ' USPID "CS001" is written as StackPipeID. The statistics below carry more decimal places
        ' than the file keeps, which the rounding test relies on.
        Dim tsd As New TestSummaryData With {.USPID = "CS001", .TestTypeCode = TestTypeCodeType.RATA, .MonitoringSystemID = "N01",
                                             .TestNumber = "RATA-24-1", .TestReasonCode = TestReasonCodeType.QA,
                                             .TestResultCode = TestSummaryTestResultCodeType.PASSED, .GracePeriodIndicator = IndicatorType.Item0,
                                             .BeginDateTime_ = New Date(2024, 5, 7, 9, 0, 0), .EndDateTime_ = New Date(2024, 5, 7, 11, 21, 0)}
        Dim rsd As New RATASummaryData With {.OperatingLevelCode = OperatingLevelCodeType.N, .ReferenceMethodCode = RefMethodCodeType.Item7E,
                                             .AverageGrossUnitLoad_ = 250D, .MeanCEMValue_ = 0.1453333D, .MeanRATAReferenceValue_ = 0.1486667D,
                                             .MeanDifference_ = 0.0033333D, .StandardDeviationDifference_ = 0.0015275D,
                                             .ConfidenceCoefficient_ = 0.0037948D, .TValue_ = 4.303D, .RelativeAccuracy_ = 4.7946D,
                                             .BiasAdjustmentFactor_ = 1.02294D, .APSIndicator = IndicatorType.Item0}
        ' The runs' CEM and reference values differ by 0.004, 0.001 and 0.005; their mean,
        ' 0.0033333, is the MeanDifference_ given above.
        rsd.RATARunData.Add(NewRun(1, 0.145D, 0.149D))
        rsd.RATARunData.Add(NewRun(2, 0.147D, 0.148D))
        rsd.RATARunData.Add(NewRun(3, 0.144D, 0.149D))
        Dim rata As New RATAData With {.NumberOfLoadLevels_ = 1D, .RelativeAccuracy_ = 4.7946D, .RATAFrequencyCode = RATAFrequencyCodeType.Item4QTRS,
                                       .OverallBiasAdjustmentFactor_ = 1.02294D}
        rata.RATASummaryData.Add(rsd)
        tsd.Items.Add(rata)
        Return tsd
    End Function

    Private Shared Function NewLinearityTest() As TestSummaryData
        Dim tsd As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.LINE, .ComponentID = "A01",
                                             .SpanScaleCode = SpanScaleCodeType.H, .TestNumber = "LIN-24-2",
                                             .TestReasonCode = TestReasonCodeType.QA, .TestResultCode = TestSummaryTestResultCodeType.PASSED,
                                             .GracePeriodIndicator = IndicatorType.Item0}
        Dim levels() As GasLevelCodeType = {GasLevelCodeType.LOW, GasLevelCodeType.MID, GasLevelCodeType.HIGH}
        For i As Integer = 0 To 2
            ' Level i+1 uses a reference of 50 × (i+1) and a measured value of 50.04 × (i+1), so
            ' MID (i = 1) gives 100 and 100.08. The injections fall five minutes apart from 10:00.
            Dim ref As Decimal = 50D * (i + 1), meas As Decimal = 50.04D * (i + 1)
            Dim lsd As New LinearitySummaryData With {.GasLevelCode = levels(i), .MeanMeasuredValue_ = meas, .MeanReferenceValue_ = ref,
                                                      .PercentError_ = 0.08D, .APSIndicator = IndicatorType.Item0}
            lsd.LinearityInjectionData.Add(New LinearityInjectionData With {.InjectionDateTime_ = New Date(2024, 5, 8, 10, i * 5, 0),
                                                                             .MeasuredValue_ = meas, .ReferenceValue_ = ref})
            ' Each level is added through AddLinearityGasSummary_ and fetched back by gas level
            ' with GetLinearityGasSummary_.
            tsd.AddLinearityGasSummary_(lsd)
        Next
        Return tsd
    End Function

    <Fact>
    Public Sub RoundTripsRATAAndLinearityTestSummaries()
        Dim data As New QualityAssuranceAndCert With {.ORISCode = "1234", .Version_ = QualityAssuranceAndCert.QASchemaVersionType_.V13}
        data.TestSummaryData.Add(NewRATATest())
        data.TestSummaryData.Add(NewLinearityTest())

        Dim back As QualityAssuranceAndCert = WriteAndReadBack(data)

        Dim text As String = File.ReadAllText(mFile)
        ' The element chosen for USPID follows the ID, CS001 as StackPipeID and 1 as UnitID, and
        ' USPIDElementName reports that choice after reading.
        Assert.Contains("<StackPipeID>CS001</StackPipeID>", text)
        Assert.Contains("<UnitID>1</UnitID>", text)
        ' The enum members Item7E and Item4QTRS are written as 7E and 4QTRS.
        Assert.Contains("<ReferenceMethodCode>7E</ReferenceMethodCode>", text)
        Assert.Contains("<RATAFrequencyCode>4QTRS</RATAFrequencyCode>", text)

        Assert.Equal("1234", back.ORISCode)
        Assert.Equal(QualityAssuranceAndCert.QASchemaVersionType_.V13, back.Version_)
        Assert.Equal(2, back.TestSummaryData.Count)
        For Each tsd As TestSummaryData In back.TestSummaryData
            ' Every summary read back must pass the enum consistency check; the test number is
            ' passed in as well.
            Assert.True(tsd.AreEnumValuesOK_(tsd.TestNumber))
        Next

        Dim rataTest As TestSummaryData = back.TestSummaryData(0)
        Assert.Equal(USPIDChoiceType.StackPipeID, rataTest.USPIDElementName)
        Assert.Equal(New Date(2024, 5, 7, 11, 21, 0), rataTest.EndDateTime_.Value)
        Dim rata As RATAData = Assert.IsType(Of RATAData)(Assert.Single(rataTest.Items))
        Assert.Equal(RATAFrequencyCodeType.Item4QTRS, rata.RATAFrequencyCode)
        Dim rsd As RATASummaryData = Assert.Single(rata.RATASummaryData)
        Assert.Equal(RefMethodCodeType.Item7E, rsd.ReferenceMethodCode)
        Assert.Equal(3, rsd.RATARunData.Count)
        ' The second run starts at 10:00, from hour 8 + 2.
        Assert.Equal(New Date(2024, 5, 7, 10, 0, 0), rsd.RATARunData(1).BeginDateTime_.Value)
        Assert.Equal(0.148D, rsd.RATARunData(1).RATAReferenceValue_.Value)

        Dim linTest As TestSummaryData = back.TestSummaryData(1)
        Assert.Equal(USPIDChoiceType.UnitID, linTest.USPIDElementName)
        Assert.Equal(SpanScaleCodeType.H, linTest.SpanScaleCode)
        Dim mid As LinearitySummaryData = linTest.GetLinearityGasSummary_(GasLevelCodeType.MID)
        Assert.Equal(100.08D, mid.MeanMeasuredValue_.Value)
        Assert.Equal(100D, mid.MeanReferenceValue_.Value)
        Assert.Equal(100.08D, Assert.Single(mid.LinearityInjectionData).MeasuredValue_.Value)
    End Sub

    ' The summary keeps the reported numbers at the schema's places: the run differences come
    ' from the run values, and the statistics round on the way into the file.
    <Fact>
    Public Sub RATASummaryRoundsTheGivenNumbersAndRunsGiveTheirDifferences()
        Dim data As New QualityAssuranceAndCert With {.ORISCode = "1234"}
        data.TestSummaryData.Add(NewRATATest())
        Dim rsd As RATASummaryData = DirectCast(WriteAndReadBack(data).TestSummaryData(0).Items(0), RATAData).RATASummaryData(0)

        ' The differences are computed from each run's values rather than supplied: 0.149−0.145,
        ' 0.148−0.147 and 0.149−0.144.
        Assert.Equal(New Decimal() {0.004D, 0.001D, 0.005D}, rsd.RATARunData.Select(Function(r) r.Difference_.Value).ToArray())
        ' The statistics are rounded on write: 0.1453333 to 0.145, 0.0015275 to 0.002 and
        ' 0.0037948 to 0.004 at three places; 4.7946 to 4.79 at two places; 1.02294 to 1.023 at
        ' three places.
        Assert.Equal(0.145D, rsd.MeanCEMValue_.Value)
        Assert.Equal(0.149D, rsd.MeanRATAReferenceValue_.Value)
        Assert.Equal(0.003D, rsd.MeanDifference_.Value)
        Assert.Equal(0.002D, rsd.StandardDeviationDifference_.Value)
        Assert.Equal(0.004D, rsd.ConfidenceCoefficient_.Value)
        Assert.Equal(4.303D, rsd.TValue_.Value)
        Assert.Equal(4.79D, rsd.RelativeAccuracy_.Value)
        Assert.Equal(1.023D, rsd.BiasAdjustmentFactor_.Value)
        Assert.Equal(250D, rsd.AverageGrossUnitLoad_.Value)

        ' A value outside the schema's range is refused and the stored text stays.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() rsd.RelativeAccuracy_ = 1000D)
        ' After the refused setter, the string property RelativeAccuracy still holds the rounded
        ' 4.79.
        Assert.Equal("4.79", rsd.RelativeAccuracy)
    End Sub
    ''' <summary>
    ''' Builds one Appendix E load level from a given heat input and NOx rate, with an F-factor of
    ''' 9190 and a single oil run whose volume of 12.5 the culture test also checks.
    ''' </summary>
    Private Shared Function NewAppELevel(ByVal level As Integer, ByVal heatInput As Decimal, ByVal noxRate As Decimal) As AppECorrelationTestSummaryData
        Dim lvl As New AppECorrelationTestSummaryData With {.OperatingLevelForRun_ = level, .AverageHourlyHeatInputRate_ = heatInput,
                                                            .MeanReferenceValue_ = noxRate, .FFactor_ = 9190D}
        Dim run As New AppECorrelationTestRunData With {.AppendixEHeatInputFromOilData = New AppendixEHeatInputFromOilData With {
            .MonitoringSystemID = "F01", .OilVolume_ = 12.5D, .OilVolumeUnitsOfMeasureCode = VolumeUnitsOfMeasureCodeType.GAL,
            .OilDensityUnitsOfMeasureCode = DensityUnitsOfMeasureCodeType.Not_Used, .OilGCVUnitsOfMeasureCode = GCVUnitsOfMeasureCodeType.BTUGAL}}
        lvl.AppECorrelationTestRunData.Add(run)
        Return lvl
    End Function

    ' The Appendix E curve is read back from the file and interpolated between its test points.
    <Fact>
    Public Sub AppendixECurveInterpolatesNOxRateBetweenTestPoints()
        Dim tsd As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.APPE, .TestNumber = "AE-1",
                                             .TestReasonCode = TestReasonCodeType.INITIAL, .BeginDateTime_ = New Date(2024, 2, 1, 8, 0, 0)}
        ' The levels are added out of heat-input order (300, 100, 200), and level 3 is still first
        ' after reading, so the file keeps insertion order and the curve must order its points
        ' itself.
        tsd.Items.Add(NewAppELevel(3, 300D, 0.15D))
        tsd.Items.Add(NewAppELevel(1, 100D, 0.1D))
        tsd.Items.Add(NewAppELevel(2, 200D, 0.2D))
        Dim data As New QualityAssuranceAndCert With {.ORISCode = "1234"}
        data.TestSummaryData.Add(tsd)
        Dim back As TestSummaryData = WriteAndReadBack(data).TestSummaryData(0)

        Assert.True(back.AreEnumValuesOK_())
        Dim lvl As AppECorrelationTestSummaryData = Assert.IsType(Of AppECorrelationTestSummaryData)(back.Items(0))
        Assert.Equal(3, lvl.OperatingLevelForRun_.Value)
        Assert.Equal("F01", Assert.Single(lvl.AppECorrelationTestRunData).AppendixEHeatInputFromOilData.MonitoringSystemID)

        Dim curve As TestSummaryData.AECurveFunctions = back.LoadAECurveFunctions()
        Dim rate As Decimal?, segment As Decimal?
        ' 250 lies between the points at 200 and 300: 0.2 + (250−200)/(300−200) × (0.15−0.2) =
        ' 0.175, with segment 3 reported.
        Assert.True(curve.GetNOxRate(250D, rate, segment))
        Assert.Equal(0.175D, rate.Value)
        Assert.Equal(3D, segment.Value)
        ' Below the lowest point, at 100, the rate is that point's own 0.1.
        Assert.True(curve.GetNOxRate(50D, rate, segment))
        Assert.Equal(0.1D, rate.Value)
        ' HighestNOxRate is the largest rate, 0.2 at a heat input of 200, not the rate at the top
        ' heat input of 300.
        Assert.Equal(0.2D, curve.HighestNOxRate)
        ' Above the highest heat input of 300 there is no rate, so the call returns False.
        Assert.False(curve.GetNOxRate(301D, rate, segment))
        ' A linearity test has no Appendix E levels, so no curve is built.
        Assert.Null(NewLinearityTest().LoadAECurveFunctions())
    End Sub

    ' RATA codes are checked against each other: a flow method needs a CO2/O2 method, others may not have one.
    <Fact>
    Public Sub RATASummaryChecksReferenceMethodAgainstCO2OrO2Method()
        Dim rsd As RATASummaryData = DirectCast(NewRATATest().Items(0), RATAData).RATASummaryData(0)
        ' The pairing as built, 7E with no CO2/O2 method, passes.
        Assert.True(rsd.AreEnumValuesOK_())
        rsd.CO2OrO2ReferenceMethodCode = CO2OrO2ReferenceMethodType.Item3A
        ' Giving 7E a CO2/O2 method of 3A fails.
        Assert.False(rsd.AreEnumValuesOK_())
        rsd.ReferenceMethodCode = RefMethodCodeType.M2H
        ' M2H with 3A passes.
        Assert.True(rsd.AreEnumValuesOK_())
        rsd.CO2OrO2ReferenceMethodCode = CO2OrO2ReferenceMethodType.NA
        ' NA does not satisfy M2H's need for a CO2/O2 method.
        Assert.False(rsd.AreEnumValuesOK_())
        rsd.ReferenceMethodCode = RefMethodCodeType.Blank
        ' A Blank reference method fails too, here alongside NA.
        Assert.False(rsd.AreEnumValuesOK_())
    End Sub

    <Fact>
    Public Sub ReadFromFileRefusesAMissingFileAndAnotherDocument()
        Dim reader As New QACertWrapper()
        ' No file exists yet; the next read meets a monitoring plan root and is refused, leaving
        ' no data.
        Assert.False(reader.ReadFromFile(mFile))
        File.WriteAllText(mFile, "<?xml version=""1.0""?><MonitoringPlan><ORISCode>1</ORISCode></MonitoringPlan>")
        Assert.False(reader.ReadFromFile(mFile))
        Assert.Null(reader.RawQACert)
    End Sub

    ' The readings are written and read as point-decimal text, whatever the machine's culture.
    <Fact>
    Public Sub DecimalReadingsKeepThePointUnderACommaCulture()
        ' An APPE test and a fuel-flow-to-load baseline put decimal fields from two different
        ' record types under the same culture.
        Dim tsd As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.APPE, .TestNumber = "AE-1",
                                             .TestReasonCode = TestReasonCodeType.INITIAL, .BeginDateTime_ = New Date(2024, 2, 1, 8, 0, 0)}
        tsd.Items.Add(NewAppELevel(1, 100D, 0.1D))
        Dim baseline As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.FuelFlowtoLoadBaseline, .TestNumber = "FFLB-1",
                                                  .TestReasonCode = TestReasonCodeType.QA, .EndDateTime_ = New Date(2024, 3, 1, 8, 0, 0)}
        baseline.Items.Add(New FuelFlowToLoadBaselineData With {.AverageFuelFlowRate_ = 2345.7D})
        Dim data As New QualityAssuranceAndCert With {.ORISCode = "1234"}
        data.TestSummaryData.Add(tsd)
        data.TestSummaryData.Add(baseline)
        ' Saved here and restored in Finally, so the comma culture cannot leak into other tests
        ' even when an assertion throws.
        Dim saved As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim back As QualityAssuranceAndCert = WriteAndReadBack(data)

            Dim text As String = File.ReadAllText(mFile)
            ' Formatting with the thread culture would give 12,5 and 2345,7 here.
            Assert.Contains("<OilVolume>12.5</OilVolume>", text)
            Assert.Contains("<AverageFuelFlowRate>2345.7</AverageFuelFlowRate>", text)
            Dim lvl As AppECorrelationTestSummaryData = DirectCast(back.TestSummaryData(0).Items(0), AppECorrelationTestSummaryData)
            Assert.Equal(12.5D, lvl.AppECorrelationTestRunData(0).AppendixEHeatInputFromOilData.OilVolume_.Value)
            Assert.Equal(2345.7D, DirectCast(back.TestSummaryData(1).Items(0), FuelFlowToLoadBaselineData).AverageFuelFlowRate_.Value)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    ' A run time needs its date; an hour and minute alone give no time.
    <Fact>
    Public Sub RunTimesWithoutTheirDateAreReadAsNothing()
        Dim data As New QualityAssuranceAndCert With {.ORISCode = "1234"}
        data.TestSummaryData.Add(NewRATATest())
        Dim run As RATARunData = DirectCast(data.TestSummaryData(0).Items(0), RATAData).RATASummaryData(0).RATARunData(0)
        ' Clearing the dates leaves each run's hours and minutes in place.
        run.BeginDate = Nothing
        run.EndDate = Nothing

        Dim back As RATARunData = DirectCast(WriteAndReadBack(data).TestSummaryData(0).Items(0), RATAData).RATASummaryData(0).RATARunData(0)

        ' Run 1 keeps its hour of 9 (8 + 1) in the file, but without a date no begin or end time
        ' is formed.
        Assert.Equal("9", back.BeginHour)
        Assert.Null(back.BeginDateTime_)
        Assert.Null(back.EndDateTime_)
    End Sub
End Class
