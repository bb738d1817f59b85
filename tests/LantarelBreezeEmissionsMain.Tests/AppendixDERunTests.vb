Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.XmlQACert
Imports IndicatorType = Lantarel.Breeze.XmlQACert.IndicatorType

''' <summary>
''' The emissions run of a gas-fired unit monitored by fuel flow (Appendix D: heat input by D-6,
''' SO2 by the default rate, D-5) and of a gas-fired peaker whose NOx rate comes from its Appendix E
''' correlation curve, on the fixture's host folder with a plan and host data of their own: two
''' days of operation, gas flow 1500 hscf/h on the first day and 1530 on the second, GCV 102000
''' and 103500 Btu/hscf.
''' </summary>
<Collection("Host")>
Public Class AppendixDERunTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own fixture
    ''' and host folder. WritePlant later overwrites the plan.xml that the fixture's constructor
    ''' wrote.
    ''' </summary>
    Private ReadOnly mPlant As New PlantFixture()
    ''' <summary>
    ''' These are the two days of operation: hours 0-23 are the first day and 24-47 the second. Time
    ''' values are 1 only below this count, and the flow, GCV and load series are written for just
    ''' this many hours.
    ''' </summary>
    Private Const OpHours As Integer = 48
    ''' <summary>
    ''' These parameter IDs are the gas time, gas flow, GCV and Appendix E status. WritePlant adds
    ''' them to the params table next to the fixture's operating time and load IDs.
    ''' </summary>
    Private Const PidGasTime As Integer = 150320001, PidGasFlow As Integer = 150120001, PidGCV As Integer = 150220001, PidAEStatus As Integer = 150420001

    ''' <summary>
    ''' Disposing the fixture is tied to xUnit's per-test disposal of the class. The Host collection
    ''' keeps this class from running in parallel with other classes of that collection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mPlant.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a one-unit plan around the caller's pieces. Methods, formulas and any extra elements
    ''' go between the fuel data and the load data, because the XML is kept in that order. The rest
    ''' is fixed: a heat input capacity of 300, PNG as the primary fuel, load bounds of 5-30 MW, and
    ''' gas system 100 with flowmeter G01 at a maximum of 2000 HSCF.
    ''' </summary>
    Private Shared Function Plan(ByVal methods As String, ByVal formulas As String, ByVal more As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
            "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
            "<UnitCapacityData><MaximumHourlyHeatInputCapacity>300</MaximumHourlyHeatInputCapacity><BeginDate>2019-01-01</BeginDate></UnitCapacityData>" &
            "<UnitFuelData><FuelCode>PNG</FuelCode><IndicatorCode>P</IndicatorCode><BeginDate>2019-01-01</BeginDate></UnitFuelData>" &
            methods & formulas & more &
            "<MonitoringLoadData><MaximumLoadValue>30</MaximumLoadValue><MaximumLoadUnitsOfMeasureCode>MW</MaximumLoadUnitsOfMeasureCode><LowerOperationBoundary>5</LowerOperationBoundary><UpperOperationBoundary>30</UpperOperationBoundary><NormalLevelCode>H</NormalLevelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringLoadData>" &
            "<ComponentData><ComponentID>G01</ComponentID><ComponentTypeCode>GFFM</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode></ComponentData>" &
            "<MonitoringSystemData><MonitoringSystemID>100</MonitoringSystemID><SystemTypeCode>GAS</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>PNG</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>" &
            "<MonitoringSystemComponentData><ComponentID>G01</ComponentID><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemComponentData>" &
            "<MonitoringSystemFuelFlowData><MaximumFuelFlowRate>2000</MaximumFuelFlowRate><SystemFuelFlowUOMCode>HSCF</SystemFuelFlowUOMCode><MaximumFuelFlowRateSourceCode>URV</MaximumFuelFlowRateSourceCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemFuelFlowData>" &
            "</MonitoringSystemData></UnitData></MonitoringLocationData></MonitoringPlan>"
    End Function

    ''' <summary>
    ''' Builds one method record that starts at hour 0 of 2019-01-01. For example, Method("HI",
    ''' "AD") sets heat input by Appendix D.
    ''' </summary>
    Private Shared Function Method(ByVal parameter As String, ByVal code As String) As String
        Return "<MonitoringMethodData><ParameterCode>" & parameter & "</ParameterCode><MonitoringMethodCode>" & code & "</MonitoringMethodCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>"
    End Function

    ''' <summary>
    ''' This is Friend Shared so the other emissions test classes can put formulas into the
    ''' fixture's plan too.
    ''' </summary>
    Friend Shared Function Formula(ByVal id As String, ByVal parameter As String, ByVal code As String) As String
        Return "<MonitoringFormulaData><FormulaID>" & id & "</FormulaID><ParameterCode>" & parameter & "</ParameterCode><FormulaCode>" & code & "</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>"
    End Function

    ''' <summary>Writes the plan, the Breeze configuration and the hourly gas data of the unit.</summary>
    Private Sub WritePlant(ByVal planXml As String, ByVal ParamArray moreConfig As String()())
        File.WriteAllText(Path.Combine(mPlant.Root, "plan.xml"), planXml)
        ' The fixture's operating time and load IDs have to be listed here again, because
        ' WriteTable replaces the whole params file.
        Dim pids As Integer() = {PlantFixture.PidOpTime, PlantFixture.PidLoad, PidGasTime, PidGasFlow, PidGCV, PidAEStatus}
        ' Writes one hourly row per parameter, for example
        ' "PID=150120001<tab>Name=P150120001<tab>IntervalType=h".
        mPlant.WriteTable("params", pids.Select(Function(p) "PID=" & p & vbTab & "Name=P" & p & vbTab & "IntervalType=h").ToArray())
        Dim config As New List(Of String)
        ' Each item is a pair of an item name suffix and its data source. A test's moreConfig
        ' pairs come after the eight fixed ones.
        For Each item As String() In New String()() {
            ({"UNIT.TIME", "1-405-2-00-01"}), ({"UNIT.LOAD", "1-406-2-00-01"}),
            ({"GAS(PNG).TIME", "1-503-2-00-01"}), ({"GAS(PNG).FLOWVMC", "1-501-2-00-01"}), ({"GAS(PNG).MID", "100"}),
            ({"GAS(PNG).GCV", "1-502-2-00-01"}), ({"GAS(PNG).GCVSOURCE", "2"}), ({"GAS(PNG).MDPSTART", "2020-01-01"})}.Concat(moreConfig)
            ' IDs are numbered in order from 1, because the list grows by one per item. Every name
            ' gets the prefix for ORIS 1234 and unit 1.
            config.Add("ID=" & (config.Count + 1) & vbTab & "ItemName=001234.1." & item(0) & vbTab & "DataSource=" & item(1))
        Next
        mPlant.WriteTable("breezeecmps", config.ToArray())
        ' The daily QA table is written without rows.
        mPlant.WriteTable("dailyqa")
        ' The second function gives each hour's code, and here it is 0 in every hour. The time
        ' value is 1 for the first 48 hours and 0 for the rest of the quarter.
        mPlant.WriteValues(PlantFixture.PidOpTime, PlantFixture.QuarterHours, Function(h) If(h < OpHours, 1D, 0D), Function(h) 0)
        mPlant.WriteValues(PlantFixture.PidLoad, OpHours, Function(h) 20D, Function(h) 0)
        mPlant.WriteValues(PidGasTime, PlantFixture.QuarterHours, Function(h) If(h < OpHours, 1D, 0D), Function(h) 0)
        ' A flow of 1500 for hours 0-23 and 1530 for hours 24-47 gives the two days different heat
        ' inputs.
        mPlant.WriteValues(PidGasFlow, OpHours, Function(h) If(h < 24, 1500D, 1530D), Function(h) 0)
        mPlant.WriteValues(PidGCV, OpHours, Function(h) If(h < 24, 102000D, 103500D), Function(h) 0)
    End Sub

    ''' <summary>The unit's official data, where the emissions run and the conflict checks read QA files.</summary>
    Private Function OfficialData() As String
        ' Both the emissions run and the Appendix E test read QA files from this folder. The test
        ' writes its qa.xml here.
        Return Path.Combine(mPlant.Options().BreezeUnitFolder, "Official Data")
    End Function

    Private Function RunQuarter() As XDocument
        ' Runs the quarter with this instance's fixture and official data folder.
        Return RunQuarter(mPlant, OfficialData())
    End Function

    ''' <summary>Runs the plant's quarter step by step as the emissions generator does; reads the file written.</summary>
    Friend Shared Function RunQuarter(ByVal plant As PlantFixture, ByVal officialData As String) As XDocument
        ' The Using block disposes the emissions program even when an assertion throws.
        Using em As New Main()
            em.InputOptions = plant.Options()
            ' The folder is overridden so the run reads QA files from the folder the test wrote
            ' to.
            em.InputOptions.BreezeOfficialDataFolder = officialData
            ' The steps run in the generator's order, and each one relies on what the earlier ones
            ' loaded or built. Steps 10 and 12 take two True arguments. Step 39 writes the file
            ' that is read back below.
            Dim steps As New List(Of Func(Of Boolean)) From {
                AddressOf em.Step01_LoadCedarDI, AddressOf em.Step02_LoadMonPlan, AddressOf em.Step03_VerifyInputOptions, AddressOf em.Step04_CopyInputOptions,
                AddressOf em.Step05_LoadBreezeHourlyConfig, AddressOf em.Step06_ImportRawHourlyData, AddressOf em.Step07_InsertLKComponentIDsForHourlyData,
                AddressOf em.Step08_CreateCalRecords, AddressOf em.Step09_InsertLKComponentIDsForCalRecords, Function() em.Step10_CheckForConflictsInCalData(True, True),
                AddressOf em.Step11_DetermineHourlyCalStatus, Function() em.Step12_CheckForConflictsInRawHourlyData(True, True), AddressOf em.Step13_PrepareHourlyUnitData,
                AddressOf em.Step14_PrepareHourlyData_AppendixD, AddressOf em.Step15_Load3YearsHistoryData_AppendixD, AddressOf em.Step16_PrepareHourlyData_AppendixD,
                AddressOf em.Step17_PrepareHourlyData_CEM, AddressOf em.Step18_Load3YearsHistoryData_CEM, AddressOf em.Step19_PrepareHourlyData_CEM,
                AddressOf em.Step20_Load3YearsHistoryData_CEM, AddressOf em.Step21_PrepareHourlyData_CEM, AddressOf em.Step22_CreateHourlyRecords,
                AddressOf em.Step23_LoadPriorSummaryData, AddressOf em.Step24_CreateSummaryRecords, AddressOf em.Step33_PrepareSubpartTTTT,
                AddressOf em.Step35_CheckCumulativeAnnualLKHours, AddressOf em.Step36_CheckHourlyValuesAgainstMPMax, AddressOf em.Step37_CheckHourlyMODCs,
                AddressOf em.Step38_CheckEnumeratedValues, Function() em.Step39_WriteRecordsToXMLFile(em.InputOptions.EmissionsFile, "test run")}
            Dim failed As New List(Of Integer)
            ' Every step runs even after one fails, so the assertion can list all failures. The
            ' indices start at 0, so index 9 is Step10.
            For i As Integer = 0 To steps.Count - 1
                If Not steps(i)() Then failed.Add(i)
            Next
            ' Collects the messages whose severity is at or below Warning in the enum's order, one
            ' per line, with source, basic text and detail.
            Dim problems As String = String.Join(Environment.NewLine, plant.Messages.Where(Function(m) m.Severity <= Lantarel.Common.General.SeverityLevel.Warning).Select(Function(m) m.SourceLocation & " " & m.BasicText & " " & m.DetailText))
            Assert.True(failed.Count = 0, "steps " & String.Join(",", failed) & " failed:" & Environment.NewLine & problems)
            Return XDocument.Load(em.InputOptions.EmissionsFile)
        End Using
    End Function

    ''' <summary>
    ''' Finds the hour h hours after the fixture's Quarter. For example, h = 24 matches the next
    ''' day's date with Hour "0", since the hour is written without padding. Single throws if no
    ''' element or more than one element matches.
    ''' </summary>
    Friend Shared Function Hour(ByVal doc As XDocument, ByVal h As Integer) As XElement
        Dim tstamp As Date = PlantFixture.Quarter.AddHours(h)
        Return doc.Root.Elements("HourlyOperatingData").Single(Function(e) e.Element("Date").Value = tstamp.ToString("yyyy-MM-dd") AndAlso e.Element("Hour").Value = CStr(tstamp.Hour))
    End Function

    Private Shared Function FuelParameter(ByVal hod As XElement, ByVal parameter As String) As XElement
        ' Element takes the hour's first fuel flow record. Single then requires exactly one
        ' parameter record with that code.
        Return hod.Element("HourlyFuelFlowData").Elements("HourlyParameterFuelFlowData").Single(Function(p) p.Element("ParameterCode").Value = parameter)
    End Function

    Friend Shared Function Dec(ByVal e As XElement, ByVal name As String) As Decimal
        ' The invariant culture makes the XML's decimal point parse the same on any machine
        ' culture.
        Return Decimal.Parse(e.Element(name).Value, CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub AppendixDGasUnitReportsHeatInputAndSO2FromFuelFlowAndGCV()
        ' Heat input is by D-6 and SO2 by D-5. The config item supplies the default SO2 rate of
        ' 0.0006 lb/mmBtu.
        WritePlant(Plan(Method("HI", "AD") & Method("SO2", "AD"), Formula("F01", "HI", "D-6") & Formula("F02", "SO2", "D-5"), ""),
                   ({"GAS(PNG).SO2DEFAULTRATE", "0.0006"}))
        Dim doc As XDocument = RunQuarter()

        ' Hour 00: 1500 hscf/h * 102000 Btu/hscf / 10^6 = 153.0 mmBtu/h; SO2 0.0006 * 153.0 = 0.0918 lb/h.
        Dim first As XElement = Hour(doc, 0)
        Dim flow As XElement = first.Element("HourlyFuelFlowData")
        Assert.Equal("PNG", flow.Element("FuelCode").Value)
        Assert.Equal("100", flow.Element("MonitoringSystemID").Value)
        ' The reported volumetric flow is the raw first-day value, unchanged.
        Assert.Equal(1500D, Dec(flow, "VolumetricFlowRate"))
        Assert.Equal(153D, Dec(FuelParameter(first, "HI"), "ParameterValueForFuel"))
        Assert.Equal("F01", FuelParameter(first, "HI").Element("FormulaIdentifier").Value)
        Assert.Equal(102000D, Dec(FuelParameter(first, "GCV"), "ParameterValueForFuel"))
        ' 0.0006 lb/mmBtu * 153.0 mmBtu/h = 0.0918 lb/h.
        Assert.Equal(0.0918D, Dec(FuelParameter(first, "SO2"), "ParameterValueForFuel"))
        Assert.Equal("F02", FuelParameter(first, "SO2").Element("FormulaIdentifier").Value)
        ' Second day: 1530 * 103500 / 10^6 = 158.4.
        Assert.Equal(158.4D, Dec(FuelParameter(Hour(doc, 24), "HI"), "ParameterValueForFuel"))
    End Sub

    <Fact>
    Public Sub AppendixDGasUnitByF20SubstitutesAMissingFlowHour()
        ' This test is the same as the D-6 one except that heat input uses formula F-20.
        WritePlant(Plan(Method("HI", "AD") & Method("SO2", "AD"), Formula("F01", "HI", "F-20") & Formula("F02", "SO2", "D-5"), ""),
                   ({"GAS(PNG).SO2DEFAULTRATE", "0.0006"}))
        ' The flowmeter is down at 05:00.
        mPlant.WriteValues(PidGasFlow, OpHours, Function(h) If(h = 5, CType(Nothing, Decimal?), If(h < 24, 1500D, 1530D)), Function(h) If(h = 5, MCFunctions.MCEnum.MC_PrimaryMalf, 0))
        ' WriteValues replaced the flow series before the run, so hour 5 has no value and carries
        ' a malfunction code.
        Dim doc As XDocument = RunQuarter()

        ' The missing hour gets the 1500 hscf/h of the hours around it (source code 1), and heat
        ' input by F-20 as any other hour: 1500 * 102000 / 10^6 = 153.0 mmBtu/h.
        Dim missing As XElement = Hour(doc, 5)
        Dim flow As XElement = missing.Element("HourlyFuelFlowData")
        Assert.Equal(1500D, Dec(flow, "VolumetricFlowRate"))
        ' Source code 1 marks the substituted flow value.
        Assert.Equal("1", flow.Element("SourceOfDataVolumetricCode").Value)
        Assert.Equal(153D, Dec(FuelParameter(missing, "HI"), "ParameterValueForFuel"))
        Assert.Equal("F01", FuelParameter(missing, "HI").Element("FormulaIdentifier").Value)
        ' The second day still gets 1530 * 103500 / 10^6 = 158.4, so the substitution changed only
        ' the missing hour.
        Assert.Equal(158.4D, Dec(FuelParameter(Hour(doc, 24), "HI"), "ParameterValueForFuel"))
    End Sub

    ''' <summary>
    ''' Builds one operating level of the correlation test: the level number, its average heat
    ''' input, its mean NOx rate and an F-factor of 8710. Its single run names gas system 100 as the
    ''' heat input source.
    ''' </summary>
    Private Shared Function AELevel(ByVal level As Integer, ByVal heatInput As Decimal, ByVal noxRate As Decimal) As AppECorrelationTestSummaryData
        Dim lvl As New AppECorrelationTestSummaryData With {.OperatingLevelForRun_ = level, .AverageHourlyHeatInputRate_ = heatInput, .MeanReferenceValue_ = noxRate, .FFactor_ = 8710D}
        lvl.AppECorrelationTestRunData.Add(New AppECorrelationTestRunData With {.AppendixEHeatInputFromGasData = New AppendixEHeatInputFromGasData With {.MonitoringSystemID = "100"}})
        Return lvl
    End Function

    <Fact>
    Public Sub AppendixEPeakerReportsNOxRateAndMassFromItsCurve()
        ' The NOx rate is by Appendix E, heat input by D-6, and NOx mass from the rate by F-24A.
        ' The plan adds an MD default NOx rate of 0.15 for PNG and NOXE system 200, which the test
        ' belongs to. The config sets AEPARAMSTATUS to Y.
        WritePlant(Plan(Method("NOXR", "AE") & Method("HI", "AD") & Method("NOX", "NOXR"), Formula("F01", "HI", "D-6") & Formula("F03", "NOX", "F-24A"),
                        "<MonitoringDefaultData><ParameterCode>NORX</ParameterCode><DefaultValue>0.15</DefaultValue><DefaultPurposeCode>MD</DefaultPurposeCode><FuelCode>PNG</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringDefaultData>" &
                        "<MonitoringSystemData><MonitoringSystemID>200</MonitoringSystemID><SystemTypeCode>NOXE</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>PNG</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemData>"),
                   ({"GAS(PNG).AEPARAMSTATUS", "Y"}))
        ' 100.0 mmBtu/h in every hour: 1000 hscf/h at 100000 Btu/hscf.
        mPlant.WriteValues(PidGasFlow, OpHours, Function(h) 1000D, Function(h) 0)
        mPlant.WriteValues(PidGCV, OpHours, Function(h) 100000D, Function(h) 0)
        ' The unit's Appendix E correlation test, done before the quarter, in its official data.
        Dim test As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.APPE, .MonitoringSystemID = "200", .TestNumber = "AE-1",
                                              .TestReasonCode = TestReasonCodeType.INITIAL, .TestResultCode = TestSummaryTestResultCodeType.PASSED, .GracePeriodIndicator = IndicatorType.Item0,
                                              .BeginDateTime_ = New Date(2019, 12, 2, 8, 0, 0), .EndDateTime_ = New Date(2019, 12, 2, 16, 0, 0)}
        ' Heat input rises and the NOx rate falls across the four levels. These levels are the
        ' curve points the run interpolates between.
        test.Items.Add(AELevel(1, 50D, 0.15D))
        test.Items.Add(AELevel(2, 80D, 0.12D))
        test.Items.Add(AELevel(3, 110D, 0.095D))
        test.Items.Add(AELevel(4, 140D, 0.09D))
        ' The QA file carries the plan's ORIS code, 1234.
        Dim qa As New QualityAssuranceAndCert With {.ORISCode = "1234", .Version_ = QualityAssuranceAndCert.QASchemaVersionType_.V13}
        qa.TestSummaryData.Add(test)
        ' The folder has to exist before WriteToFile can create qa.xml in it.
        Directory.CreateDirectory(OfficialData())
        Assert.True(New QACertWrapper(qa).WriteToFile(Path.Combine(OfficialData(), "qa.xml")))
        Dim doc As XDocument = RunQuarter()

        ' 100.0 mmBtu/h lies between the points 80 -> 0.120 and 110 -> 0.095 (the curve's third
        ' segment): 0.120 - 20 / 30 * 0.025 = 0.103 lb/mmBtu, and 0.103 * 100.0 = 10.3 lb/h.
        Dim first As XElement = Hour(doc, 0)
        Dim noxr As XElement = FuelParameter(first, "NOXR")
        Assert.Equal(0.103D, Dec(noxr, "ParameterValueForFuel"))
        ' The segment is reported as "3", because 100.0 mmBtu/h falls between the 80 and 110
        ' points.
        Assert.Equal("3", noxr.Element("SegmentNumber").Value)
        Assert.Equal("200", noxr.Element("MonitoringSystemID").Value)
        Assert.Equal("Y", noxr.Element("OperatingConditionCode").Value)
        ' ToDictionary throws on a repeated parameter code, so this also checks that each derived
        ' parameter appears only once.
        Dim derived = first.Elements("DerivedHourlyValueData").ToDictionary(Function(d) d.Element("ParameterCode").Value)
        Assert.Equal(0.103D, Dec(derived("NOXR"), "AdjustedHourlyValue"))
        ' F-24A multiplies the rate by heat input: 0.103 lb/mmBtu * 100.0 mmBtu/h = 10.3 lb/h.
        Assert.Equal(10.3D, Dec(derived("NOX"), "AdjustedHourlyValue"))
        Assert.Equal("F03", derived("NOX").Element("FormulaIdentifier").Value)
    End Sub
End Class
