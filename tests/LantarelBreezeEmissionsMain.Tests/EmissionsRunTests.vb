Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.XmlEmissions

''' <summary>
''' The emissions run of one unit and quarter, step by step as the emissions generator calls it,
''' on the plant the fixture writes; the checks read the emissions file it writes.
''' </summary>
<Collection("Host")>
Public Class EmissionsRunTests
    Implements IDisposable

    Private ReadOnly mPlant As New PlantFixture()

    Public Sub Dispose() Implements IDisposable.Dispose
        mPlant.Dispose()
    End Sub

    ''' <summary>Runs Step01 to Step39 in the generator's order; returns each step's result.</summary>
    Private Function RunQuarter(ByVal em As Main) As Dictionary(Of String, Boolean)
        Dim results As New Dictionary(Of String, Boolean)
        results("01") = em.Step01_LoadCedarDI()
        results("02") = em.Step02_LoadMonPlan()
        results("03") = em.Step03_VerifyInputOptions()
        results("04") = em.Step04_CopyInputOptions()
        results("05") = em.Step05_LoadBreezeHourlyConfig()
        results("06") = em.Step06_ImportRawHourlyData()
        results("07") = em.Step07_InsertLKComponentIDsForHourlyData()
        results("08") = em.Step08_CreateCalRecords()
        results("09") = em.Step09_InsertLKComponentIDsForCalRecords()
        results("10") = em.Step10_CheckForConflictsInCalData(True, True)
        results("11") = em.Step11_DetermineHourlyCalStatus()
        results("12") = em.Step12_CheckForConflictsInRawHourlyData(True, True)
        results("13") = em.Step13_PrepareHourlyUnitData()
        results("14") = em.Step14_PrepareHourlyData_AppendixD()
        results("15") = em.Step15_Load3YearsHistoryData_AppendixD()
        results("16") = em.Step16_PrepareHourlyData_AppendixD()
        results("17") = em.Step17_PrepareHourlyData_CEM()
        results("18") = em.Step18_Load3YearsHistoryData_CEM()
        results("19") = em.Step19_PrepareHourlyData_CEM()
        results("20") = em.Step20_Load3YearsHistoryData_CEM()
        results("21") = em.Step21_PrepareHourlyData_CEM()
        results("22") = em.Step22_CreateHourlyRecords()
        results("23") = em.Step23_LoadPriorSummaryData()
        results("24") = em.Step24_CreateSummaryRecords()
        results("33") = em.Step33_PrepareSubpartTTTT()
        results("35") = em.Step35_CheckCumulativeAnnualLKHours()
        results("36") = em.Step36_CheckHourlyValuesAgainstMPMax()
        results("37") = em.Step37_CheckHourlyMODCs()
        results("38") = em.Step38_CheckEnumeratedValues()
        results("39") = em.Step39_WriteRecordsToXMLFile(em.InputOptions.EmissionsFile, "test run")
        Return results
    End Function

    ''' <summary>Runs the quarter and reads the emissions file it wrote.</summary>
    Private Function RunQuarter() As XDocument
        Using em As New Main()
            em.InputOptions = mPlant.Options()
            Dim results As Dictionary(Of String, Boolean) = RunQuarter(em)
            ' Every step succeeds on the plant's data (its cals pass, the monitors report process
            ' down while the unit is off), so each step that returns False names a fault.
            Assert.Equal(New String() {}, results.Where(Function(r) Not r.Value).Select(Function(r) r.Key).ToArray())
            Return XDocument.Load(em.InputOptions.EmissionsFile)
        End Using
    End Function

    Private Shared Function Hour(ByVal doc As XDocument, ByVal tstamp As Date) As XElement
        Return doc.Root.Elements("HourlyOperatingData").Single(Function(h) h.Element("Date").Value = tstamp.ToString("yyyy-MM-dd") AndAlso h.Element("Hour").Value = CStr(tstamp.Hour))
    End Function

    Private Shared Function Value(ByVal hod As XElement, ByVal record As String, ByVal parameter As String, ByVal field As String) As String
        Return hod.Elements(record).Single(Function(r) r.Element("ParameterCode").Value = parameter).Element(field).Value
    End Function

    Private Shared Function Summary(ByVal doc As XDocument, ByVal parameter As String) As Decimal
        Return Decimal.Parse(doc.Root.Elements("SummaryValueData").Single(Function(s) s.Element("ParameterCode").Value = parameter).Element("CurrentReportingPeriodTotal").Value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Dec(ByVal text As String) As Decimal
        Return Decimal.Parse(text, CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub AQuarterOfHostDataBecomesTheEmissionsFile()
        Dim doc As XDocument = RunQuarter()

        Assert.Equal("1234", doc.Root.Element("ORISCode").Value)
        Assert.Equal("1", doc.Root.Element("Quarter").Value)
        Dim operating = doc.Root.Elements("HourlyOperatingData").Where(Function(h) h.Element("OperatingTime").Value <> "0").ToList()
        Assert.Equal(PlantFixture.OpHours, operating.Count)

        ' A measured hour: monitor values as read (SO2 190 ppm, 1.0E7 scfh, 10 % CO2, 150 ppm NOx)
        ' and the derived values of the plan's formulas.
        Dim first As XElement = Hour(doc, PlantFixture.Quarter)
        Assert.Equal("100", first.Element("HourLoad").Value)
        Assert.Equal("190", Value(first, "MonitorHourlyValueData", "SO2C", "UnadjustedHourlyValue"))
        Assert.Equal("01", Value(first, "MonitorHourlyValueData", "SO2C", "MODCCode"))
        Assert.Equal("10000000", Value(first, "MonitorHourlyValueData", "FLOW", "AdjustedHourlyValue"))
        Assert.Equal("A03", Value(first, "MonitorHourlyValueData", "CO2C", "ComponentID"))
        Assert.Equal("150", Value(first, "MonitorHourlyValueData", "NOXC", "UnadjustedHourlyValue"))
        Assert.Equal(315.4D, Dec(Value(first, "DerivedHourlyValueData", "SO2", "AdjustedHourlyValue")))   ' F-1: 1.66E-7 * 190 * 1.0E7
        Assert.Equal("F01", Value(first, "DerivedHourlyValueData", "SO2", "FormulaIdentifier"))
        Assert.Equal(555.6D, Dec(Value(first, "DerivedHourlyValueData", "HI", "AdjustedHourlyValue")))     ' F-15: 1.0E7 * 10 / 100 / 1800
        Assert.Equal(57D, Dec(Value(first, "DerivedHourlyValueData", "CO2", "AdjustedHourlyValue")))       ' F-11: 5.7E-7 * 10 * 1.0E7
        Assert.Equal(0.322D, Dec(Value(first, "DerivedHourlyValueData", "NOXR", "AdjustedHourlyValue")))   ' 19-6: 1.194E-7 * 150 * 1800 * 100 / 10
        Assert.Equal(178.9D, Dec(Value(first, "DerivedHourlyValueData", "NOX", "AdjustedHourlyValue")))   ' NOx rate * heat input

        ' The hour the SO2 monitor was down: with less than 720 quality-assured hours the initial
        ' procedure (MODC 07) reports the average of the hours before (223) and after (225), and
        ' the SO2 mass rate follows from it.
        Dim missing As XElement = Hour(doc, PlantFixture.MissingSO2Hour)
        Assert.Equal("07", Value(missing, "MonitorHourlyValueData", "SO2C", "MODCCode"))
        Assert.Equal("", Value(missing, "MonitorHourlyValueData", "SO2C", "UnadjustedHourlyValue"))
        Assert.Equal(224D, Dec(Value(missing, "MonitorHourlyValueData", "SO2C", "AdjustedHourlyValue")))
        Assert.Equal(97.1D, Dec(Value(missing, "MonitorHourlyValueData", "SO2C", "PercentAvailable")))     ' 34 of 35 hours since the MDP start
        Assert.Equal(371.8D, Dec(Value(missing, "DerivedHourlyValueData", "SO2", "AdjustedHourlyValue")))
        Assert.Equal("01", Value(missing, "MonitorHourlyValueData", "FLOW", "MODCCode"))

        Assert.Equal(72D, Summary(doc, "OPTIME"))
        Assert.Equal(4104D, Summary(doc, "CO2M"))
        Assert.Equal(0.322D, Summary(doc, "NOXR"))
    End Sub

    <Fact>
    Public Sub AnO2DiluentTurbineGetsNOxRateHeatInputAndNOxMassEveryHour()
        O2DiluentTurbine.Write(mPlant)
        Dim doc As XDocument = RunQuarter()

        Dim operating = doc.Root.Elements("HourlyOperatingData").Where(Function(h) h.Element("OperatingTime").Value <> "0").ToList()
        Assert.Equal(PlantFixture.OpHours, operating.Count)
        For Each hod As XElement In operating
            Assert.Equal(0.057D, Dec(Value(hod, "DerivedHourlyValueData", "NOXR", "AdjustedHourlyValue")))   ' F-5: 1.194E-7 * 18 * 8710 * 20.9 / (20.9 - 14)
            Assert.Equal(1023.4D, Dec(Value(hod, "DerivedHourlyValueData", "HI", "AdjustedHourlyValue")))    ' F-18: 3.0E7 * 90 / (100 * 8710) * (20.9 - 14) / 20.9
            Assert.Equal(58.3D, Dec(Value(hod, "DerivedHourlyValueData", "NOX", "AdjustedHourlyValue")))     ' F-24A: 0.057 * 1023.4
        Next
    End Sub

    <Fact>
    Public Sub AnO2DiluentTurbineWithABypassStackTakesTheBypassReadingsInItsHours()
        O2DiluentTurbine.Write(mPlant)
        ' The unit exhausts through the bypass stack from 12:00 to 23:00 on the first day (the
        ' daily calibrations, at 08:00, find the main stack online).
        O2DiluentTurbine.AddBypassStack(mPlant, Function(h) h >= 12 AndAlso h < 24)
        Dim doc As XDocument = RunQuarter()

        Dim bypass As XElement = Hour(doc, PlantFixture.Quarter.AddHours(15))
        Assert.Equal("210", Value(bypass, "DerivedHourlyValueData", "NOXR", "MonitoringSystemID"))
        Assert.Equal(0.074D, Dec(Value(bypass, "DerivedHourlyValueData", "NOXR", "AdjustedHourlyValue")))   ' F-5: 1.194E-7 * 20 * 8710 * 20.9 / (20.9 - 15)
        Assert.Equal(875.1D, Dec(Value(bypass, "DerivedHourlyValueData", "HI", "AdjustedHourlyValue")))     ' F-18: 3.0E7 * 90 / (100 * 8710) * (20.9 - 15) / 20.9
        Assert.Equal(64.8D, Dec(Value(bypass, "DerivedHourlyValueData", "NOX", "AdjustedHourlyValue")))     ' F-24A: 0.074 * 875.1
        Dim main As XElement = Hour(doc, PlantFixture.Quarter.AddHours(30))
        Assert.Equal("200", Value(main, "DerivedHourlyValueData", "NOXR", "MonitoringSystemID"))
        Assert.Equal(0.057D, Dec(Value(main, "DerivedHourlyValueData", "NOXR", "AdjustedHourlyValue")))
    End Sub

    <Fact>
    Public Sub MissingFlowTakesTheLoadRangeAverageIntoTheDerivedValues()
        ' Flow rises by 1.0E5 scfh an hour; hours 40 and 41 are down. Load alternates between two
        ' load ranges (100 MW even hours, 150 MW odd hours).
        mPlant.WriteValues(PlantFixture.PidFlow, PlantFixture.OpHours, Function(h) If(h = 40 OrElse h = 41, CType(Nothing, Decimal?), 10000000D + h * 100000D),
                           Function(h) If(h = 40 OrElse h = 41, MCFunctions.MCEnum.MC_PrimaryMalf, 0))
        Dim doc As XDocument = RunQuarter()

        ' The initial procedure for a load-based parameter: the average of the earlier hours of the
        ' same load range (even hours 0..38, odd hours 1..39).
        Dim down1 As XElement = Hour(doc, PlantFixture.Quarter.AddHours(40))
        Dim down2 As XElement = Hour(doc, PlantFixture.Quarter.AddHours(41))
        Assert.Equal("07", Value(down1, "MonitorHourlyValueData", "FLOW", "MODCCode"))
        Assert.Equal(11900000D, Dec(Value(down1, "MonitorHourlyValueData", "FLOW", "AdjustedHourlyValue")))
        Assert.Equal(12000000D, Dec(Value(down2, "MonitorHourlyValueData", "FLOW", "AdjustedHourlyValue")))
        Assert.Equal(95.1D, Dec(Value(down2, "MonitorHourlyValueData", "FLOW", "PercentAvailable")))       ' 40 of 42 hours
        ' Heat input and SO2 mass rate of the hour use the substituted flow.
        Assert.Equal(661.1D, Dec(Value(down1, "DerivedHourlyValueData", "HI", "AdjustedHourlyValue")))
        Assert.Equal(454.3D, Dec(Value(down1, "DerivedHourlyValueData", "SO2", "AdjustedHourlyValue")))  ' 1.66E-7 * 230 * 1.19E7
        Assert.Equal("01", Value(Hour(doc, PlantFixture.Quarter.AddHours(42)), "MonitorHourlyValueData", "FLOW", "MODCCode"))
    End Sub

    <Fact>
    Public Sub ANegativeSO2ReadingIsReportedAsZero()
        ' The SO2 monitor reads -5 ppm at 03:00.
        mPlant.WriteValues(PlantFixture.PidSO2, PlantFixture.OpHours, Function(h) If(h = 3, -5D, 190D + h), Function(h) 0)
        Dim doc As XDocument = RunQuarter()

        Dim negative As XElement = Hour(doc, PlantFixture.Quarter.AddHours(3))
        Assert.Equal("21", Value(negative, "MonitorHourlyValueData", "SO2C", "MODCCode"))
        Assert.Equal(0D, Dec(Value(negative, "MonitorHourlyValueData", "SO2C", "UnadjustedHourlyValue")))
        Assert.Equal(0D, Dec(Value(negative, "MonitorHourlyValueData", "SO2C", "AdjustedHourlyValue")))
    End Sub

    <Fact>
    Public Sub SummariesAddTheHourlyValuesWeightedByOperatingTime()
        ' Hour 5 is a half hour of operation.
        mPlant.WriteValues(PlantFixture.PidOpTime, PlantFixture.QuarterHours, Function(h) If(h = 5, 0.5D, If(h < PlantFixture.OpHours, 1D, 0D)), Function(h) 0)
        Dim doc As XDocument = RunQuarter()

        Dim hours = doc.Root.Elements("HourlyOperatingData").Where(Function(h) Dec(h.Element("OperatingTime").Value) > 0).ToList()
        Dim weighted As Func(Of String, Decimal) = Function(p) hours.Sum(Function(h) Dec(h.Element("OperatingTime").Value) * Dec(Value(h, "DerivedHourlyValueData", p, "AdjustedHourlyValue")))
        Assert.Equal(72D, Summary(doc, "OPTIME"))       ' operating hours
        Assert.Equal(71.5D, Summary(doc, "OPMASS"))     ' operating time
        Assert.Equal(Math.Round(weighted("HI"), 0, MidpointRounding.AwayFromZero), Summary(doc, "HIT"))
        Assert.Equal(Math.Round(weighted("CO2"), 1, MidpointRounding.AwayFromZero), Summary(doc, "CO2M"))
        Assert.Equal(Math.Round(weighted("SO2") / 2000D, 1, MidpointRounding.AwayFromZero), Summary(doc, "SO2M"))
        Assert.Equal(Math.Round(weighted("NOX") / 2000D, 1, MidpointRounding.AwayFromZero), Summary(doc, "NOXM"))
        ' The NOx rate is the plain average of the hourly rates.
        Assert.Equal(0.322D, Summary(doc, "NOXR"))
        Assert.Equal("YearToDateTotal", doc.Root.Elements("SummaryValueData").First().Elements().Last().Name.LocalName)
        Assert.Equal(Summary(doc, "HIT"), Dec(doc.Root.Elements("SummaryValueData").Single(Function(s) s.Element("ParameterCode").Value = "HIT").Element("YearToDateTotal").Value))
    End Sub

    <Fact>
    Public Sub TheSecondQuarterCountsTheLikeKindAnalyzerHoursOfTheFirstQuartersOfficialFile()
        ' The official file of the first quarter: 5 operating hours whose SO2 was measured by a
        ' like-kind analyzer (MODC 17).
        Dim q1 As New Emissions With {.ORISCode = "1234", .Year = "2020", .Quarter = QuarterType.Quarter1, .Version_ = Emissions.EmissionsSchemaVersionType_.V18}
        For h As Integer = 0 To 4
            Dim hod As New HourlyOperatingData With {.UnitStackPipeID_ = "1", .DateHour_ = PlantFixture.Quarter.AddHours(h), .OperatingTime_ = 1D}
            hod.MonitorHourlyValueData.Add(New MonitorHourlyValueData With {
                .ParameterCode = MonitorHourlyParameterCodeType.SO2C, .MODCCode = MODCCodeType.Item17})
            q1.HourlyOperatingData.Add(hod)
        Next
        q1.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = "1", .ParameterCode = SummaryValueParameterCodeType.OPTIME})
        Dim options As InputOptions = mPlant.Options()
        Directory.CreateDirectory(options.BreezeOfficialDataFolder)
        Assert.True(New EmissionsWrapper(q1).WriteToFile(Path.Combine(options.BreezeOfficialDataFolder, "2020Q1.xml")))

        options.FirstDateInQuarter = New Date(2020, 4, 1)
        Using em As New Main()
            em.InputOptions = options
            Assert.True(em.Step01_LoadCedarDI() And em.Step02_LoadMonPlan() And em.Step03_VerifyInputOptions())
            Assert.True(em.Step35_CheckCumulativeAnnualLKHours())
        End Using
        Assert.False(mPlant.HasMessage("BEM-0932"))
        Assert.Contains("SO2 ppm has been measured with a like-kind analyzer for 5 hours in 2020 (0 hours in Q2).", mPlant.Messages.Single(Function(m) m.SourceLocation = "BEM-0924").BasicText)
    End Sub

    <Fact>
    Public Sub ARerunQuarterDoesNotCountItsOwnOfficialFileAsAPriorQuarter()
        ' Official files of the first quarter (5 like-kind hours) and of the quarter run again (3).
        Dim options As InputOptions = mPlant.Options()
        Directory.CreateDirectory(options.BreezeOfficialDataFolder)
        For Each q As Integer In {1, 2}
            Dim official As New Emissions With {.ORISCode = "1234", .Year = "2020", .Quarter = If(q = 1, QuarterType.Quarter1, QuarterType.Quarter2), .Version_ = Emissions.EmissionsSchemaVersionType_.V18}
            For h As Integer = 0 To If(q = 1, 4, 2)
                Dim hod As New HourlyOperatingData With {.UnitStackPipeID_ = "1", .DateHour_ = New Date(2020, q * 3 - 2, 1).AddHours(h), .OperatingTime_ = 1D}
                hod.MonitorHourlyValueData.Add(New MonitorHourlyValueData With {
                    .ParameterCode = MonitorHourlyParameterCodeType.SO2C, .MODCCode = MODCCodeType.Item17})
                official.HourlyOperatingData.Add(hod)
            Next
            official.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = "1", .ParameterCode = SummaryValueParameterCodeType.OPTIME})
            Assert.True(New EmissionsWrapper(official).WriteToFile(Path.Combine(options.BreezeOfficialDataFolder, "2020Q" & q & ".xml")))
        Next

        options.FirstDateInQuarter = New Date(2020, 4, 1)
        Using em As New Main()
            em.InputOptions = options
            Assert.True(em.Step01_LoadCedarDI() And em.Step02_LoadMonPlan() And em.Step03_VerifyInputOptions())
            Assert.True(em.Step35_CheckCumulativeAnnualLKHours())
        End Using
        Assert.Contains("for 5 hours in 2020 (0 hours in Q2)", mPlant.Messages.Single(Function(m) m.SourceLocation = "BEM-0924").BasicText)
    End Sub

    ' Adds the MATS SO2 rate method (SO2RH by CEM, with the given end) and its open-ended
    ' formula 19-6 to the plan, and the MATS operating code's parameter; returns that parameter.
    Private Function AddMATSSO2RateMethod(methodEnd As String) As Integer
        Dim planFile As String = Path.Combine(mPlant.Root, "plan.xml")
        File.WriteAllText(planFile, File.ReadAllText(planFile).Replace("<MonitoringFormulaData><FormulaID>F01<",
            "<MonitoringMethodData><ParameterCode>SO2RH</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>" & methodEnd & "</MonitoringMethodData>" &
            "<MonitoringFormulaData><FormulaID>F09</FormulaID><ParameterCode>SO2RH</ParameterCode><FormulaCode>19-6</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData><MonitoringFormulaData><FormulaID>F01<"))
        Const pidCode As Integer = 140720001
        mPlant.AddParams(pidCode)
        mPlant.AddConfig({"UNIT.MATSSUSDFLAG", "1-407-2-00-01"})
        Return pidCode
    End Function

    <Fact>
    Public Sub AUnitReportingMATSGetsItsSO2RateAndStartupAndShutdownHours()
        ' The unit also reports its MATS SO2 rate (SO2RH by CEM, formula 19-6); its MATS operating
        ' code reads start-up in hour 0 and shutdown in hour 71.
        Dim pidCode As Integer = AddMATSSO2RateMethod("")
        mPlant.WriteValues(pidCode, PlantFixture.OpHours, Function(h) If(h = 0, 3D, If(h = 71, 4D, 1D)), Function(h) 0)
        Dim doc As XDocument = RunQuarter()
        Assert.Equal("U", Hour(doc, PlantFixture.Quarter).Element("MATSStartupShutdownFlag").Value)
        Assert.Equal("", Hour(doc, PlantFixture.Quarter.AddHours(1)).Element("MATSStartupShutdownFlag").Value)
        Assert.Equal("D", Hour(doc, PlantFixture.Quarter.AddHours(71)).Element("MATSStartupShutdownFlag").Value)
        ' 19-6: 1.66E-7 * 191 ppm * 1800 * 100 / 10 % CO2 = 0.571 lb/mmBtu.
        Dim mats As XElement = Hour(doc, PlantFixture.Quarter.AddHours(1)).Element("MATSDerivedHourlyValueData")
        Assert.Equal("SO2RH", mats.Element("ParameterCode").Value)
        Assert.Equal(0.571D, Decimal.Parse(mats.Element("UnadjustedHourlyValue").Value, NumberStyles.Float, CultureInfo.InvariantCulture))
        Assert.Equal("36", mats.Element("MODCCode").Value)
    End Sub

    <Fact>
    Public Sub AMATSMethodEndingBeforeItsFormulaStillGetsItsHours()
        ' The MATS SO2 method (SO2RH by CEM) ends at 23:00 on the second day; its formula 19-6 is
        ' open-ended.
        Dim pidCode As Integer = AddMATSSO2RateMethod("<EndDate>2020-01-02</EndDate><EndHour>23</EndHour>")
        mPlant.WriteValues(pidCode, PlantFixture.OpHours, Function(h) 1D, Function(h) 0)
        Dim doc As XDocument = RunQuarter()
        ' 19-6: 1.66E-7 * 191 ppm * 1800 * 100 / 10 % CO2 = 0.571 lb/mmBtu.
        Dim mats As XElement = Hour(doc, PlantFixture.Quarter.AddHours(1)).Element("MATSDerivedHourlyValueData")
        Assert.Equal(0.571D, Decimal.Parse(mats.Element("UnadjustedHourlyValue").Value, NumberStyles.Float, CultureInfo.InvariantCulture))
        Assert.Equal("36", mats.Element("MODCCode").Value)
    End Sub

    <Fact>
    Public Sub StepsStopWhenTheirInputIsMissingOrTheFileExists()
        Using em As New Main()
            em.InputOptions = mPlant.Options()
            ' The configuration needs the plan of Step02.
            Assert.False(em.Step05_LoadBreezeHourlyConfig())
            Assert.True(mPlant.HasMessage("BEM-0039"))

            ' An existing emissions file is not overwritten.
            Directory.CreateDirectory(Path.GetDirectoryName(em.InputOptions.EmissionsFile))
            File.WriteAllText(em.InputOptions.EmissionsFile, "earlier run")
            Assert.False(em.Step39_WriteRecordsToXMLFile(em.InputOptions.EmissionsFile, Nothing))
            Assert.True(mPlant.HasMessage("BEM-0072"))
            Assert.Equal("earlier run", File.ReadAllText(em.InputOptions.EmissionsFile))
        End Using
    End Sub
End Class
