Imports System.IO
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Breeze.XmlQACert
Imports IndicatorType = Lantarel.Breeze.XmlQACert.IndicatorType
Imports MonitoringPlan = Lantarel.Breeze.XmlMonPlan.MonitoringPlan
Imports ReportedHourlyData = Lantarel.Breeze.EmissionsMain.ReportedHourlyData
Imports ReportedHourlyDataParameterEnum = Lantarel.Breeze.EmissionsMain.ReportedHourlyDataParameterEnum

Public Class QACertMainTests
    Implements IDisposable

    Private ReadOnly mPlant As New QAPlantFixture()

    Public Sub Dispose() Implements IDisposable.Dispose
        mPlant.Dispose()
    End Sub

    ''' <summary>
    ''' A NOx or SO2 linearity on the 500 ppm span, injected on 8 May: LOW 125 ppm read as 126, MID
    ''' 275 read as the given value, HIGH 450 read as 451, three times each. The summary holds the
    ''' means and errors of those readings, as the QA editor fills them.
    ''' </summary>
    Private Shared Function Linearity(ByVal number As String, ByVal cid As String, ByVal gas As String, ByVal midRead As Decimal,
                                      ByVal midError As Decimal, ByVal result As TestSummaryTestResultCodeType) As TestSummaryData
        Dim tsd As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.LINE, .ComponentID = cid, .SpanScaleCode = SpanScaleCodeType.H,
                                             .TestNumber = number, .TestReasonCode = TestReasonCodeType.QA, .TestResultCode = result,
                                             .GracePeriodIndicator = IndicatorType.Item0}
        Dim levels() As GasLevelCodeType = {GasLevelCodeType.LOW, GasLevelCodeType.MID, GasLevelCodeType.HIGH}
        Dim refs() As Decimal = {125D, 275D, 450D}, reads() As Decimal = {126D, midRead, 451D}, errs() As Decimal = {0.8D, midError, 0.2D}
        Dim first As New Date(2024, 5, 8, 10, 0, 0)
        For i As Integer = 0 To 2
            Dim lsd As New LinearitySummaryData With {.GasLevelCode = levels(i), .MeanMeasuredValue_ = reads(i), .MeanReferenceValue_ = refs(i),
                                                      .PercentError_ = errs(i), .APSIndicator = IndicatorType.Item0}
            For j As Integer = 0 To 2
                lsd.LinearityInjectionData.Add(New LinearityInjectionData With {.InjectionDateTime_ = first.AddMinutes(15 * (3 * j + i)),
                                                                                 .MeasuredValue_ = reads(i), .ReferenceValue_ = refs(i)})
            Next
            tsd.AddLinearityGasSummary_(lsd)
            tsd.ProtocolGasData.Add(New ProtocolGasData With {.GasLevelCode = levels(i), .GasTypeCode = gas, .VendorIdentifier = "V1",
                                                              .CylinderIdentifier = "CC" & i, .ExpirationDate_ = New Date(2026, 12, 31)})
        Next
        tsd.BeginDateTime_ = first
        tsd.EndDateTime_ = first.AddMinutes(15 * 8)
        Return tsd
    End Function

    ''' <summary>
    ''' A method 6C SO2 RATA of system 100 on 7 May: nine 21-minute runs at 150 MW against
    ''' reference values of 300 to 302 ppm (or from the given base up), each reading the given
    ''' amount low. Its summary, frequency, bias factor and result are worked out as the RATA
    ''' editor does.
    ''' </summary>
    Private Function RATA(ByVal number As String, ByVal cemBelowReference As Decimal, Optional ByVal baseReference As Decimal = 300D) As TestSummaryData
        Dim tsd As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.RATA, .MonitoringSystemID = "100",
                                             .TestNumber = number, .TestReasonCode = TestReasonCodeType.QA, .GracePeriodIndicator = IndicatorType.Item0}
        Dim rsd As New RATASummaryData With {.OperatingLevelCode = OperatingLevelCodeType.H, .ReferenceMethodCode = RefMethodCodeType.Item6C}
        For run As Integer = 1 To 9
            Dim start As Date = New Date(2024, 5, 7, 8, 0, 0).AddMinutes(30 * run)
            Dim reference As Decimal = baseReference + run Mod 3
            rsd.RATARunData.Add(New RATARunData With {.RunNumber = run, .BeginDateTime_ = start, .EndDateTime_ = start.AddMinutes(21),
                                                      .RATAReferenceValue_ = reference, .CemValue_ = reference - cemBelowReference - (run Mod 2),
                                                      .GrossUnitLoad_ = 150D, .RunStatusCode = RunStatusCodeType.RUNUSED})
        Next
        Dim rd As New RATAData()
        rd.RATASummaryData.Add(rsd)
        tsd.Items.Add(rd)
        For Each level As GasLevelCodeType In {GasLevelCodeType.LOW, GasLevelCodeType.MID, GasLevelCodeType.HIGH}
            tsd.ProtocolGasData.Add(New ProtocolGasData With {.GasLevelCode = level, .GasTypeCode = "SO2,BALN", .VendorIdentifier = "V1",
                                                              .CylinderIdentifier = "S" & level.ToString(), .ExpirationDate_ = New Date(2026, 12, 31)})
        Next
        tsd.AirEmissionTestingData.Add(New AirEmissionTestingData With {.QIFirstName = "Ann", .QILastName = "Lee", .AETBName = "Stack Testers",
                                       .AETBPhoneNumber = "555-0100", .AETBEmail = "qi@testers.example", .ExamDate = New Date(2023, 3, 1),
                                       .ProviderName = "QSTI Board", .ProviderEmail = "board@qsti.example"})

        Dim usp = mPlant.Plan.FindUnitStackPipe_("1")
        Dim msd = usp.FindMonSystem_("100")
        DataPrep_RATA.RecalculateRATASummaryData(msd, rsd)
        DataPrep_RATA.RecalculateRATAData(msd, usp.FindMonitorLoad_(New Date(2024, 5, 7, 12, 0, 0)), rd)
        DataPrep_RATA.RecalulateTestSummaryForRATA(tsd)
        Return tsd
    End Function

    ''' <summary>
    ''' A method 2F RATA of flow system 400 on 7 May, in a stack of 100 sq ft: nine 5-minute runs at
    ''' 150 MW (a single-load claim), each over three traverse points at 300 F (CO2 10%, O2 5%,
    ''' moisture 10%), the monitor reading the given flow (scfh) low. Worked out as the RATA editor
    ''' does.
    ''' </summary>
    Private Function FlowRATA(ByVal cemBelowReference As Decimal) As TestSummaryData
        mPlant.Plan.FindUnitStackPipe_("1").MonitoringSystemData.Add(New Lantarel.Breeze.XmlMonPlan.MonitoringSystemData With {.MonitoringSystemID = "400",
            .SystemTypeCode = Lantarel.Breeze.XmlMonPlan.SystemTypeCodeType.FLOW, .SystemDesignationCode = Lantarel.Breeze.XmlMonPlan.SystemDesignationCodeType.P,
            .FuelCode = Lantarel.Breeze.XmlMonPlan.SystemFuelCodeType.NFS, .BeginDate = "2019-01-01", .BeginHour = "0"})
        Dim tsd As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.RATA, .MonitoringSystemID = "400",
                                             .TestNumber = "FLOW-1", .TestReasonCode = TestReasonCodeType.QA, .GracePeriodIndicator = IndicatorType.Item0}
        tsd.TestQualificationData.Add(New TestQualificationData With {.TestClaimCode = TestClaimCodeType.SINGLELOAD, .BeginDate_ = New Date(2023, 4, 1),
                                      .EndDate_ = New Date(2024, 3, 31), .HighLoadPercentage_ = 90D, .MidLoadPercentage_ = 10D, .LowLoadPercentage_ = 0D})
        Dim rsd As New RATASummaryData With {.OperatingLevelCode = OperatingLevelCodeType.H, .ReferenceMethodCode = RefMethodCodeType.Item2F,
                                             .CO2OrO2ReferenceMethodCode = CO2OrO2ReferenceMethodType.Item3, .StackArea_ = 100D, .StackDiameter_ = 11.28D}
        For run As Integer = 1 To 9
            Dim start As Date = New Date(2024, 5, 7, 8, 0, 0).AddMinutes(30 * run)
            Dim flow As New FlowRATARunData With {.NumberOfTraversePoints_ = 3, .BarometricPressure_ = 29.92D, .StaticStackPressure_ = 0D,
                                                  .PercentCO2_ = 10D, .PercentO2_ = 5D, .PercentMoisture_ = 10D}
            For point As Integer = 1 To 3
                Dim rtd As New RATATraverseData With {.ProbeID = "PR1", .ProbeTypeCode = ProbeTypeCodeType.PRANDT1, .PressureMeasureCode = PressureMeasureCodeType.ELEC,
                                                      .MethodTraversePointID = "A-" & point, .VelocityCalibrationCoefficient_ = 0.84D, .LastProbeDate_ = New Date(2024, 1, 15),
                                                      .AvgVelDiffPressure_ = 0.01D + 0.001D * (point + run Mod 3), .TStackTemperature_ = 300D, .YawAngle_ = 0D, .PitchAngle_ = 0D}
                DataPrep_RATA.RecalculateRATATraverseData(flow, rtd)
                flow.RATATraverseData.Add(rtd)
            Next
            DataPrep_RATA.RecalculateFlowRATARunData(rsd, flow)
            rsd.RATARunData.Add(New RATARunData With {.RunNumber = run, .BeginDateTime_ = start, .EndDateTime_ = start.AddMinutes(5), .FlowRATARunData = flow,
                                                      .RATAReferenceValue_ = flow.AverageStackFlowRate_, .CemValue_ = flow.AverageStackFlowRate_ - cemBelowReference,
                                                      .GrossUnitLoad_ = 150D, .RunStatusCode = RunStatusCodeType.RUNUSED})
        Next
        Dim rd As New RATAData()
        rd.RATASummaryData.Add(rsd)
        tsd.Items.Add(rd)
        tsd.AirEmissionTestingData.Add(New AirEmissionTestingData With {.QIFirstName = "Ann", .QILastName = "Lee", .AETBName = "Stack Testers",
                                       .AETBPhoneNumber = "555-0100", .AETBEmail = "qi@testers.example", .ExamDate = New Date(2023, 3, 1),
                                       .ProviderName = "QSTI Board", .ProviderEmail = "board@qsti.example"})

        Dim usp = mPlant.Plan.FindUnitStackPipe_("1")
        Dim msd = usp.FindMonSystem_("400")
        DataPrep_RATA.RecalculateRATASummaryData(msd, rsd)
        DataPrep_RATA.RecalculateRATAData(msd, usp.FindMonitorLoad_(New Date(2024, 5, 7, 12, 0, 0)), rd)
        DataPrep_RATA.RecalulateTestSummaryForRATA(tsd)
        Return tsd
    End Function

    Private Function NewQACert(ByVal tests As List(Of TestSummaryData)) As Main
        Return New Main(1234, "1", QAPlantFixture.Quarter, Nothing, mPlant.Plan, mPlant.RawData, New DPADictionary, mPlant.History(), tests, Nothing, Nothing)
    End Function

    <Fact>
    Public Sub ChecksTheQuartersLinearitiesAndRATAsAndWritesTheQAFile()
        Dim tests As New List(Of TestSummaryData) From {
            Linearity("LIN-PASS", "A02", "NO,BALN", 276D, 0.4D, TestSummaryTestResultCodeType.PASSED),
            Linearity("LIN-FAIL", "A01", "SO2,BALN", 300D, 9.1D, TestSummaryTestResultCodeType.FAILED),
            RATA("RATA-PASS", 3D), RATA("RATA-FAIL", 60D)}
        Assert.Equal(TestSummaryTestResultCodeType.PASSED, tests(2).TestResultCode)
        Assert.Equal(TestSummaryTestResultCodeType.FAILED, tests(3).TestResultCode)
        Dim qac As Main = NewQACert(tests)

        ' The steps in the order the QA/Cert generator runs them. A failed test is reported to
        ' the user, but a consistent one does not stop the file.
        Assert.True(qac.Step_CheckLinearities())
        Assert.True(qac.Step_CheckSFTLChecks())
        Assert.True(qac.Step_CheckFFTLChecks())
        Assert.True(qac.Step_CheckFFTLBaselines())
        Assert.True(qac.Step_CheckRATAs())
        Assert.True(qac.Step_CheckSFTLReferences())
        Assert.True(qac.Step_CheckTestTimes())
        ' The schema check wants a RATA frequency, which the RATA check wants blank for a failed
        ' RATA.
        Assert.False(qac.Step_CheckEnumeratedValues())
        Assert.Equal("RATAData; RATA-FAIL", Assert.Single(mPlant.Raised("BXQA-0092")).DetailText)

        Dim failedLinearity As MessageEventArgs = Assert.Single(mPlant.Raised("BQAM-0332"))
        Assert.Contains("Component 'A01'", failedLinearity.BasicText)
        Assert.Contains("LIN-FAIL", Assert.Single(mPlant.Raised("BQAM-0400")).BasicText)
        Assert.Contains("System '100'", Assert.Single(mPlant.Raised("BQAM-0528")).BasicText)
        Assert.Contains("RATA-FAIL", Assert.Single(mPlant.Raised("BQAM-0527")).BasicText)
        Assert.Empty(mPlant.Raised("BQAM-0331"))
        Assert.Empty(mPlant.Raised("BQAM-0526"))

        Dim file As String = Path.Combine(mPlant.Root, "1234_1_2024Q2_QA.xml")
        Assert.True(qac.Step_WriteRecordsToXMLFile(file))
        Dim text As String = IO.File.ReadAllText(file)
        Assert.Contains("<TestTypeCode>LINE</TestTypeCode>", text)
        Assert.Contains("<TestTypeCode>RATA</TestTypeCode>", text)
        Assert.Contains("<TestResultCode>PASSED</TestResultCode>", text)
        Assert.Contains("<TestResultCode>FAILED</TestResultCode>", text)
        Dim reader As New QACertWrapper()
        Assert.True(reader.ReadFromFile(file))
        Assert.Equal("1234", reader.RawQACert.ORISCode)
        Assert.Equal({"LIN-PASS", "LIN-FAIL", "RATA-PASS", "RATA-FAIL"}, reader.RawQACert.TestSummaryData.Select(Function(t) t.TestNumber).ToArray())
        Dim written As RATAData = DirectCast(reader.RawQACert.TestSummaryData(2).Items(0), RATAData)
        Assert.Equal(RATAFrequencyCodeType.Item4QTRS, written.RATAFrequencyCode)

        ' The file is not written over.
        Assert.False(qac.Step_WriteRecordsToXMLFile(file))
    End Sub

    <Fact>
    Public Sub ALinearityWhoseInjectionsDoNotBearOutItsResultFailsTheStep()
        ' MID reads 300 against 275, a 9.1% error, yet the test says it passed.
        Dim qac As Main = NewQACert(New List(Of TestSummaryData) From {
            Linearity("LIN-1", "A02", "NO,BALN", 300D, 9.1D, TestSummaryTestResultCodeType.PASSED)})

        Assert.False(qac.Step_CheckLinearities())
        Assert.Contains("test 'LIN-1' component 'A02' do not match", Assert.Single(mPlant.Raised("BQAM-0016")).BasicText)
        Assert.Single(mPlant.Raised("BQAM-0331"))
    End Sub

    <Fact>
    Public Sub ALinearityUsesTheSpanBeginningInItsFirstHour()
        ' The span rows begin on 8 May at 10:00, the hour the linearity begins.
        For Each span In mPlant.Plan.FindUnit_("1").MonitoringSpanData
            span.BeginDate = New Date(2024, 5, 8)
            span.BeginHour = "10"
        Next
        Dim qac As Main = NewQACert(New List(Of TestSummaryData) From {
            Linearity("LIN-1", "A02", "NO,BALN", 276D, 0.4D, TestSummaryTestResultCodeType.PASSED)})

        Assert.True(qac.Step_CheckLinearities())
        Assert.Empty(mPlant.Raised("BQAM-0331"))
    End Sub

    <Fact>
    Public Sub QualificationPercentagesComeFromTheYearsHistory()
        ' The 2023 history: 100 hours at 0.5 h x 87.6 mmBtu/hr (4380 mmBtu) against a capacity of
        ' 10 mmBtu/hr over the year (87600): peaking 5%. Pipeline gas gave a quarter of each hour
        ' at the same rate: gas firing 50%.
        Dim mpNew As MonitoringPlan = MonitoringPlanEvaluations.GetQualificationEvaluations(mPlant.Plan, 2024, mPlant.HistoryPath)

        Assert.NotNull(mpNew)
        Dim unit = mpNew.FindUnitStackPipe_("1")
        Dim rows = unit.MonitoringQualificationData().ToDictionary(Function(q) q.QualificationTypeCode,
                                                                 Function(q) DirectCast(Assert.Single(q.Items), Lantarel.Breeze.XmlMonPlan.MonitoringQualPercentData))
        Dim peaking = rows(Lantarel.Breeze.XmlMonPlan.QualTypeCodeType.PK)
        Assert.Equal("2024", peaking.QualificationYear)
        Assert.Equal({2021, 2022, 2023}, {peaking.Yr1QualificationDataYear_, peaking.Yr2QualificationDataYear_, peaking.Yr3QualificationDataYear_})
        Assert.Equal({6D, 8D, 5D}, {peaking.Yr1PercentageValue_.Value, peaking.Yr2PercentageValue_.Value, peaking.Yr3PercentageValue_.Value})
        Assert.Equal(Lantarel.Breeze.XmlMonPlan.QualDataTypeCodeType.A, peaking.Yr3QualificationDataTypeCode)
        Assert.Equal(6.3D, Math.Round(peaking.AveragePercentValue_.Value, 1))
        Assert.Equal(50D, rows(Lantarel.Breeze.XmlMonPlan.QualTypeCodeType.GF).Yr3PercentageValue_.Value)
    End Sub

    <Fact>
    Public Sub LoadLevelCountsComeFromTheHistorysOperatingHours()
        ' Loads of 50, 100 and 150 MW between boundaries of 20 and 200: 50 is low (up to 74),
        ' 100 mid (up to 128) and 150 high, in 34, 33 and 33 of the 100 hours.
        Dim loader As New HistoryDataLoader(mPlant.HistoryPath)
        Assert.True(loader.Folder.ParseFiles())
        Dim counts = MonitoringPlanEvaluations.GetLoadIntervalCounts(1234, "1", loader, 20D, 200D, New Date(2023, 12, 31, 23, 0, 0), Nothing)

        Assert.NotNull(counts)
        Assert.Equal({34, 33, 33}, {counts(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.Low),
                                    counts(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.Mid),
                                    counts(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.High)})
    End Sub
    <Fact>
    Public Sub AFuelFlowToLoadCheckIsEvaluatedOnThePlansGasSystem()
        ' The quarter's first 400 hours on pipeline gas through system 300 (GAS): 1500 hscf/h at
        ' 150 MW. The baseline takes the first 168 hours after G01's accuracy test, the check the
        ' hours from the baseline's last one on, with the baseline as the check editor finds it in
        ' a later quarter: written to a QA/Cert file kept in the official data folder.
        Dim report As DPADictionary = GasHours()
        Dim baseline As TestSummaryData = GasBaseline(report)

        ' Gas against the plan's MW load: code 1, hscf/h per MW.
        Dim base As FuelFlowToLoadBaselineData = DirectCast(Assert.Single(baseline.Items), FuelFlowToLoadBaselineData)
        Assert.Equal(FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item1, base.FuelFlowToLoadUOMCode)
        Assert.Equal(10D, base.BaselineFuelFlowToLoadRatio_.Value)

        Assert.True(NewQACert(New List(Of TestSummaryData) From {baseline}).Step_WriteRecordsToXMLFile(Path.Combine(mPlant.HistoryPath, "1234_1_2024Q2_QA.xml")))
        Dim official As TestSummaryData = Assert.Single(mPlant.History().QACertFiles.GetTestSummarySortedList(1234, "1", TestTypeCodeType.Baseline_Fuel_Flow_to_Load,
            QAPlantFixture.Quarter.AddMonths(6).AddHours(-1), HistoryQACertFileCollection.QATestReturnOptions.AllTests).Values)

        Dim data As DPADictionary = Nothing
        Dim check As TestSummaryData = DataPrep_FFTL.GetFFTLEvaluation(mPlant.Plan, mPlant.Plan.FindUnitStackPipe_("1"), "300", official, report, data)

        Assert.NotNull(check)
        Assert.Equal(TestSummaryTestResultCodeType.PASSED, check.TestResultCode)
        Dim result As FuelFlowToLoadTestData = DirectCast(Assert.Single(check.Items), FuelFlowToLoadTestData)
        Assert.Equal(233D, result.NumberOfHoursUsed_.Value)
        Assert.Equal(0D, result.AverageDifference_.Value)
    End Sub

    <Fact>
    Public Sub ARATANumberEndingAnEarlierOnesIsNoDuplicate()
        ' "12" is the tail of "RATA-12" but a test of its own.
        Dim qac As Main = NewQACert(New List(Of TestSummaryData) From {RATA("RATA-12", 3D), RATA("12", 3D)})

        Assert.True(qac.Step_CheckRATAs())
        Assert.Empty(mPlant.Raised("BQAM-0431"))
    End Sub

    <Fact>
    Public Sub AFuelFlowToLoadCheckWhoseBaselineIsInProgressNeedsNoAnalysis()
        Dim check As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.FuelFlow2LoadCheck, .MonitoringSystemID = "300", .TestNumber = "FFTL-1",
                                               .TestReasonCode = TestReasonCodeType.QA, .TestResultCode = TestSummaryTestResultCodeType.BaselineInProgress}

        Assert.True(NewQACert(New List(Of TestSummaryData) From {check}).Step_CheckFFTLChecks())
        Assert.Empty(mPlant.Raised("BQAM-0156"))
    End Sub

    <Fact>
    Public Sub AFuelFlowToLoadBaselineIsFoundBesideABackupSystemOnTheSameFuel()
        ' Backup system 301 meters the same pipeline gas at unit 1; the quarter's first 400 hours
        ' run at 1500 hscf/h and 150 MW.
        Dim systems = mPlant.Plan.FindUnitStackPipe_("1").MonitoringSystemData
        systems.Add(New Lantarel.Breeze.XmlMonPlan.MonitoringSystemData With {.MonitoringSystemID = "301",
            .SystemTypeCode = Lantarel.Breeze.XmlMonPlan.SystemTypeCodeType.GAS, .SystemDesignationCode = Lantarel.Breeze.XmlMonPlan.SystemDesignationCodeType.B,
            .FuelCode = Lantarel.Breeze.XmlMonPlan.SystemFuelCodeType.PNG, .BeginDate = "2019-01-01", .BeginHour = "0"})
        Dim baseline As TestSummaryData = GasBaseline(GasHours())
        systems.RemoveAt(systems.Count - 1)

        Assert.NotNull(baseline)
        Assert.Equal(10D, DirectCast(Assert.Single(baseline.Items), FuelFlowToLoadBaselineData).BaselineFuelFlowToLoadRatio_.Value)
    End Sub

    <Fact>
    Public Sub ARATAMissingAProtocolGasLevelDoesNotPass()
        ' The SO2 RATA's mid-level cylinder is not reported.
        Dim tsd As TestSummaryData = RATA("RATA-1", 3D)
        tsd.ProtocolGasData.RemoveAll(Function(g) g.GasLevelCode = GasLevelCodeType.MID)

        Assert.False(DataCheck_RATA.CheckRATAs(mPlant.Plan, tsd))
        Assert.NotEmpty(mPlant.Raised("BQAM-0556"))
    End Sub

    <Fact>
    Public Sub AFlowRATAWithABadTraversePointDoesNotPass()
        ' The first run's first traverse point has a two-character ID.
        Dim tsd As TestSummaryData = FlowRATA(0D)
        DirectCast(tsd.Items(0), RATAData).RATASummaryData(0).RATARunData(0).FlowRATARunData.RATATraverseData(0).MethodTraversePointID = "A1"

        Assert.False(DataCheck_RATA.CheckRATAs(mPlant.Plan, tsd))
        Assert.Single(mPlant.Raised("BQAM-0540"))
    End Sub

    <Fact>
    Public Sub ALowFlowRATAPassesOnTheAlternateSpecificationUpToTwoFeetPerSecond()
        ' The monitor reads 630,000 scfh low in a stack of 100 sq ft: 1.75 ft/s, a relative
        ' accuracy above 10% but within the 2 ft/s of the low-flow alternative.
        Dim tsd As TestSummaryData = FlowRATA(630000D)
        Dim rsd As RATASummaryData = DirectCast(tsd.Items(0), RATAData).RATASummaryData(0)
        Assert.True(rsd.RelativeAccuracy_.Value > 10D)
        Assert.Equal(IndicatorType.Y, rsd.APSIndicator)

        Assert.True(NewQACert(New List(Of TestSummaryData) From {tsd}).Step_CheckRATAs())
        Assert.Empty(mPlant.Raised("BQAM-0511"))
    End Sub

    <Fact>
    Public Sub ALowEmitterSO2RATAPassesOnTheMeanDifferenceAlternative()
        ' References of 100 to 102 ppm read 10 or 11 low: a relative accuracy above 10% but a mean
        ' difference within 12 ppm, below the 250 ppm low-emitter ceiling.
        Dim tsd As TestSummaryData = RATA("RATA-LOW", 10D, 100D)
        Dim rsd As RATASummaryData = DirectCast(tsd.Items(0), RATAData).RATASummaryData(0)
        Assert.True(rsd.RelativeAccuracy_.Value > 10D)
        Assert.Equal(IndicatorType.Y, rsd.APSIndicator)

        Assert.True(DataCheck_RATA.CheckRATAs(mPlant.Plan, tsd))
        Assert.Empty(mPlant.Raised("BQAM-0511"))
    End Sub

    <Fact>
    Public Sub TraversePointsNeedOnlyTheAnglesTheirMethodTakes()
        ' 2G takes no pitch angle and 2J no yaw angle.
        Dim tsd As TestSummaryData = FlowRATA(0D)
        Dim rsd As RATASummaryData = DirectCast(tsd.Items(0), RATAData).RATASummaryData(0)
        Dim rrd As RATARunData = rsd.RATARunData(0)
        Dim rtd As RATATraverseData = rrd.FlowRATARunData.RATATraverseData(0)
        Dim usp = mPlant.Plan.FindUnitStackPipe_("1")
        rsd.ReferenceMethodCode = RefMethodCodeType.Item2G
        rtd.PitchAngle_ = Nothing
        Assert.True(DataCheck_RATA.CheckTraverseData(mPlant.Plan, tsd, rsd, rrd, rrd.FlowRATARunData, rtd, usp, usp.FindMonSystem_("400"), Nothing))
        rsd.ReferenceMethodCode = RefMethodCodeType.Item2J
        rtd.PitchAngle_ = 0D
        rtd.YawAngle_ = Nothing
        Assert.True(DataCheck_RATA.CheckTraverseData(mPlant.Plan, tsd, rsd, rrd, rrd.FlowRATARunData, rtd, usp, usp.FindMonSystem_("400"), Nothing))
        Assert.Empty(mPlant.Raised("BQAM-0541"))
        Assert.Empty(mPlant.Raised("BQAM-0542"))
    End Sub

    ''' <summary>The quarter's first 400 hours on pipeline gas at unit 1: 1500 hscf/h at 150 MW.</summary>
    Private Shared Function GasHours() As DPADictionary
        Dim hours As Integer = CInt((QAPlantFixture.Quarter.AddMonths(3) - QAPlantFixture.Quarter).TotalHours)
        Dim report As New DPADictionary
        For Each p In {(ReportedHourlyDataParameterEnum.Unit_Load, CStr(Nothing), 150D), (ReportedHourlyDataParameterEnum.Gas_Time, "PNG", 1D),
                       (ReportedHourlyDataParameterEnum.Gas_FlowRate, "PNG", 1500D), (ReportedHourlyDataParameterEnum.Gas_FlowRateCode, "PNG", 0D),
                       (ReportedHourlyDataParameterEnum.Gas_HIRate, "PNG", 153D)}
            Dim key As String = ReportedHourlyData.AssembleKey(1234, "1", p.Item1, p.Item2)
            Dim dpa As New DPANumeric(Of TermiteDecimal)(key, QAPlantFixture.Quarter, hours, TimeInterval.OneHour, key)
            dpa.SetAllValues(New TermiteDecimal(0D), True)
            dpa.SetValues(QAPlantFixture.Quarter, QAPlantFixture.Quarter.AddHours(399), New TermiteDecimal(p.Item3), True)
            report.Add(key, dpa)
        Next
        Return report
    End Function

    ''' <summary>System 300's baseline over these hours, after G01's accuracy test just before the quarter.</summary>
    Private Function GasBaseline(ByVal report As DPADictionary) As TestSummaryData
        Dim accuracy As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.FFACC, .ComponentID = "G01", .TestNumber = "FFA-G01",
                                                  .EndDateTime_ = QAPlantFixture.Quarter.AddHours(-1)}
        Dim history As New Lantarel.Breeze.EmissionsMain.HistoryData(mPlant.HistoryPath)
        Assert.True(history.Loader.Folder.ParseFiles())
        Return DataPrep_FFTL.GetFFTLBaseline(mPlant.Plan, mPlant.Plan.FindUnitStackPipe_("1"), "300", accuracy, Nothing, report, history, Nothing)
    End Function
End Class
