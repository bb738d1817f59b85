Imports System.Globalization
Imports System.IO
Imports Lantarel.Breeze.EmissionsMain

''' <summary>
''' One test's plant, written to the bridge tests' host data folder: a monitoring plan (ORIS 1234,
''' coal unit 1 with SO2, NOx, CO2 and flow monitors), the facility settings of an emissions run,
''' and the data folder of DAHS 1 (site PLANT1) holding the Breeze configuration, the hourly data of the first three
''' days of 2020 (the monitors report process down, MC 13, while the unit is off for the rest of
''' the quarter) and the daily calibrations and flow interference checks of those days. Messages
''' raised meanwhile are kept.
''' </summary>
Public Class PlantFixture
    Inherits TestHost

    ''' <summary>
    ''' Hour zero of every hourly series; hour index h in WriteValues and the value lambdas stands
    ''' for Quarter.AddHours(h), so h = 34 is 2020-01-02 10:00.
    ''' </summary>
    Public Shared ReadOnly Quarter As New Date(2020, 1, 1)
    ''' <summary>
    ''' The number of hours that carry values in each series, 72 hours or three days; the
    ''' calibration loop also derives its day count from it (72 \ 24 = 3 days).
    ''' </summary>
    Public Const OpHours As Integer = 72
    ''' <summary>
    ''' 91 days × 24 = 2184 hours, since January, the leap-year February and March of 2020 have 31 +
    ''' 29 + 31 days; every values file gets exactly this many lines.
    ''' </summary>
    Public Const QuarterHours As Integer = 91 * 24
    ''' <summary>The hour whose SO2 monitor was down.</summary>
    Public Shared ReadOnly MissingSO2Hour As New Date(2020, 1, 2, 10, 0, 0)


    ''' <summary>
    ''' Tests edit this text literally through EditPlan, e.g. replacing
    ''' "&lt;MaximumHourlyHeatInputCapacity&gt;2500&lt;", so changing its spelling or spacing
    ''' silently breaks those edits; system 200 lists both the NOX and CO2 components (A02, A03).
    ''' </summary>
    Private Shared ReadOnly PlanXml As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
        "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
        "<UnitCapacityData><MaximumHourlyHeatInputCapacity>2500</MaximumHourlyHeatInputCapacity><BeginDate>2019-01-01</BeginDate></UnitCapacityData>" &
        "<MonitoringMethodData><ParameterCode>SO2</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BypassApproachCode>BYMAX</BypassApproachCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
        "<MonitoringMethodData><ParameterCode>NOXR</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
        "<MonitoringMethodData><ParameterCode>NOX</ParameterCode><MonitoringMethodCode>NOXR</MonitoringMethodCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
        "<MonitoringMethodData><ParameterCode>CO2</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
        "<MonitoringMethodData><ParameterCode>HI</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
        "<MonitoringFormulaData><FormulaID>F01</FormulaID><ParameterCode>SO2</ParameterCode><FormulaCode>F-1</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
        "<MonitoringFormulaData><FormulaID>F02</FormulaID><ParameterCode>NOXR</ParameterCode><FormulaCode>19-6</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
        "<MonitoringFormulaData><FormulaID>F03</FormulaID><ParameterCode>NOX</ParameterCode><FormulaCode>F-24A</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
        "<MonitoringFormulaData><FormulaID>F04</FormulaID><FormulaCode>F-11</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
        "<MonitoringFormulaData><FormulaID>F05</FormulaID><ParameterCode>HI</ParameterCode><FormulaCode>F-15</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
        "<MonitoringSpanData><ComponentTypeCode>SO2</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPCValue>450</MPCValue><SpanValue>500</SpanValue><FullScaleRange>500</FullScaleRange><SpanUnitsOfMeasureCode>PPM</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<MonitoringSpanData><ComponentTypeCode>NOX</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPCValue>450</MPCValue><SpanValue>500</SpanValue><FullScaleRange>500</FullScaleRange><SpanUnitsOfMeasureCode>PPM</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<MonitoringSpanData><ComponentTypeCode>CO2</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPCValue>14</MPCValue><SpanValue>20</SpanValue><FullScaleRange>20</FullScaleRange><SpanUnitsOfMeasureCode>PCT</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<MonitoringSpanData><ComponentTypeCode>FLOW</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPFValue>30000000</MPFValue><SpanValue>30000000</SpanValue><FlowSpanValue>30000000</FlowSpanValue><FlowFullScaleRange>35000000</FlowFullScaleRange><SpanUnitsOfMeasureCode>SCFH</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<MonitoringLoadData><MaximumLoadValue>200</MaximumLoadValue><MaximumLoadUnitsOfMeasureCode>MW</MaximumLoadUnitsOfMeasureCode><LowerOperationBoundary>20</LowerOperationBoundary><UpperOperationBoundary>200</UpperOperationBoundary><NormalLevelCode>H</NormalLevelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringLoadData>" &
        "<ComponentData><ComponentID>A01</ComponentID><ComponentTypeCode>SO2</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
        "<ComponentData><ComponentID>A02</ComponentID><ComponentTypeCode>NOX</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
        "<ComponentData><ComponentID>A03</ComponentID><ComponentTypeCode>CO2</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
        "<ComponentData><ComponentID>A04</ComponentID><ComponentTypeCode>FLOW</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
        MonSystem("100", "SO2", "A01") & MonSystem("200", "NOX", "A02", "A03") & MonSystem("300", "CO2", "A03") & MonSystem("400", "FLOW", "A04") &
        "</UnitData></MonitoringLocationData></MonitoringPlan>"

    ''' <summary>
    ''' Builds one primary monitoring system element with a fixed begin date and hour, followed by
    ''' one component element for each id in the given order; MonSystem("200", "NOX", "A02", "A03")
    ''' yields two component elements, and no ids yields none.
    ''' </summary>
    Private Shared Function MonSystem(ByVal mid As String, ByVal type As String, ByVal ParamArray cids As String()) As String
        Return "<MonitoringSystemData><MonitoringSystemID>" & mid & "</MonitoringSystemID><SystemTypeCode>" & type & "</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>NFS</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>" &
            String.Concat(cids.Select(Function(c) "<MonitoringSystemComponentData><ComponentID>" & c & "</ComponentID><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemComponentData>")) &
            "</MonitoringSystemData>"
    End Function

    ''' <summary>Host PIDs (CeDAR unit 1, hourly averages) of the raw hourly data.</summary>
    Public Const PidOpTime As Integer = 140520001, PidLoad As Integer = 140620001, PidSO2 As Integer = 130120001,
                 PidNOx As Integer = 130220001, PidCO2 As Integer = 130320001, PidFlow As Integer = 130420001, PidFlowIntf As Integer = 130420002

    ''' <summary>
    ''' Builds the whole plant on disk: folders first, then the plan, the host tables, the hourly
    ''' values and the daily QA table, so the tests see complete data as soon as the fixture is
    ''' constructed.
    ''' </summary>
    Public Sub New()
        ' Creating the "values" subfolder also creates DataFolder(1) itself, which WriteTable and
        ' WriteValues need because File.WriteAllLines does not create missing folders.
        Directory.CreateDirectory(Path.Combine(DataFolder(1), "values"))
        ' Options points the run's unit folder here; its working, EDR and official subfolders are
        ' only named in Options, not created.
        Directory.CreateDirectory(Path.Combine(Root, "unit"))
        ' The same file Options passes as the plan to load and EditPlan later rewrites.
        File.WriteAllText(Path.Combine(Root, "plan.xml"), PlanXml)
        ' Maps host unit 1 to ORIS 1234, matching the plan's ORISCode and UnitID.
        WriteTable("units", "Unit=1" & vbTab & "ORIS=1234" & vbTab & "EDRUnitID=1")
        ' Every PID is hourly; the flow interference PID joins the 75IntfCheck list, the four
        ' monitor PIDs the 75Cal list, and op time and load no list, e.g. PidSO2 gives
        ' "PID=130120001<tab>Name=P130120001<tab>IntervalType=h<tab>Lists=75Cal".
        WriteTable("params", {PidOpTime, PidLoad, PidSO2, PidNOx, PidCO2, PidFlow, PidFlowIntf}.Select(Function(p) "PID=" & p & vbTab & "Name=P" & p & vbTab & "IntervalType=h" &
            If(p = PidFlowIntf, vbTab & "Lists=75IntfCheck", If({PidSO2, PidNOx, PidCO2, PidFlow}.Contains(p), vbTab & "Lists=75Cal", ""))).ToArray())
        Dim config As New List(Of String)
        ' Numbers the configuration rows 1 to 24 in list order; AddConfig numbers its rows from
        ' 100, so the two ranges stay apart.
        Dim id As Integer = 0
        ' Each pair is {item name, data source}; the item names are later prefixed with the
        ' six-digit ORIS and the unit, as 001234.1.
        For Each item As String() In {
            ({"UNIT.TIME", "1-405-2-00-01"}), ({"UNIT.LOAD", "1-406-2-00-01"}), ({"UNIT.SO2BYPASS", "0"}), ({"UNIT.FCFACTOR", "1800"}),
            ({"SO2PPM.VMC", "1-301-2-00-01"}), ({"SO2PPM.CID", "A01"}), ({"SO2PPM.MID", "100"}), ({"SO2PPM.BIAS", "1.000"}), ({"SO2PPM.MDPSTART", "2020-01-01"}),
            ({"NOXPPM.VMC", "1-302-2-00-01"}), ({"NOXPPM.CID", "A02"}), ({"NOXPPM.MID", "200"}), ({"NOXRATE.MID", "200"}), ({"NOXRATE.BIAS", "1.000"}), ({"NOXRATE.MDPSTART", "2020-01-01"}),
            ({"CO2.VMC", "1-303-2-00-01"}), ({"CO2.CID", "A03"}), ({"CO2.MID", "300"}), ({"CO2.MDPSTART", "2020-01-01"}),
            ({"FLOW.VMC", "1-304-2-00-01"}), ({"FLOW.CID", "A04"}), ({"FLOW.MID", "400"}), ({"FLOW.BIAS", "1.000"}), ({"FLOW.MDPSTART", "2020-01-01"})}
            id += 1
            ' The first pair becomes
            ' "ID=1<tab>ItemName=001234.1.UNIT.TIME<tab>DataSource=1-405-2-00-01".
            config.Add("ID=" & id & vbTab & "ItemName=001234.1." & item(0) & vbTab & "DataSource=" & item(1))
        Next
        ' Written once with all 24 rows; AddConfig appends to this same file afterwards.
        WriteTable("breezeecmps", config.ToArray())

        ' Three days of operation, then the unit is off for the rest of the quarter.
        WriteValues(PidOpTime, QuarterHours, Function(h) If(h < OpHours, 1D, 0D), Function(h) 0)
        ' Load alternates by hour parity: h = 0 gives 100, h = 1 gives 150, through h = 71.
        WriteValues(PidLoad, OpHours, Function(h) 100D + (h Mod 2) * 50D, Function(h) 0)
        ' SO2 rises by 1 ppm an hour (h = 33 gives 223), except at MissingSO2Hour (h = 34), which
        ' gets no value and the primary-malfunction code; the CType keeps the If typed as
        ' Decimal?, since a bare Nothing against a Decimal would become 0.
        WriteValues(PidSO2, OpHours, Function(h) If(Quarter.AddHours(h) = MissingSO2Hour, CType(Nothing, Decimal?), 190D + h), Function(h) If(Quarter.AddHours(h) = MissingSO2Hour, MCFunctions.MCEnum.MC_PrimaryMalf, 0))
        WriteValues(PidNOx, OpHours, Function(h) 150D, Function(h) 0)
        WriteValues(PidCO2, OpHours, Function(h) 10D, Function(h) 0)
        ' With 10% CO2 and the FCFACTOR of 1800, F-15 gives 10,000,000 × 10 / 100 / 1800 ≈ 555.6
        ' mmBtu per hour, the heat input the record-check tests expect.
        WriteValues(PidFlow, OpHours, Function(h) 10000000D, Function(h) 0)

        ' On each day the unit runs, at 08:00: a passing daily calibration of each monitor (zero
        ' and upscale reference and measured values) and the flow monitor's interference check.
        Dim tests As New List(Of String)
        ' Days 0 to 72 \ 24 - 1 = 2, so one set of tests on each of the three operating days.
        For day As Integer = 0 To OpHours \ 24 - 1
            ' 08:00 of that day, inside the operating hours.
            Dim at As Date = Quarter.AddDays(day).AddHours(8)
            ' tests.Count + 1 numbers rows across all days, so day 0 holds IDs 1 to 5 and day 2
            ' holds IDs 11 to 15; each call passes zero reference and measured values first, then
            ' the upscale pair.
            tests.Add(DailyCal(tests.Count + 1, at, PidSO2, "A01", "HIGH", "500", {"0", "1"}, {"450", "452"}, "SO2,BALN"))
            tests.Add(DailyCal(tests.Count + 1, at, PidNOx, "A02", "HIGH", "500", {"0", "1"}, {"450", "447"}, "NO,BALN"))
            tests.Add(DailyCal(tests.Count + 1, at, PidCO2, "A03", "HIGH", "20", {"0", "0.1"}, {"18", "18.2"}, "CO2,BALN"))
            ' The flow calibration passes Nothing for the gas field, since no calibration gas
            ' applies.
            tests.Add(DailyCal(tests.Count + 1, at, PidFlow, "A04", "HIGH", "30000000", {"0", "100000"}, {"15000000", "15200000"}, Nothing))
            ' Identical reference and measured values for the flow monitor's interference check,
            ' which is listed under 75IntfCheck.
            tests.Add(DailyCal(tests.Count + 1, at, PidFlowIntf, "A04", "INTFCHECK", "30000000", {"0", "0"}, {"15000000", "15000000"}, Nothing))
        Next
        ' All 15 test rows go into the one dailyqa table.
        WriteTable("dailyqa", tests.ToArray())
    End Sub

    ''' <summary>Adds hourly host PIDs to the data folder's parameter list.</summary>
    Public Sub AddParams(ByVal ParamArray pids As Integer())
        ' Appends after the constructor's seven rows, without a Lists field; adding a PID that is
        ' already present gives it a second row.
        File.AppendAllLines(Path.Combine(DataFolder(1), "params.txt"), pids.Select(Function(p) "PID=" & p & vbTab & "Name=P" & p & vbTab & "IntervalType=h"))
    End Sub

    ''' <summary>Adds Breeze configuration records ({item, data source}) of unit 1, numbered from 100.</summary>
    Public Sub AddConfig(ByVal ParamArray items As String()())
        ' The Select index restarts at every call, so the first item of each call gets ID 100; two
        ' calls therefore write the same IDs.
        File.AppendAllLines(Path.Combine(DataFolder(1), "breezeecmps.txt"), items.Select(Function(c, i) "ID=" & (100 + i) & vbTab & "ItemName=001234.1." & c(0) & vbTab & "DataSource=" & c(1)))
    End Sub

    ''' <summary>A host table: one row a line, tab-separated Name=Value fields.</summary>
    Public Sub WriteTable(ByVal table As String, ByVal ParamArray rows As String())
        ' Replaces the whole table file named table & ".txt" with the given rows, one row per
        ' line.
        File.WriteAllLines(Path.Combine(DataFolder(1), table & ".txt"), rows)
    End Sub

    ''' <summary>
    ''' A PID's hourly data points for the quarter: the first hours with their values and monitor
    ''' codes (a null value is left out), the rest with MC 13 (process down) and no value.
    ''' </summary>
    Public Sub WriteValues(ByVal pid As Integer, ByVal hours As Integer, ByVal value As Func(Of Integer, Decimal?), ByVal mc As Func(Of Integer, Integer))
        ' Writes all 2184 hours whatever `hours` is; value(h) is evaluated twice per hour and
        ' written in invariant culture, so h = 71 for load gives
        ' "T=2020-01-03T23:00:00<tab>V=150<tab>MC=0", while h = 72 gives only the time and the
        ' process-down code.
        File.WriteAllLines(Path.Combine(DataFolder(1), "values", pid & ".txt"),
            Enumerable.Range(0, QuarterHours).Select(Function(h) "T=" & Quarter.AddHours(h).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) &
                If(h < hours AndAlso value(h).HasValue, vbTab & "V=" & value(h).Value.ToString(CultureInfo.InvariantCulture), "") & vbTab & "MC=" & If(h < hours, mc(h), MCFunctions.MCEnum.MC_ProcessDown)))
    End Sub

    ''' <summary>The input options of an emissions run for unit 1 in the first quarter of 2020.</summary>
    Public Function Options() As InputOptions
        ' The working, candidate EDR and official data folders all sit under the unit folder
        ' created in the constructor.
        Dim unitFolder As String = Path.Combine(Root, "unit")
        ' The three period and unit lists are given as empty lists rather than Nothing; the
        ' emissions file name follows ORIS, unit and quarter: 1234_1_2020Q1.xml.
        Return New InputOptions With {
            .FirstDateInQuarter = Quarter, .ORIS = 1234, .UnitID = "1",
            .BreezeUnitFolder = unitFolder, .BreezeWorkingFolder = Path.Combine(unitFolder, "work"),
            .BreezeCandidateEDRsFolder = Path.Combine(unitFolder, "edr"), .BreezeOfficialDataFolder = Path.Combine(unitFolder, "official"),
            .MonPlanFileToLoad = Path.Combine(Root, "plan.xml"), .EmissionsFile = Path.Combine(unitFolder, "edr", "1234_1_2020Q1.xml"),
            .SQLSiteID = "PLANT1", .SQLConfigConnection = "config", .SQLDataConnection = "data",
            .LKAnalyzerUsagePeriods = New List(Of Lantarel.Breeze.General.ILKAnalyzerUsagePeriod),
            .DataImportOverridePeriods = New List(Of Lantarel.Breeze.General.IDataImportOverridePeriod),
            .SubpartTTTTUnits = New List(Of Lantarel.Breeze.General.BreezeConfigSubpartTTTTUnit),
            .SubmissionComment = "Test quarter"}
    End Function

    ''' <summary>Replaces a part of the plan.</summary>
    Public Sub EditPlan(ByVal oldText As String, ByVal newText As String)
        Dim planFile As String = Path.Combine(Root, "plan.xml")
        Dim plan As String = File.ReadAllText(planFile)
        ' Fails the test when the text to replace is absent, instead of leaving the plan unchanged
        ' without notice.
        Assert.Contains(oldText, plan)
        ' String.Replace changes every occurrence, so a fragment shared by several elements, such
        ' as a begin date, is replaced everywhere.
        File.WriteAllText(planFile, plan.Replace(oldText, newText))
    End Sub

    Public Function HasMessage(ByVal id As String) As Boolean
        ' Matches the message's SourceLocation exactly, e.g. "BEM-0915".
        Return Messages.Any(Function(m) m.SourceLocation = id)
    End Function
End Class
