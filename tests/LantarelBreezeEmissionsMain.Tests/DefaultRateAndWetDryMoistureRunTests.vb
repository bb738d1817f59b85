Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq
Imports O2DiluentTurbine

''' <summary>
''' The emissions run of two units on the fixture's host folder, each with a plan and host data of
''' its own (two days of operation, flow 4.0E7 scfh): a gas unit whose SO2 is the plan's default
''' rate times the hourly heat input (F-23), and a unit whose moisture comes from its wet and dry
''' O2 analyzers (method MWD, F-31) and whose heat input F-16 takes that moisture.
''' </summary>
<Collection("Host")>
Public Class DefaultRateAndWetDryMoistureRunTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh fixture, since xUnit builds a new instance per test; Dispose releases
    ''' it.
    ''' </summary>
    Private ReadOnly mPlant As New PlantFixture()
    ''' <summary>Two days: the CO2 analyzer of a CO2 system is calibrated each day.</summary>
    Private Const OpHours As Integer = 48
    ''' <summary>
    ''' PidCO2 reuses the fixture's CO2 ID; PidO2Wet and PidF23Time are series that only the tests
    ''' naming them in WritePlant's pids register.
    ''' </summary>
    Private Const PidCO2 As Integer = PlantFixture.PidCO2, PidO2Wet As Integer = 130620001, PidF23Time As Integer = 160120001
    ''' <summary>The hour whose wet O2 analyzer was down.</summary>
    Private Const MissingWetO2Hour As Integer = 20

    Public Sub Dispose() Implements IDisposable.Dispose
        mPlant.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a whole plan for ORIS 1234, unit 1, with the caller's records after the capacity
    ''' record; CO2 and flow spans, load data, CO2 system 300 on A03 and flow system 400 with its
    ''' component A04 are always added, but component A03 is not, so each caller supplies it with
    ''' the wet or dry basis it needs.
    ''' </summary>
    Private Shared Function Plan(ByVal ParamArray records As String()) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
            "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
            "<UnitCapacityData><MaximumHourlyHeatInputCapacity>5000</MaximumHourlyHeatInputCapacity><BeginDate>2019-01-01</BeginDate></UnitCapacityData>" &
            String.Concat(records) &
            Tag("MonitoringSpanData", Field("ComponentTypeCode", "CO2"), Field("SpanScaleCode", "H"), Field("MPCValue", "20"), Field("SpanValue", "20"), Field("FullScaleRange", "20"), Field("SpanUnitsOfMeasureCode", "PCT")) &
            Tag("MonitoringSpanData", Field("ComponentTypeCode", "FLOW"), Field("SpanScaleCode", "H"), Field("MPFValue", "60000000"), Field("SpanValue", "60000000"),
                Field("FlowSpanValue", "60000000"), Field("FlowFullScaleRange", "65000000"), Field("SpanUnitsOfMeasureCode", "SCFH")) &
            Tag("MonitoringLoadData", Field("MaximumLoadValue", "200"), Field("MaximumLoadUnitsOfMeasureCode", "MW"), Field("LowerOperationBoundary", "20"),
                Field("UpperOperationBoundary", "200"), Field("NormalLevelCode", "H")) &
            MonSystem("300", "CO2", "A03") & MonSystem("400", "FLOW", "A04") & Component("A04", "FLOW", "W") &
            "</UnitData></MonitoringLocationData></MonitoringPlan>"
    End Function

    Private Shared Function Method(ByVal parameter As String, ByVal code As String) As String
        ' Only CEM and MWD methods get the substitute data code SPTS; F23 and any other method
        ' carry none.
        Return Tag("MonitoringMethodData", Field("ParameterCode", parameter), Field("MonitoringMethodCode", code), If(code = "CEM" OrElse code = "MWD", Field("SubstituteDataCode", "SPTS"), ""))
    End Function

    ''' <summary>A plan default with its units and source, as the plan format carries them.</summary>
    Private Shared Function PlanDefault(ByVal parameter As String, ByVal value As String, ByVal units As String, ByVal purpose As String, ByVal fuel As String) As String
        Return Tag("MonitoringDefaultData", Field("ParameterCode", parameter), Field("DefaultValue", value), Field("DefaultUnitsOfMeasureCode", units),
                   Field("DefaultPurposeCode", purpose), Field("FuelCode", fuel), Field("DefaultSourceCode", "DEF"))
    End Function

    ''' <summary>
    ''' Writes the plan, the Breeze configuration (unit, CO2 and flow items and the unit's own), the
    ''' operating time, load, CO2 and flow of two days, and each day's daily calibrations at 08:00.
    ''' </summary>
    Private Sub WritePlant(ByVal planXml As String, ByVal co2 As Func(Of Integer, Decimal), ByVal pids As Integer(), ByVal ParamArray unitConfig As String()())
        ' Overwrites any plan the fixture wrote before.
        File.WriteAllText(Path.Combine(mPlant.Root, "plan.xml"), planXml)
        ' Registers the fixture's base series plus the caller's pids; the flow interference series
        ' goes on list 75IntfCheck and CO2, flow and both O2 series on 75Cal, so the daily records
        ' written below apply to them.
        mPlant.WriteTable("params", {PlantFixture.PidOpTime, PlantFixture.PidLoad, PidCO2, PlantFixture.PidFlow, PlantFixture.PidFlowIntf}.Concat(pids).Select(Function(p) "PID=" & p & vbTab & "Name=P" & p & vbTab & "IntervalType=h" &
            If(p = PlantFixture.PidFlowIntf, vbTab & "Lists=75IntfCheck", If(p = PidCO2 OrElse p = PlantFixture.PidFlow OrElse p = PidO2 OrElse p = PidO2Wet, vbTab & "Lists=75Cal", ""))).ToArray())
        ' Items shared by both units; the unit-specific items in unitConfig follow them.
        Dim config As String()() = {({"UNIT.TIME", "1-405-2-00-01"}), ({"UNIT.LOAD", "1-406-2-00-01"}),
            ({"CO2.VMC", "1-303-2-00-01"}), ({"CO2.CID", "A03"}), ({"CO2.MID", "300"}), ({"CO2.MDPSTART", "2020-01-01"}),
            ({"FLOW.VMC", "1-304-2-00-01"}), ({"FLOW.CID", "A04"}), ({"FLOW.MID", "400"}), ({"FLOW.BIAS", "1.000"}), ({"FLOW.MDPSTART", "2020-01-01"})}
        ' Item IDs run from 1 through both lists in order, and each name is prefixed with the
        ' six-digit ORIS code and the unit, so "UNIT.TIME" becomes 001234.1.UNIT.TIME.
        mPlant.WriteTable("breezeecmps", config.Concat(unitConfig).Select(Function(c, i) "ID=" & (i + 1) & vbTab & "ItemName=001234.1." & c(0) & vbTab & "DataSource=" & c(1)).ToArray())
        ' Operating time covers the whole quarter, 1 in the first 48 hours and 0 after, so the
        ' other series need values only for the operating hours.
        mPlant.WriteValues(PlantFixture.PidOpTime, PlantFixture.QuarterHours, Function(h) If(h < OpHours, 1D, 0D), Function(h) 0)
        mPlant.WriteValues(PlantFixture.PidLoad, OpHours, Function(h) 100D, Function(h) 0)
        mPlant.WriteValues(PidCO2, OpHours, Function(h) co2(h), Function(h) 0)
        mPlant.WriteValues(PlantFixture.PidFlow, OpHours, Function(h) 40000000D, Function(h) 0)
        Dim tests As New List(Of String)
        ' One set of calibrations per day: 48 \ 24 gives days 0 and 1, each at 08:00.
        For day As Integer = 0 To OpHours \ 24 - 1
            Dim at As Date = PlantFixture.Quarter.AddDays(day).AddHours(8)
            ' Each record's ID is the list's count plus one, so IDs run 1, 2, 3 and on in writing
            ' order.
            tests.Add(DailyCal(tests.Count + 1, at, PidCO2, "A03", "HIGH", "20", {"0", "0.1"}, {"18", "18.2"}, "CO2,BALN"))
            tests.Add(DailyCal(tests.Count + 1, at, PlantFixture.PidFlow, "A04", "HIGH", "60000000", {"0", "100000"}, {"30000000", "30200000"}, Nothing))
            tests.Add(DailyCal(tests.Count + 1, at, PlantFixture.PidFlowIntf, "A04", "INTFCHECK", "60000000", {"0", "0"}, {"30000000", "30000000"}, Nothing))
            ' Dry and wet O2 calibrations are written only for a unit that registered the wet O2
            ' series.
            If pids.Contains(PidO2Wet) Then
                tests.Add(DailyCal(tests.Count + 1, at, PidO2, "A05", "HIGH", "25", {"0", "0.1"}, {"21", "21.1"}, "O2,BALN"))
                tests.Add(DailyCal(tests.Count + 1, at, PidO2Wet, "A06", "HIGH", "25", {"0", "0.1"}, {"21", "21.1"}, "O2,BALN"))
            End If
        Next
        mPlant.WriteTable("dailyqa", tests.ToArray())
    End Sub

    Private Shared Function Derived(ByVal hod As XElement, ByVal parameter As String) As XElement
        ' Single throws if the hour lacks the parameter's derived record or has two.
        Return hod.Elements("DerivedHourlyValueData").Single(Function(d) d.Element("ParameterCode").Value = parameter)
    End Function

    <Fact>
    Public Sub AGasUnitBySO2DefaultRateReportsSO2FromItsHeatInputEveryHour()
        ' SO2 by F-23 from the plan's default rate for pipeline gas (0.0006 lb/mmBtu, units and
        ' source given); heat input by F-15 from wet CO2 (9 to 12 %) and flow, Fc 1040.
        WritePlant(Plan("<UnitFuelData><FuelCode>PNG</FuelCode><IndicatorCode>P</IndicatorCode><BeginDate>2019-01-01</BeginDate></UnitFuelData>",
                        Method("SO2", "F23"), Method("CO2", "CEM"), Method("HI", "CEM"),
                        AppendixDERunTests.Formula("F01", "SO2", "F-23"), AppendixDERunTests.Formula("F04", "", "F-11"), AppendixDERunTests.Formula("F05", "HI", "F-15"),
                        PlanDefault("SO2R", "0.0006", "LBMMBTU", "F23", "PNG"), Component("A03", "CO2", "W")),
                   Function(h) 9D + h Mod 4, {PidF23Time}, ({"UNIT.FCFACTOR", "1040"}), ({"SO2RATEF23(PNG).TIME", "1-601-2-00-01"}))
        mPlant.WriteValues(PidF23Time, OpHours, Function(h) 1D, Function(h) 0)
        Dim doc As XDocument = AppendixDERunTests.RunQuarter(mPlant, mPlant.Options().BreezeOfficialDataFolder)

        ' Hour 3: 4.0E7 * 12 / 100 / 1040 = 4615.4 mmBtu/h, and 0.0006 * 4615.4 = 2.8 lb/h.
        Assert.Equal(4615.4D, AppendixDERunTests.Dec(Derived(AppendixDERunTests.Hour(doc, 3), "HI"), "AdjustedHourlyValue"))
        ' CO2 cycles 9, 10, 11, 12 % by h Mod 4, so hour 3 has the highest, 12 %.
        Assert.Equal(2.8D, AppendixDERunTests.Dec(Derived(AppendixDERunTests.Hour(doc, 3), "SO2"), "AdjustedHourlyValue"))
        ' Sums the reported hourly SO2 so the quarter's SO2M can be checked as that total in tons.
        Dim total As Decimal = 0D
        For h As Integer = 0 To OpHours - 1
            Dim so2 As XElement = Derived(AppendixDERunTests.Hour(doc, h), "SO2")
            ' Each hour's SO2 must equal the default rate times that hour's reported heat input,
            ' rounded half away from zero to one place; CO2 9 % gives 4.0E7 * 9 / 100 / 1040 =
            ' 3461.5 and 0.0006 * 3461.5 = 2.1.
            Assert.Equal(Math.Round(0.0006D * AppendixDERunTests.Dec(Derived(AppendixDERunTests.Hour(doc, h), "HI"), "AdjustedHourlyValue"), 1, MidpointRounding.AwayFromZero), AppendixDERunTests.Dec(so2, "AdjustedHourlyValue"))
            Assert.Equal("F01", so2.Element("FormulaIdentifier").Value)
            total += AppendixDERunTests.Dec(so2, "AdjustedHourlyValue")
        Next
        ' The quarter's SO2 mass in tons: 6 * (2.1 + 2.3 + 2.5 + 2.8) lb / 2000.
        Assert.Equal(Math.Round(total / 2000D, 1, MidpointRounding.AwayFromZero),
                     AppendixDERunTests.Dec(doc.Root.Elements("SummaryValueData").Single(Function(s) s.Element("ParameterCode").Value = "SO2M"), "CurrentReportingPeriodTotal"))
    End Sub

    <Fact>
    Public Sub AUnitWithWetAndDryO2GetsItsMoistureAndF16HeatInputEveryHour()
        ' Dry O2 6.0 %, wet O2 5.4, 5.3 and 5.2 % in turn; the wet analyzer is down at 20:00.
        ' Heat input by F-16 from dry CO2 (10 %), flow and the moisture, Fc 1800.
        WritePlant(Plan(Method("CO2", "CEM"), Method("HI", "CEM"), Method("H2O", "MWD"),
                        AppendixDERunTests.Formula("F04", "", "F-11"), AppendixDERunTests.Formula("F05", "HI", "F-16"), AppendixDERunTests.Formula("F06", "H2O", "F-31"),
                        PlanDefault("H2OX", "15.0", "PCT", "MD", "NFS"), Component("A03", "CO2", "D"), Component("A05", "O2", "D"), Component("A06", "O2", "W"),
                        MonSystem("600", "H2O", "A05", "A06"), Tag("MonitoringSpanData", Field("ComponentTypeCode", "O2"), Field("SpanScaleCode", "H"), Field("MPCValue", "25"),
                                                                    Field("SpanValue", "25"), Field("FullScaleRange", "25"), Field("SpanUnitsOfMeasureCode", "PCT"))),
                   Function(h) 10D, {PidO2, PidO2Wet}, ({"UNIT.FCFACTOR", "1800"}),
                   ({"O2DRY.VMC", "1-305-2-00-01"}), ({"O2DRY.CID", "A05"}), ({"O2WET.VMC", "1-306-2-00-01"}), ({"O2WET.CID", "A06"}),
                   ({"MOISTURE.VMC", "1-305-2-00-01"}), ({"MOISTURE.MID", "600"}), ({"MOISTURE.MDPSTART", "2020-01-01"}))
        ' Wet O2 cycles 5.4, 5.3, 5.2 % by h Mod 3.
        Dim wet As Func(Of Integer, Decimal) = Function(h) 5.4D - (h Mod 3) * 0.1D
        mPlant.WriteValues(PidO2, OpHours, Function(h) 6D, Function(h) 0)
        ' Hour 20 has no wet O2 value and status MC_PrimaryMalf, so the run has to substitute its
        ' moisture.
        mPlant.WriteValues(PidO2Wet, OpHours, Function(h) If(h = MissingWetO2Hour, CType(Nothing, Decimal?), wet(h)), Function(h) If(h = MissingWetO2Hour, MCFunctions.MCEnum.MC_PrimaryMalf, 0))
        Dim doc As XDocument = AppendixDERunTests.RunQuarter(mPlant, mPlant.Options().BreezeOfficialDataFolder)

        For h As Integer = 0 To OpHours - 1
            Dim h2o As XElement = Derived(AppendixDERunTests.Hour(doc, h), "H2O")
            ' The F06 identifier is expected in every hour, the substituted one included.
            Assert.Equal("F06", h2o.Element("FormulaIdentifier").Value)
            Dim moisture As Decimal = AppendixDERunTests.Dec(h2o, "AdjustedHourlyValue")
            ' The missing hour has no wet reading to check against; its substituted moisture is
            ' checked after the loop.
            If h <> MissingWetO2Hour Then
                ' F-31 from dry 6.0 %: wet 5.4 gives 10.0 %, 5.3 gives 11.7 % and 5.2 gives 13.3
                ' %.
                Assert.Equal(Math.Round((6D - wet(h)) / 6D * 100D, 1, MidpointRounding.AwayFromZero), moisture)
                Assert.Equal("01", h2o.Element("MODCCode").Value)
            End If
            Dim hi As XElement = Derived(AppendixDERunTests.Hour(doc, h), "HI")
            ' F-16 takes the hour's reported moisture, substituted or not; with 10.0 %, 4.0E7 /
            ' 1800 * 10 / 100 * 90 / 100 = 2000.0 mmBtu/h.
            Assert.Equal(Math.Round(40000000D / 1800D * 10D / 100D * (100D - moisture) / 100D, 1, MidpointRounding.AwayFromZero), AppendixDERunTests.Dec(hi, "AdjustedHourlyValue"))
            Assert.Equal("F05", hi.Element("FormulaIdentifier").Value)
        Next
        ' The missing hour: the initial procedure's average of the hours before (11.7 %) and
        ' after (10.0 %), and heat input 2.0E6 / 90 * (100 - 10.9) / 100 = 1980.0.
        Dim missing As XElement = Derived(AppendixDERunTests.Hour(doc, MissingWetO2Hour), "H2O")
        ' The neighbours are hour 19 (19 Mod 3 = 1, wet 5.3) and hour 21 (21 Mod 3 = 0, wet 5.4);
        ' their mean of 10.85 rounds to 10.9.
        Assert.Equal("07", missing.Element("MODCCode").Value)
        Assert.Equal(10.9D, AppendixDERunTests.Dec(missing, "AdjustedHourlyValue"))
        Assert.Equal(1980D, AppendixDERunTests.Dec(Derived(AppendixDERunTests.Hour(doc, MissingWetO2Hour), "HI"), "AdjustedHourlyValue"))
    End Sub
End Class
