Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Imports Lantarel.Breeze.XmlMonPlan
Imports O2DiluentTurbine

''' <summary>
''' Data preparation cases on plans of the O2-diluent turbine of O2DiluentTurbine.
''' </summary>
<Collection("Host")>
Public Class DataPrepFaultTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh fixture, since xUnit builds a new instance of the class for every
    ''' test; Dispose releases it when the test ends.
    ''' </summary>
    Private ReadOnly mPlant As New PlantFixture()
    ''' <summary>
    ''' Host parameter ID of the wet O2 analyzer's hourly series; it is registered in params.txt
    ''' before values and calibrations are written under it.
    ''' </summary>
    Private Const PidO2Wet As Integer = 130620001

    Public Sub Dispose() Implements IDisposable.Dispose
        mPlant.Dispose()
    End Sub

    <Fact>
    Public Sub NOxMassByF26BTakesTheHourlyMoistureFromWetAndDryO2()
        ' NOx by CEM (system NOXC 200) with F-26B; moisture from dry O2 14.0 % and wet O2 12.6 %
        ' (MWD, F-31): 10.0 %.
        O2DiluentTurbine.Write(mPlant)
        ' The NOx rate CEM method becomes a NOx mass CEM method, and every other NOXR method or
        ' formula record is then dropped, so no NOx rate is left to compute.
        Dim planFile As String = Path.Combine(mPlant.Root, "plan.xml")
        Dim plan As String = File.ReadAllText(planFile).Replace("<ParameterCode>NOXR</ParameterCode><MonitoringMethodCode>CEM", "<ParameterCode>NOX</ParameterCode><MonitoringMethodCode>CEM")
        ' The pattern ((?!</\1>).)* stops at the record's own closing tag, so one match never runs
        ' across records to reach a NOXR further on; with default options the dot does not match a
        ' line break, so only records written on one line are removed.
        plan = Regex.Replace(plan, "<(MonitoringMethodData|MonitoringFormulaData)>((?!</\1>).)*NOXR((?!</\1>).)*</\1>", "")
        ' Only formula codes are swapped, so the formula IDs stay the plan's own; the NOx system's
        ' type becomes NOXC to go with the concentration reading.
        File.WriteAllText(planFile, plan.Replace("F-24A", "F-26B").Replace(">200</MonitoringSystemID><SystemTypeCode>NOX<", ">200</MonitoringSystemID><SystemTypeCode>NOXC<"))
        ' Moisture moves from the default method (MDF) to wet and dry O2 (MWD), which carries a
        ' substitute data code as a CEM method does.
        mPlant.EditPlan("<MonitoringMethodCode>MDF</MonitoringMethodCode>", "<MonitoringMethodCode>MWD</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode>")
        ' Adds what MWD reads: an F-31 formula for H2O, the wet O2 component A06, system 600
        ' pairing dry A05 with wet A06, and an H2OX default of purpose MD.
        mPlant.EditPlan("</UnitData>", AppendixDERunTests.Formula("F06", "H2O", "F-31") & Component("A06", "O2", "W") & MonSystem("600", "H2O", "A05", "A06") &
                 Tag("MonitoringDefaultData", Field("ParameterCode", "H2OX"), Field("DefaultValue", "15.0"), Field("DefaultUnitsOfMeasureCode", "PCT"),
                     Field("DefaultPurposeCode", "MD"), Field("FuelCode", "NFS"), Field("DefaultSourceCode", "DEF")) & "</UnitData>")
        ' List 75Cal places the wet O2 series under the daily calibrations appended below.
        File.AppendAllLines(Path.Combine(mPlant.DataFolder(1), "params.txt"), {"PID=" & PidO2Wet & vbTab & "Name=P" & PidO2Wet & vbTab & "IntervalType=h" & vbTab & "Lists=75Cal"})
        ' The NOXRATE items are removed from the configuration, because the plan no longer has a
        ' NOx rate method.
        mPlant.WriteTable("breezeecmps", File.ReadAllLines(Path.Combine(mPlant.DataFolder(1), "breezeecmps.txt")).Where(Function(l) Not l.Contains(".NOXRATE.")).ToArray())
        mPlant.AddConfig({"NOXPPM.BIAS", "1.000"}, {"NOXPPM.MDPSTART", "2020-01-01"}, {"O2WET.VMC", "1-306-2-00-01"}, {"O2WET.CID", "A06"},
                         {"MOISTURE.VMC", "1-305-2-00-01"}, {"MOISTURE.MID", "600"}, {"MOISTURE.MDPSTART", "2020-01-01"})
        ' Wet 12.6 % against dry 14.0 % gives F-31 moisture (14.0 - 12.6) / 14.0 * 100 = 10.0 % in
        ' each operating hour.
        mPlant.WriteValues(PidO2Wet, PlantFixture.OpHours, Function(h) 12.6D, Function(h) 0)
        Dim cals As String = Path.Combine(mPlant.DataFolder(1), "dailyqa.txt")
        ' The existing record count lets the appended calibrations continue the numbering, one per
        ' whole day of operation at 08:00; the integer division gives a partial last day none.
        Dim count As Integer = File.ReadAllLines(cals).Length
        File.AppendAllLines(cals, Enumerable.Range(0, PlantFixture.OpHours \ 24).Select(Function(d) DailyCal(count + 1 + d, PlantFixture.Quarter.AddDays(d).AddHours(8), PidO2Wet, "A06", "HIGH", "25", {"0", "0.1"}, {"21", "21.1"}, "O2,BALN")))
        Dim doc As XDocument = AppendixDERunTests.RunQuarter(mPlant, mPlant.Options().BreezeOfficialDataFolder)

        ' F-26B: 1.194E-7 * 18 ppm * 3.0E7 scfh * (100 - 10.0) / 100 = 58.0 lb/h.
        Dim nox As XElement = AppendixDERunTests.Hour(doc, 30).Elements("DerivedHourlyValueData").Single(Function(d) d.Element("ParameterCode").Value = "NOX")
        ' Single throws if the hour has no NOX derived record or more than one.
        Assert.Equal(58D, AppendixDERunTests.Dec(nox, "AdjustedHourlyValue"))
        Assert.Equal("F03", nox.Element("FormulaIdentifier").Value)
    End Sub

    <Fact>
    Public Sub HeatInputByF18WithoutThePlansDefaultMoistureFailsTheRun()
        ' Moisture method MDF, but the plan gives no H2O default of purpose PM.
        O2DiluentTurbine.Write(mPlant)
        ' Replaces the plan's H2O default of purpose PM with nothing, so the MDF moisture method
        ' has no value for F-18.
        mPlant.EditPlan(Tag("MonitoringDefaultData", Field("ParameterCode", "H2O"), Field("DefaultValue", "10.0"), Field("DefaultPurposeCode", "PM"), Field("FuelCode", "NFS"), Field("OperatingConditionCode", "A")), "")
        ' Record.Exception returns the thrown exception or Nothing, so the run must throw; the
        ' message check then shows which failure it was.
        Assert.NotNull(Record.Exception(Sub() AppendixDERunTests.RunQuarter(mPlant, mPlant.Options().BreezeOfficialDataFolder)))
        Assert.True(mPlant.HasMessage("BEM-1452"))
    End Sub

    <Fact>
    Public Sub MATSLoadIsFoundInEveryOperatingHourOfTwoOverlappingMATSMethods()
        ' Hg rate (HGRE) until 2 January 23:00, SO2 rate (SO2RE) from 1 January 12:00 on; the load
        ' of each of the three days' hours is the heat input rate, 1000 mmBtu/h, times 0.293.
        O2DiluentTurbine.Write(mPlant)
        ' Both MATS methods go in ahead of the first formula record; HGRE ends 2 January 23:00 and
        ' SO2RE begins 1 January 12:00, so from noon of the first day to the end of the second
        ' both are in force.
        mPlant.EditPlan("<MonitoringFormulaData><FormulaID>F01<",
            "<MonitoringMethodData><ParameterCode>HGRE</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour><EndDate>2020-01-02</EndDate><EndHour>23</EndHour></MonitoringMethodData>" &
            "<MonitoringMethodData><ParameterCode>SO2RE</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><BeginDate>2020-01-01</BeginDate><BeginHour>12</BeginHour></MonitoringMethodData>" &
            "<MonitoringFormulaData><FormulaID>F01<")
        Dim wrapper As New MonPlanWrapper()
        Assert.True(wrapper.ReadFromFile(Path.Combine(mPlant.Root, "plan.xml")))
        ' Builds the key under which each prepared series is stored and looked up, for ORIS 1234
        ' and unit "1".
        Dim key = Function(p As ReportedHourlyDataParameterEnum) ReportedHourlyData.AssembleKey(1234, "1", p)
        Dim report As DPADictionary = OperatingHoursAt1000mmBtu()

        ' The second dictionary is empty; the result lands in report, beside its operating time
        ' and heat input rate.
        Assert.True(UnitMATSLoad.PrepareData(wrapper.RawMP, PlantFixture.Quarter, New DPADictionary(), report))
        Dim load As IDPANumeric = CType(report(key(ReportedHourlyDataParameterEnum.Unit_MATSLoad)), IDPANumeric)
        ' The last operating hour lies on the third day, after HGRE ends, so only SO2RE covers it:
        ' 1000 mmBtu/h * 0.293 = 293.
        Assert.Equal(293D, load.GetValue_Decimal(PlantFixture.OpHours - 1).Value)
    End Sub

    <Fact>
    Public Sub NOxMassByF24ATakesTheAdjustedRateInTheHoursBeforeAnAppendixEMethod()
        ' NOx rate by CEM until 1 January 23:00, by Appendix E from 2 January on; adjusted rate
        ' 0.100 lb/mmBtu, AE rate 0.200 lb/mmBtu, heat input rate 1000 mmBtu/h.
        O2DiluentTurbine.Write(mPlant)
        ' The replacement closes the CEM NOx rate record at 1 January 23:00 and opens a second
        ' method record, AE, from 2 January 00:00.
        mPlant.EditPlan("<ParameterCode>NOXR</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>",
            "<ParameterCode>NOXR</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour><EndDate>2020-01-01</EndDate><EndHour>23</EndHour></MonitoringMethodData>" &
            "<MonitoringMethodData><ParameterCode>NOXR</ParameterCode><MonitoringMethodCode>AE</MonitoringMethodCode><BeginDate>2020-01-02</BeginDate><BeginHour>0</BeginHour>")
        Dim wrapper As New MonPlanWrapper()
        Assert.True(wrapper.ReadFromFile(Path.Combine(mPlant.Root, "plan.xml")))
        Dim key = Function(p As ReportedHourlyDataParameterEnum) ReportedHourlyData.AssembleKey(1234, "1", p)
        ' Builds a series holding the same value in each operating hour, stored under the
        ' parameter's key; later hours of the quarter stay unset.
        Dim series = Function(p As ReportedHourlyDataParameterEnum, v As Decimal)
                         Dim dpa As New DPANumeric(Of TermiteDecimal)(p.ToString(), PlantFixture.Quarter, key(p))
                         For h As Integer = 0 To PlantFixture.OpHours - 1
                             dpa.SetValue(h, v)
                         Next
                         Return dpa
                     End Function
        ' The inputs NOx mass reads: operating time, heat input rate, the adjusted CEM rate with
        ' its MODC, and the Appendix E rate.
        Dim report As New DPADictionary()
        For Each s As DPANumeric(Of TermiteDecimal) In {series(ReportedHourlyDataParameterEnum.Unit_Time, 1D), series(ReportedHourlyDataParameterEnum.Unit_HIRate, 1000D),
                                                        series(ReportedHourlyDataParameterEnum.NOxRate_ValueAdj, 0.1D), series(ReportedHourlyDataParameterEnum.NOxRate_MODC, 1D),
                                                        series(ReportedHourlyDataParameterEnum.NOxRateAESummary_Value, 0.2D)}
            report.Add(s.Key, s)
        Next
        ' The HI formula ID series is present but holds no values.
        Dim hiFormula As New DPA(Of String)("HI formula", PlantFixture.Quarter, key(ReportedHourlyDataParameterEnum.Unit_HIFormulaID))
        report.Add(hiFormula.Key, hiFormula)

        Assert.True(NOxMass.PrepareData(wrapper.RawMP, PlantFixture.Quarter, report))
        Dim mass As IDPANumeric = CType(report(key(ReportedHourlyDataParameterEnum.NOxMass_MassRate)), IDPANumeric)
        ' Hour 0 (1 January) falls under CEM: 0.100 * 1000 = 100 lb/h; hour 24 (2 January 00:00)
        ' falls under AE: 0.200 * 1000 = 200 lb/h.
        Assert.Equal(100D, mass.GetValue_Decimal(0).Value)
        Assert.Equal(200D, mass.GetValue_Decimal(24).Value)
    End Sub

    <Fact>
    Public Sub MATSLoadIsNotPreparedForAMATSMethodThatEndsBeforeTheLoadData()
        ' Hg rate (HGRE) until 1 January 23:00; the plan's load data begins on 2 January.
        O2DiluentTurbine.Write(mPlant)
        ' Moves the load data's begin date to 2 January, after the HGRE method has ended.
        mPlant.EditPlan("<NormalLevelCode>H</NormalLevelCode><BeginDate>2019-01-01</BeginDate>", "<NormalLevelCode>H</NormalLevelCode><BeginDate>2020-01-02</BeginDate>")
        mPlant.EditPlan("<MonitoringFormulaData><FormulaID>F01<",
            "<MonitoringMethodData><ParameterCode>HGRE</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour><EndDate>2020-01-01</EndDate><EndHour>23</EndHour></MonitoringMethodData>" &
            "<MonitoringFormulaData><FormulaID>F01<")
        Dim wrapper As New MonPlanWrapper()
        Assert.True(wrapper.ReadFromFile(Path.Combine(mPlant.Root, "plan.xml")))
        Dim key = Function(p As ReportedHourlyDataParameterEnum) ReportedHourlyData.AssembleKey(1234, "1", p)
        Dim report As DPADictionary = OperatingHoursAt1000mmBtu()

        ' PrepareData still reports success, but with no MATS method in force alongside the load
        ' data it adds no MATS load series.
        Assert.True(UnitMATSLoad.PrepareData(wrapper.RawMP, PlantFixture.Quarter, New DPADictionary(), report))
        Assert.False(report.ContainsKey(key(ReportedHourlyDataParameterEnum.Unit_MATSLoad)))
    End Sub

    ''' <summary>Operating time 1 and heat input rate 1000 mmBtu/h in every operating hour.</summary>
    Private Shared Function OperatingHoursAt1000mmBtu() As DPADictionary
        ' Uses the same keys as the tests, so PrepareData finds these series.
        Dim key = Function(p As ReportedHourlyDataParameterEnum) ReportedHourlyData.AssembleKey(1234, "1", p)
        Dim opTime As New DPANumeric(Of TermiteDecimal)("op time", PlantFixture.Quarter, key(ReportedHourlyDataParameterEnum.Unit_Time))
        Dim hiRate As New DPANumeric(Of TermiteDecimal)("heat input rate", PlantFixture.Quarter, key(ReportedHourlyDataParameterEnum.Unit_HIRate))
        ' Only operating hours get values; the rest of the quarter is left unset.
        For h As Integer = 0 To PlantFixture.OpHours - 1
            opTime.SetValue(h, 1D)
            hiRate.SetValue(h, 1000D)
        Next
        Dim report As New DPADictionary() From {{opTime.Key, opTime}, {hiRate.Key, hiRate}}
        Return report
    End Function

End Class
