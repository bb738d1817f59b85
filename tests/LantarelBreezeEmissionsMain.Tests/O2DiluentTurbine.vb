Imports System.IO

''' <summary>
''' Turns the fixture's unit 1 into a gas turbine monitored by NOx and dry O2 analyzers (system
''' 200: NOx rate by F-5, Fd 8710), an O2 system 500 and a flow monitor 400: heat input by F-18
''' from wet flow, dry O2 and the plan's default moisture of 10.0 %, NOx mass by F-24A. Its three
''' days read 18.0 ppm NOx, 14.0 % O2 and 30,000,000 scfh, with passing daily calibrations.
''' </summary>
Friend Module O2DiluentTurbine

    ''' <summary>
    ''' Parameter ID of the dry O2 analyzer's hourly values; the params table, the hourly values and
    ''' the O2 daily calibration all use it, and AddBypassStack writes over its values.
    ''' </summary>
    Public Const PidO2 As Integer = 130520001

    ''' <summary>
    ''' Tag puts this at the end of every record it builds, so each record begins at hour 0 of
    ''' 2019-01-01 and has no end.
    ''' </summary>
    Private Const B As String = "<BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>"

    ''' <summary>
    ''' Joins the fields, adds the begin date and closes the element. For example, Tag("X",
    ''' Field("A", "1")) gives
    ''' &lt;X&gt;&lt;A&gt;1&lt;/A&gt;&lt;BeginDate&gt;2019-01-01&lt;/BeginDate&gt;&lt;BeginHour&gt;0&lt;/BeginHour&gt;&lt;/X&gt;.
    ''' </summary>
    Friend Function Tag(ByVal name As String, ByVal ParamArray fields As String()) As String
        Return "<" & name & ">" & String.Concat(fields) & B & "</" & name & ">"
    End Function

    ''' <summary>
    ''' The value goes in as written, without escaping, so it must not contain &lt; or &amp;.
    ''' </summary>
    Friend Function Field(ByVal name As String, ByVal value As String) As String
        Return "<" & name & ">" & value & "</" & name & ">"
    End Function

    ''' <summary>
    ''' Builds a primary (P) system on fuel NFS. Each component ID becomes a nested
    ''' MonitoringSystemComponentData record, which gets its own begin date through Tag.
    ''' </summary>
    Friend Function MonSystem(ByVal mid As String, ByVal type As String, ByVal ParamArray cids As String()) As String
        Return Tag("MonitoringSystemData", Field("MonitoringSystemID", mid), Field("SystemTypeCode", type), Field("SystemDesignationCode", "P"), Field("FuelCode", "NFS"),
                   String.Concat(cids.Select(Function(c) Tag("MonitoringSystemComponentData", Field("ComponentID", c)))))
    End Function

    ''' <summary>
    ''' Built without Tag, so component records have no begin date. The basis code is D (dry) for
    ''' the analyzers and W (wet) for flow.
    ''' </summary>
    Friend Function Component(ByVal cid As String, ByVal type As String, ByVal basis As String) As String
        Return "<ComponentData>" & Field("ComponentID", cid) & Field("ComponentTypeCode", type) & Field("SampleAcquisitionMethodCode", "DAHS") & Field("BasisCode", basis) & "</ComponentData>"
    End Function

    ''' <summary>
    ''' Replaces plan.xml and the params, breezeecmps and dailyqa tables outright. It must therefore
    ''' run before AddBypassStack or any test that edits plan.xml.
    ''' </summary>
    Public Sub Write(ByVal plant As PlantFixture)
        ' s is an extra field: spts adds the SPTS substitute data code, and "" adds nothing.
        Dim method = Function(p As String, m As String, s As String) Tag("MonitoringMethodData", Field("ParameterCode", p), Field("MonitoringMethodCode", m), s)
        Dim formula = Function(id As String, p As String, code As String) Tag("MonitoringFormulaData", Field("FormulaID", id), Field("ParameterCode", p), Field("FormulaCode", code))
        ' Sets the MPC value, the span and the full-scale range to the same number.
        Dim span = Function(type As String, value As String, uom As String) Tag("MonitoringSpanData", Field("ComponentTypeCode", type), Field("SpanScaleCode", "H"), Field("MPCValue", value),
                                                                                 Field("SpanValue", value), Field("FullScaleRange", value), Field("SpanUnitsOfMeasureCode", uom))
        Dim spts As String = Field("SubstituteDataCode", "SPTS")
        ' The tests patch this text by string Replace (the NOXR CEM method, F-24A, system 200's
        ' NOX type code, </UnitData>), so changing the field order or spacing makes those
        ' replacements silently match nothing.
        File.WriteAllText(Path.Combine(plant.Root, "plan.xml"),
            "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
            "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
            "<UnitCapacityData><MaximumHourlyHeatInputCapacity>2500</MaximumHourlyHeatInputCapacity><BeginDate>2019-01-01</BeginDate></UnitCapacityData>" &
            method("NOXR", "CEM", spts) & method("NOX", "NOXR", "") & method("HI", "CEM", spts) & method("H2O", "MDF", "") &
            formula("F01", "NOXR", "F-5") & formula("F02", "HI", "F-18") & formula("F03", "NOX", "F-24A") &
            Tag("MonitoringDefaultData", Field("ParameterCode", "H2O"), Field("DefaultValue", "10.0"), Field("DefaultPurposeCode", "PM"), Field("FuelCode", "NFS"), Field("OperatingConditionCode", "A")) &
            span("NOX", "50", "PPM") & span("O2", "25", "PCT") &
            Tag("MonitoringSpanData", Field("ComponentTypeCode", "FLOW"), Field("SpanScaleCode", "H"), Field("MPFValue", "40000000"), Field("SpanValue", "40000000"),
                Field("FlowSpanValue", "40000000"), Field("FlowFullScaleRange", "45000000"), Field("SpanUnitsOfMeasureCode", "SCFH")) &
            Tag("MonitoringLoadData", Field("MaximumLoadValue", "200"), Field("MaximumLoadUnitsOfMeasureCode", "MW"), Field("LowerOperationBoundary", "20"),
                Field("UpperOperationBoundary", "200"), Field("NormalLevelCode", "H")) &
            Component("A02", "NOX", "D") & Component("A05", "O2", "D") & Component("A04", "FLOW", "W") &
            MonSystem("200", "NOX", "A02", "A05") & MonSystem("500", "O2", "A05") & MonSystem("400", "FLOW", "A04") &
            "</UnitData></MonitoringLocationData></MonitoringPlan>")

        Dim pids As Integer() = {PlantFixture.PidOpTime, PlantFixture.PidLoad, PlantFixture.PidNOx, PidO2, PlantFixture.PidFlow, PlantFixture.PidFlowIntf}
        ' Rows are tab-separated. The flow interference parameter gets list 75IntfCheck, operating
        ' time and load get no list, and the NOx, O2 and flow monitors get 75Cal.
        plant.WriteTable("params", pids.Select(Function(p) "PID=" & p & vbTab & "Name=P" & p & vbTab & "IntervalType=h" &
            If(p = PlantFixture.PidFlowIntf, vbTab & "Lists=75IntfCheck", If(p = PlantFixture.PidOpTime OrElse p = PlantFixture.PidLoad, "", vbTab & "Lists=75Cal"))).ToArray())
        ' VMC entries point at hourly data sources, while the other entries carry literal values.
        ' NOXRATE.MID ties the NOx rate to system 200.
        Dim config As String()() = {({"UNIT.TIME", "1-405-2-00-01"}), ({"UNIT.LOAD", "1-406-2-00-01"}), ({"UNIT.FDFACTOR", "8710"}),
            ({"NOXPPM.VMC", "1-302-2-00-01"}), ({"NOXPPM.CID", "A02"}), ({"NOXPPM.MID", "200"}), ({"NOXRATE.MID", "200"}), ({"NOXRATE.BIAS", "1.000"}), ({"NOXRATE.MDPSTART", "2020-01-01"}),
            ({"O2DRY.VMC", "1-305-2-00-01"}), ({"O2DRY.CID", "A05"}), ({"O2DRY.MID", "500"}), ({"O2.MDPSTART", "2020-01-01"}),
            ({"FLOW.VMC", "1-304-2-00-01"}), ({"FLOW.CID", "A04"}), ({"FLOW.MID", "400"}), ({"FLOW.BIAS", "1.000"}), ({"FLOW.MDPSTART", "2020-01-01"})}
        ' Item names take the prefix 001234.1., and IDs are numbered from 1 in array order.
        plant.WriteTable("breezeecmps", config.Select(Function(c, i) "ID=" & (i + 1) & vbTab & "ItemName=001234.1." & c(0) & vbTab & "DataSource=" & c(1)).ToArray())

        ' Constant readings with status 0 in every operating hour, which gives the same derived
        ' values in each hour.
        plant.WriteValues(PlantFixture.PidNOx, PlantFixture.OpHours, Function(h) 18D, Function(h) 0)
        plant.WriteValues(PidO2, PlantFixture.OpHours, Function(h) 14D, Function(h) 0)
        plant.WriteValues(PlantFixture.PidFlow, PlantFixture.OpHours, Function(h) 30000000D, Function(h) 0)
        Dim tests As New List(Of String)
        ' Integer division: 72 operating hours give days 0 to 2. Any hours past the last whole day
        ' would get no calibration.
        For day As Integer = 0 To PlantFixture.OpHours \ 24 - 1
            ' The calibrations run at 08:00. The bypass test keeps its bypass hours from 12:00
            ' onward, so these calibrations find the main stack online.
            Dim at As Date = PlantFixture.Quarter.AddDays(day).AddHours(8)
            ' tests.Count + 1 numbers the tests in sequence across parameters and days: day 0 gets
            ' 1 to 4, day 1 gets 5 to 8.
            tests.Add(DailyCal(tests.Count + 1, at, PlantFixture.PidNOx, "A02", "HIGH", "50", {"0", "0.1"}, {"45", "44.8"}, "NO,BALN"))
            tests.Add(DailyCal(tests.Count + 1, at, PidO2, "A05", "HIGH", "25", {"0", "0.1"}, {"21", "21.1"}, "O2,BALN"))
            tests.Add(DailyCal(tests.Count + 1, at, PlantFixture.PidFlow, "A04", "HIGH", "40000000", {"0", "100000"}, {"20000000", "20200000"}, Nothing))
            ' The flow interference check runs on component A04 under its own parameter.
            tests.Add(DailyCal(tests.Count + 1, at, PlantFixture.PidFlowIntf, "A04", "INTFCHECK", "40000000", {"0", "0"}, {"20000000", "20000000"}, Nothing))
        Next
        ' The table is written once, after all days are collected, and replaces any earlier rows.
        plant.WriteTable("dailyqa", tests.ToArray())
    End Sub

    ''' <summary>
    ''' Adds a monitored bypass stack: the primary bypass NOx system 210 (NOx A12, dry O2 A15) and
    ''' its readings, 20.0 ppm NOx and 15.0 % O2, in the hours the unit exhausts through it, while
    ''' the main stack's analyzers read process down (and the other way round).
    ''' </summary>
    Public Sub AddBypassStack(ByVal plant As PlantFixture, ByVal bypass As Func(Of Integer, Boolean))
        Dim planFile As String = Path.Combine(plant.Root, "plan.xml")
        ' Inserts the bypass components and system 210 (designation PB) just before </UnitData>,
        ' so Write must already have created plan.xml.
        File.WriteAllText(planFile, File.ReadAllText(planFile).Replace("</UnitData>",
            Component("A12", "NOX", "D") & Component("A15", "O2", "D") &
            Tag("MonitoringSystemData", Field("MonitoringSystemID", "210"), Field("SystemTypeCode", "NOX"), Field("SystemDesignationCode", "PB"), Field("FuelCode", "NFS"),
                Tag("MonitoringSystemComponentData", Field("ComponentID", "A12")), Tag("MonitoringSystemComponentData", Field("ComponentID", "A15"))) & "</UnitData>"))
        Const PidBypassNOx As Integer = 130620001, PidBypassO2 As Integer = 130720001
        ' Adds to the fixture's parameters instead of replacing the table as Write does.
        plant.AddParams(PidBypassNOx, PidBypassO2)
        ' Keys are used as they stand. NOXRATE_PB.MID points the bypass NOx rate at system 210,
        ' the system ID the bypass test expects in bypass hours.
        plant.AddConfig({"NOXPPM_PB.VMC", "1-306-2-00-01"}, {"NOXPPM_SYS2.CID", "A12"}, {"NOXRATE_PB.MID", "210"}, {"NOXRATE_PB.BIAS", "1.000"},
                        {"O2DRY_PB.VMC", "1-307-2-00-01"}, {"O2DRY_PB.CID", "A15"})
        ' An hour gets the value with status 0 when bypass(h) equals onBypass, and otherwise no
        ' value with MC_ProcessDown. Each hour therefore has readings on one stack only: at hour
        ' 15 with bypass 12 to 23, the bypass stack reads 20 ppm and the main NOx reads process
        ' down.
        Dim stack = Sub(pid As Integer, value As Decimal, onBypass As Boolean) plant.WriteValues(pid, PlantFixture.OpHours,
            Function(h) If(bypass(h) = onBypass, value, CType(Nothing, Decimal?)), Function(h) If(bypass(h) = onBypass, 0, MCFunctions.MCEnum.MC_ProcessDown))
        ' Writes the main stack's values again, now with process-down hours wherever the bypass is
        ' in use.
        stack(PlantFixture.PidNOx, 18D, False)
        stack(PidO2, 14D, False)
        stack(PidBypassNOx, 20D, True)
        stack(PidBypassO2, 15D, True)
    End Sub

End Module
