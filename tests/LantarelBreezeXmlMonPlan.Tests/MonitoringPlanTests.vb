Imports System.IO
Imports System.Xml.Serialization
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert

''' <summary>
''' Each test gets its own folder under the temp path. The constructor creates it, and Dispose
''' removes it together with every file a test wrote there.
''' </summary>
Public Class MonitoringPlanTests
    Implements IDisposable

    Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), "BXMPTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mFolder, True)
    End Sub

    ' One unit (1) with a CO2 component in a primary CO2 system, a CO2 CEM method, a high CO2 span
    ' and an F-14A formula; one common stack (CS001) tied to the unit.
    Private Const PlanXml As String =
        "<?xml version=""1.0"" encoding=""utf-8""?>" &
        "<MonitoringPlan>" &
        "<ORISCode>1234</ORISCode><Version>1.2</Version>" &
        "<UnitStackConfigurationData><StackPipeID>CS001</StackPipeID><UnitID>1</UnitID><BeginDate>2020-01-01</BeginDate></UnitStackConfigurationData>" &
        "<MonitoringLocationData><UnitID>1</UnitID><UnitData>" &
        "<NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
        "<MonitoringMethodData><ParameterCode>CO2</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode>" &
        "<BeginDate>2020-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
        "<MonitoringFormulaData><FormulaID>F01</FormulaID><ParameterCode>CO2C</ParameterCode><FormulaCode>F-14A</FormulaCode><BeginDate>2020-01-01</BeginDate><BeginHour>0</BeginHour>" &
        "<EndDate>2020-06-30</EndDate><EndHour>23</EndHour></MonitoringFormulaData>" &
        "<MonitoringSpanData><ComponentTypeCode>CO2</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><SpanValue>20.0</SpanValue><FullScaleRange>25</FullScaleRange>" &
        "<SpanUnitsOfMeasureCode>PCT</SpanUnitsOfMeasureCode><BeginDate>2020-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<ComponentData><ComponentID>A01</ComponentID><ComponentTypeCode>CO2</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
        "<MonitoringSystemData><MonitoringSystemID>100</MonitoringSystemID><SystemTypeCode>CO2</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>NFS</FuelCode>" &
        "<BeginDate>2020-01-01</BeginDate><BeginHour>0</BeginHour>" &
        "<MonitoringSystemComponentData><ComponentID>A01</ComponentID><BeginDate>2020-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemComponentData>" &
        "</MonitoringSystemData>" &
        "</UnitData></MonitoringLocationData>" &
        "<MonitoringLocationData><StackPipeID>CS001</StackPipeID><StackPipeData><ActiveDate>2020-01-01</ActiveDate></StackPipeData></MonitoringLocationData>" &
        "</MonitoringPlan>"

    ''' <summary>
    ''' Noon on 1 March 2020 lies inside every date range in PlanXml, including the F-14A formula's,
    ''' which ends 30 June 2020 at hour 23, so every query at T finds its record.
    ''' </summary>
    Private ReadOnly T As New Date(2020, 3, 1, 12, 0, 0)

    ''' <summary>
    ''' Writes the text to in.xml in the test folder and returns the parsed plan. The test fails if
    ''' the wrapper refuses the file.
    ''' </summary>
    Private Function ReadPlan(ByVal xml As String) As MonitoringPlan
        Dim file As String = Path.Combine(mFolder, "in.xml")
        System.IO.File.WriteAllText(file, xml)
        Dim wrapper As New MonPlanWrapper()
        Assert.True(wrapper.ReadFromFile(file, False))
        Return wrapper.RawMP
    End Function

    ''' <summary>
    ''' Serializes directly through XmlSerializer, bypassing the wrapper, so two plans can be
    ''' compared as text.
    ''' </summary>
    Private Shared Function AsText(ByVal mp As MonitoringPlan) As String
        Dim sw As New StringWriter()
        Dim serializer As New XmlSerializer(GetType(MonitoringPlan))
        serializer.Serialize(sw, mp)
        Return sw.ToString()
    End Function

    <Fact>
    Public Sub ReadsQueriesAndWritesBackAPlan()
        Dim mp As MonitoringPlan = ReadPlan(PlanXml)
        Assert.Equal(1234, mp.ORISCode_())
        Assert.Equal(MonitoringPlan.MonPlanSchemaVersionType_.V12, mp.Version_())
        ' There are two locations, unit 1 and stack CS001; the configuration row links them, and
        ' StackIDsForUnit_ reads that link at T.
        Assert.Equal(2, mp.UnitsStacksPipes_().Length)
        Assert.Equal(New String() {"CS001"}, mp.StackIDsForUnit_("1", T).ToArray())

        Dim usp As IUnitStackPipe = mp.FindUnitStackPipe_("1")
        Assert.True(usp.IsUnit_())
        Assert.Equal("1", usp.ID_())
        Assert.Equal(ComponentTypeCodeType.CO2, usp.FindComponent_("A01").ComponentTypeCode)
        ' The only system is 100, designated P, so it is the primary CO2 system and A01 is its
        ' sole component.
        Dim ms As MonitoringSystemData = usp.FindPrimaryMonSystem_(SystemTypeCodeType.CO2, T)
        Assert.Equal("100", ms.MID_())
        Assert.Equal("A01", usp.FindComponentsInMonSystem_("100", T).Single().CID_())
        Assert.True(usp.IsMonMethodDefined_(MonMethodCategory.CO2_CEM, T))
        ' The span text 20.0 from the file parses to the decimal 20.
        Assert.Equal(20D, usp.FindSpan_(SpanComponentTypeCodeType.CO2, SpanScaleCodeType.H, T).SpanValue_().Value)
        Assert.True(usp.IsFormulaDefined_(EquationCodeType.F14A, T))

        Dim sp As IUnitStackPipe = mp.FindUnitStackPipe_("CS001")
        Assert.True(sp.IsStackPipe_())
        Assert.Equal("CS001", sp.ID_())

        Dim outFile As String = Path.Combine(mFolder, "out.xml")
        Assert.True(New MonPlanWrapper(mp).WriteToFile(outFile))
        Dim written As String = System.IO.File.ReadAllText(outFile)
        Assert.Contains("<StackPipeID>CS001</StackPipeID>", written)
        Assert.Contains("<FormulaCode>F-14A</FormulaCode>", written)
        Dim again As New MonPlanWrapper()
        Assert.True(again.ReadFromFile(outFile, False))
        ' Comparing the serialized text of the original plan and the re-read plan checks that the
        ' whole object graph survives the write, not just the fields asserted above.
        Assert.Equal(AsText(mp), AsText(again.RawMP))
        Assert.Equal("1", again.RawMP.FindUnitStackPipe_("1").ID_())
    End Sub

    <Fact>
    Public Sub WrapperRefusesMissingOrForeignFilesAndEmptyPlans()
        Dim wrapper As New MonPlanWrapper()
        ' A missing file fails first, then a file whose root is the QA certification document;
        ' after both, the wrapper holds no plan.
        Assert.False(wrapper.ReadFromFile(Path.Combine(mFolder, "none.xml"), False))
        Dim foreign As String = Path.Combine(mFolder, "foreign.xml")
        System.IO.File.WriteAllText(foreign, "<QualityAssuranceAndCert/>")
        Assert.False(wrapper.ReadFromFile(foreign, False))
        Assert.Null(wrapper.RawMP)
        ' With no plan loaded, the write fails before it creates any file.
        Assert.False(wrapper.WriteToFile(Path.Combine(mFolder, "empty.xml")))
        Assert.False(System.IO.File.Exists(Path.Combine(mFolder, "empty.xml")))
    End Sub

    <Fact>
    Public Sub QueriesFollowDesignationsAndDates()
        Dim usp As IUnitStackPipe = ReadPlan(PlanXml).FindUnitStackPipe_("1")
        ' A primary-bypass CO2 system whose range ends on 1 February 2020 at hour 23.
        Dim bypass As New MonitoringSystemData With {.MonitoringSystemID = "200", .SystemTypeCode = SystemTypeCodeType.CO2,
                                                    .SystemDesignationCode = SystemDesignationCodeType.PB, .BeginDate = "2020-01-01", .BeginHour = "0",
                                                    .EndDate = "2020-02-01", .EndHour = "23"}
        ' Inserting it ahead of system 100 means a search that took the first CO2 system of any
        ' designation would return 200; the primary query still gives 100.
        usp.MonitoringSystemData.Insert(0, bypass)
        Assert.Equal("100", usp.FindPrimaryMonSystem_(SystemTypeCodeType.CO2, T).MID_())
        ' 23:30 on 1 February falls within end hour 23, so the bypass still counts; from 2
        ' February it has ended.
        Assert.Equal("200", usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.CO2, New Date(2020, 2, 1, 23, 30, 0)).MID_())
        Assert.Null(usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.CO2, New Date(2020, 2, 2)))
        ' One hour before the 2020-01-01 begin date, the primary system is not active yet.
        Assert.Null(usp.FindPrimaryMonSystem_(SystemTypeCodeType.CO2, New Date(2019, 12, 31, 23, 0, 0)))
        ' No scale asked for finds the high span; the low scale finds none.
        Assert.NotNull(usp.FindSpan_(SpanComponentTypeCodeType.CO2, SpanScaleCodeType.none, T))
        Assert.Null(usp.FindSpan_(SpanComponentTypeCodeType.CO2, SpanScaleCodeType.L, T))
        ' Component A01 has basis W, so asking for a wet basis matches and asking for dry does
        ' not.
        Assert.True(usp.IsComponentActive_(ComponentTypeCodeType.CO2, T, T, BasisCodeType.W))
        Assert.False(usp.IsComponentActive_(ComponentTypeCodeType.CO2, T, T, BasisCodeType.D))
    End Sub

    <Fact>
    Public Sub CO2UsageTellsMeasuredFromDerivedCO2()
        Dim usp As IUnitStackPipe = ReadPlan(PlanXml).FindUnitStackPipe_("1")
        ' F-14A holds for the first half of 2020 only.
        Dim firstHalf As CO2ConcUsage = usp.GetCO2Usage_(New Date(2020, 1, 1), New Date(2020, 6, 30, 23, 0, 0))
        ' Over a period the formula covers in full, CO2 concentration counts as derived from O2
        ' for the whole span, not as measured, and is used for CO2 mass.
        Assert.True(firstHalf.IsUsedForCO2Mass)
        Assert.True(firstHalf.IsCO2ConcFromO2ConcEntirePeriod)
        Assert.False(firstHalf.IsCO2ConcMeasured)
        ' Over the whole year the formula covers only the first half, so derivation from O2 is
        ' reported but not for the entire period, and measured concentration is reported as well.
        Dim year As CO2ConcUsage = usp.GetCO2Usage_(New Date(2020, 1, 1), New Date(2020, 12, 31, 23, 0, 0))
        Assert.True(year.IsCO2ConcFromO2Conc)
        Assert.False(year.IsCO2ConcFromO2ConcEntirePeriod)
        Assert.True(year.IsCO2ConcMeasured)
        Assert.False(year.IsUsedForHeatInput)
    End Sub

    ' Coal burned until the end of 2019 is no fuel of the unit in 2020.
    <Fact>
    Public Sub AnEndedNonGasOilFuelIsNotDefinedAfterItsEnd()
        ' Inserts a fuel row with code C, ending 31 December 2019, right after the
        ' NonLoadBasedIndicator element.
        Dim unit As UnitData = DirectCast(ReadPlan(PlanXml.Replace("<NonLoadBasedIndicator>0</NonLoadBasedIndicator>",
            "<NonLoadBasedIndicator>0</NonLoadBasedIndicator><UnitFuelData><FuelCode>C</FuelCode><IndicatorCode>P</IndicatorCode>" &
            "<BeginDate>2010-01-01</BeginDate><EndDate>2019-12-31</EndDate></UnitFuelData>")).FindUnitStackPipe_("1"), UnitData)
        ' Mid-2019 lies inside the fuel's date range; T, in 2020, lies after its end.
        Assert.True(unit.IsNonGasOilFuelDefined_(New Date(2019, 6, 1)))
        Assert.False(unit.IsNonGasOilFuelDefined_(T))
    End Sub

    ' A unit without O2 components and a lookup without MIDs find nothing rather than throwing.
    <Fact>
    Public Sub LookupsWithNothingToSearchFindNothing()
        Dim unit As UnitData = DirectCast(ReadPlan(PlanXml).FindUnitStackPipe_("1"), UnitData)
        Assert.False(unit.AreBothO2WetAndDryComponentsDefined_(T))
        Assert.Null(unit.FindMonSystemsDPA_(Nothing))
    End Sub

    <Fact>
    Public Sub AddMonitorLocationMakesUnitsAndStacksOnce()
        Dim mp As New MonitoringPlan()
        ' "2" comes back as a unit and "CP001" as a stack pipe.
        Dim unit As IUnitStackPipe = mp.AddMonitorLocation_("2")
        Dim pipe As IUnitStackPipe = mp.AddMonitorLocation_("CP001")
        Assert.True(unit.IsUnit_())
        Assert.True(pipe.IsStackPipe_())
        ' Adding an ID that already exists returns the same object instead of a second location,
        ' so the count stays at two.
        Assert.Same(pipe, mp.AddMonitorLocation_("CP001"))
        Assert.Equal(2, mp.UnitsStacksPipes_().Length)
        Assert.Contains("<StackPipeID>CP001</StackPipeID>", AsText(mp))
    End Sub

End Class
