Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Linq

''' <summary>
''' One plant written to a temporary folder: the facility configuration file (ORIS 1234, unit 1,
''' no CeDAR 4 databases), the unit's monitoring plan, Cedar5.INI with the host's data folder of
''' DAHS 1 (site PLANT1: the Breeze configuration and three days of hourly data in the first
''' quarter of 2020), and the program's user settings pointing at the facility file. The /autoEM
''' job is run once on it.
''' </summary>
Public Class PlantFixture
    Implements IDisposable

    ''' <summary>
    ''' A new temporary tree for each fixture. Dispose removes it.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "bui-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly UnitFolder As String = Path.Combine(Root, "unit")
    ''' <summary>
    ''' The /dest pattern given in the constructor expanded for ORIS 1234, unit 1, 2020, quarter 1,
    ''' where the tests expect the output.
    ''' </summary>
    Public ReadOnly Generated As String = Path.Combine(Root, "out", "1234_1_2020q1.xml")
    ''' <summary>
    ''' Set once by the single /autoEM run in the constructor; the tests only read it.
    ''' </summary>
    Public ReadOnly ExitCode As Integer

    ''' <summary>
    ''' SO2, CO2 and HI are monitored by CEM, with formulas F-1, F-11 and F-15 and spans for SO2,
    ''' CO2 and flow. Each of the three analyzers sits in its own primary system, built by
    ''' MonSystem.
    ''' </summary>
    Private Shared ReadOnly PlanXml As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
        "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
        "<UnitCapacityData><MaximumHourlyHeatInputCapacity>2500</MaximumHourlyHeatInputCapacity><BeginDate>2019-01-01</BeginDate></UnitCapacityData>" &
        "<MonitoringMethodData><ParameterCode>SO2</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BypassApproachCode>BYMAX</BypassApproachCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
        "<MonitoringMethodData><ParameterCode>CO2</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
        "<MonitoringMethodData><ParameterCode>HI</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
        "<MonitoringFormulaData><FormulaID>F01</FormulaID><ParameterCode>SO2</ParameterCode><FormulaCode>F-1</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
        "<MonitoringFormulaData><FormulaID>F04</FormulaID><FormulaCode>F-11</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
        "<MonitoringFormulaData><FormulaID>F05</FormulaID><ParameterCode>HI</ParameterCode><FormulaCode>F-15</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
        "<MonitoringSpanData><ComponentTypeCode>SO2</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPCValue>450</MPCValue><SpanValue>500</SpanValue><FullScaleRange>500</FullScaleRange><SpanUnitsOfMeasureCode>PPM</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<MonitoringSpanData><ComponentTypeCode>CO2</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPCValue>14</MPCValue><SpanValue>20</SpanValue><FullScaleRange>20</FullScaleRange><SpanUnitsOfMeasureCode>PCT</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<MonitoringSpanData><ComponentTypeCode>FLOW</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPFValue>30000000</MPFValue><FlowSpanValue>30000000</FlowSpanValue><FlowFullScaleRange>35000000</FlowFullScaleRange><SpanUnitsOfMeasureCode>SCFH</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<MonitoringLoadData><MaximumLoadValue>200</MaximumLoadValue><MaximumLoadUnitsOfMeasureCode>MW</MaximumLoadUnitsOfMeasureCode><LowerOperationBoundary>20</LowerOperationBoundary><UpperOperationBoundary>200</UpperOperationBoundary><NormalLevelCode>H</NormalLevelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringLoadData>" &
        "<ComponentData><ComponentID>A01</ComponentID><ComponentTypeCode>SO2</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
        "<ComponentData><ComponentID>A03</ComponentID><ComponentTypeCode>CO2</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
        "<ComponentData><ComponentID>A04</ComponentID><ComponentTypeCode>FLOW</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode></ComponentData>" &
        MonSystem("100", "SO2", "A01") & MonSystem("300", "CO2", "A03") & MonSystem("400", "FLOW", "A04") &
        "</UnitData></MonitoringLocationData></MonitoringPlan>"

    Private Shared Function MonSystem(ByVal mid As String, ByVal type As String, ByVal cid As String) As String
        ' Builds a primary NFS system from 2019 that holds exactly one component, the one passed
        ' in cid.
        Return "<MonitoringSystemData><MonitoringSystemID>" & mid & "</MonitoringSystemID><SystemTypeCode>" & type & "</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>NFS</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>" &
            "<MonitoringSystemComponentData><ComponentID>" & cid & "</ComponentID><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemComponentData></MonitoringSystemData>"
    End Function

    Public Sub New()
        ' Named to match CedarDir=plant1 in the INI file written below, which is relative to Root.
        Dim data As String = Path.Combine(Root, "plant1")
        Directory.CreateDirectory(Path.Combine(data, "values"))
        Directory.CreateDirectory(UnitFolder)
        ' The DAHS 1 section points at the plant1 folder and names the site PLANT1.
        File.WriteAllLines(Path.Combine(Root, "Cedar5.INI"), {"[Dahs1]", "SiteID=PLANT1", "DahsComputerName=localhost", "CedarDir=plant1", "SQLConfig=config", "SQLData=data"})
        File.WriteAllText(Path.Combine(UnitFolder, "plan.xml"), PlanXml)
        ' Holds the absolute unit folder and plan path. The database elements are left empty, so
        ' no databases are used.
        File.WriteAllText(Path.Combine(Root, "facility.xml"),
            "<BreezeConfig><Facility><ORIS>1234</ORIS><FacilityName>Plant</FacilityName>" &
            "<Unit><UnitID>1</UnitID><UnitFolder>" & UnitFolder & "</UnitFolder><UnitMonPlanFile>" & Path.Combine(UnitFolder, "plan.xml") & "</UnitMonPlanFile></Unit>" &
            "<DahsInfo><FirstDate>2019-01-01 00</FirstDate><LastDate /><CedarConfigDB /><CedarDataDB /><CedarUserDB /></DahsInfo></Facility></BreezeConfig>")
        File.WriteAllLines(Path.Combine(data, "units.txt"), {"Unit=1" & vbTab & "ORIS=1234" & vbTab & "EDRUnitID=1"})
        ' Maps each data source name to the numeric PID whose value file holds its series. Each
        ' PID is the name's digits without dashes.
        Dim pids As New Dictionary(Of String, Integer) From {{"1-405-2-00-01", 140520001}, {"1-406-2-00-01", 140620001}, {"1-301-2-00-01", 130120001}, {"1-303-2-00-01", 130320001}, {"1-304-2-00-01", 130420001}}
        ' Each PID is declared with an hourly interval type.
        File.WriteAllLines(Path.Combine(data, "params.txt"), pids.Values.Select(Function(p) "PID=" & p & vbTab & "IntervalType=h").ToArray())
        ' Pairs each item suffix with its data source: a PID name for measured series, a component
        ' or system ID, or a constant.
        Dim config = {({"UNIT.TIME", "1-405-2-00-01"}), ({"UNIT.LOAD", "1-406-2-00-01"}), ({"UNIT.SO2BYPASS", "0"}), ({"UNIT.FCFACTOR", "1800"}),
                      ({"SO2PPM.VMC", "1-301-2-00-01"}), ({"SO2PPM.CID", "A01"}), ({"SO2PPM.MID", "100"}), ({"SO2PPM.BIAS", "1.000"}), ({"SO2PPM.MDPSTART", "2020-01-01"}),
                      ({"CO2.VMC", "1-303-2-00-01"}), ({"CO2.CID", "A03"}), ({"CO2.MID", "300"}), ({"CO2.MDPSTART", "2020-01-01"}),
                      ({"FLOW.VMC", "1-304-2-00-01"}), ({"FLOW.CID", "A04"}), ({"FLOW.MID", "400"}), ({"FLOW.BIAS", "1.000"}), ({"FLOW.MDPSTART", "2020-01-01"})}
        ' IDs are 1-based positions in config, and each item name is prefixed 001234.1.
        File.WriteAllLines(Path.Combine(data, "breezeecmps.txt"), config.Select(Function(c, i) "ID=" & (i + 1) & vbTab & "ItemName=001234.1." & c(0) & vbTab & "DataSource=" & c(1)).ToArray())
        ' Three days of operation at 100 MW, SO2 190 ppm, CO2 10 %, flow 1.0E7 scfh; then the unit is off.
        For Each series In {({"1-405-2-00-01", "1"}), ({"1-406-2-00-01", "100"}), ({"1-301-2-00-01", "190"}), ({"1-303-2-00-01", "10"}), ({"1-304-2-00-01", "10000000"})}
            ' Operating time covers all of Q1 2020: 91 days (leap February) × 24 = 2184 hours. The
            ' other series get only 72.
            Dim hours As Integer = If(series(0) = "1-405-2-00-01", 91 * 24, 72)
            ' Timestamps are written in invariant culture. Only hours below 72 carry the series
            ' value; later operating-time hours get 0, so the unit is off after 3 January.
            File.WriteAllLines(Path.Combine(data, "values", pids(series(0)) & ".txt"), Enumerable.Range(0, hours).Select(Function(h) "T=" & New Date(2020, 1, 1).AddHours(h).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) & vbTab & "V=" & If(h < 72, series(1), "0") & vbTab & "MC=0").ToArray())
        Next
        ' Must exist before the run, because the program finds the facility file through this
        ' setting.
        WriteUserSettings(Path.Combine(Root, "facility.xml"))
        ' The output folder is created ahead of the run so that the destination can be written.
        Directory.CreateDirectory(Path.GetDirectoryName(Generated))
        ' The single run that all tests in the Plant collection check.
        ExitCode = RunProgram("/autoEM", "/oris=1234", "/unit=1", "/y=2020", "/q=1", "/dest=" & Path.Combine(Root, "out", "{ORIS}_{UNIT}_{YYYY}q{Q}.xml"), "/nologo")
    End Sub

    ''' <summary>
    ''' The program's user.config under this plant's HOME, where Mono keeps a program's user
    ''' settings: .local/share/&lt;company&gt;/&lt;exe&gt;_Url_&lt;SHA-1 of the exe's URL&gt;.
    ''' </summary>
    Private Sub WriteUserSettings(ByVal facilityFile As String)
        Dim exe As String = ProgramPath()
        ' The lowercase hex SHA-1 of the UTF-8 bytes of the exe's absolute URI, which names the
        ' settings folder.
        Dim hash As String = String.Concat(SHA1.Create().ComputeHash(Encoding.UTF8.GetBytes(New Uri(exe).AbsoluteUri)).Select(Function(b) b.ToString("x2")))
        ' Lives under Root/home, the HOME that RunProgram gives the program.
        Dim folder As String = Path.Combine(Root, "home", ".local", "share", "Breeze75", "Breeze75.exe_Url_" & hash)
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "user.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration><configSections>" &
            "<sectionGroup name=""userSettings"" type=""System.Configuration.UserSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"">" &
            "<section name=""Lantarel.Breeze.UI.Properties.Settings1"" type=""System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"" requirePermission=""false"" />" &
            "</sectionGroup></configSections><userSettings><Lantarel.Breeze.UI.Properties.Settings1>" &
            "<setting name=""FacilityFile"" serializeAs=""String""><value>" & facilityFile & "</value></setting>" &
            "</Lantarel.Breeze.UI.Properties.Settings1></userSettings></configuration>")
    End Sub

    Private Shared Function ProgramPath() As String
        ' The program is expected beside the test assembly.
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Breeze75.exe")
    End Function

    ''' <summary>Runs Breeze75.exe with these arguments until it ends (at most two minutes); its exit code.</summary>
    Public Function RunProgram(ByVal ParamArray args As String()) As Integer
        ' Each argument is quoted, so paths containing spaces reach the program as single
        ' arguments.
        Dim info As New ProcessStartInfo("mono", """" & ProgramPath() & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        info.UseShellExecute = False
        ' Redirects user settings to the user.config written under Root/home. With XDG_DATA_HOME
        ' removed, Mono falls back to HOME/.local/share.
        info.EnvironmentVariables("HOME") = Path.Combine(Root, "home")
        info.EnvironmentVariables.Remove("XDG_DATA_HOME")
        ' Points the program at Root, where the INI file lies.
        info.EnvironmentVariables("CEDAR5_SYSTEM_FOLDER") = Root
        ' Makes Mono ignore case and backslash differences in paths.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(info)
            ' 120000 ms is two minutes. A hung run is killed so that it does not outlive the test.
            If Not program.WaitForExit(120000) Then
                program.Kill()
                Throw New TimeoutException("Breeze75.exe " & String.Join(" ", args) & " did not end.")
            End If
            Return program.ExitCode
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Also deletes files that the tests added, such as the official and copy folders.
        Directory.Delete(Root, True)
    End Sub
End Class

''' <summary>The test classes that share the one plant and its one /autoEM run.</summary>
<CollectionDefinition("Plant")>
Public Class PlantCollection
    Implements ICollectionFixture(Of PlantFixture)
End Class

''' <summary>
''' AutoGenEM's /autoEM job as the program runs it from the command line.
''' </summary>
<Collection("Plant")>
Public Class AutoGenEMTests

    ''' <summary>
    ''' The one fixture that xUnit shares among all classes in the Plant collection.
    ''' </summary>
    Private ReadOnly mPlant As PlantFixture

    Public Sub New(ByVal plant As PlantFixture)
        mPlant = plant
    End Sub

    <Fact>
    Public Sub AutoEMWritesTheQuartersEmissionsFileToTheDestination()
        ' A failed run makes the file checks below meaningless, so the exit code is checked first.
        Assert.Equal(0, mPlant.ExitCode)
        Dim doc As XDocument = XDocument.Load(mPlant.Generated)
        Assert.Equal("1234", doc.Root.Element("ORISCode").Value)
        Assert.Equal("2020", doc.Root.Element("Year").Value)
        Assert.Equal("1", doc.Root.Element("Quarter").Value)
        ' Hours whose operating time is anything other than "0".
        Dim operating = doc.Root.Elements("HourlyOperatingData").Where(Function(h) h.Element("OperatingTime").Value <> "0").ToList()
        ' The three days written by the fixture: 3 × 24 = 72 hours.
        Assert.Equal(72, operating.Count)
        Dim first As XElement = operating.First()
        Assert.Equal("100", first.Element("HourLoad").Value)
        Dim so2 As XElement = first.Elements("MonitorHourlyValueData").Single(Function(m) m.Element("ParameterCode").Value = "SO2C")
        Assert.Equal("190", so2.Element("UnadjustedHourlyValue").Value)
        Dim co2 As XElement = first.Elements("DerivedHourlyValueData").Single(Function(m) m.Element("ParameterCode").Value = "CO2")
        ' Compared as a decimal, so a text such as "57.0" still matches.
        Assert.Equal(57D, Decimal.Parse(co2.Element("AdjustedHourlyValue").Value, CultureInfo.InvariantCulture))   ' F-11: 5.7E-7 * 10 * 1.0E7
        ' The destination is a copy of the file written into the unit's candidates folder, beside its log.
        Dim work As String = Path.Combine(mPlant.UnitFolder, "Work 2020q1")
        ' Single throws unless the candidates folder holds exactly one XML file.
        Assert.Equal(File.ReadAllText(mPlant.Generated), File.ReadAllText(Directory.GetFiles(Path.Combine(work, "Candidate Files"), "*.xml").Single()))
        ' The run's one log file must record success.
        Assert.Contains("--Result=Success", File.ReadAllText(Directory.GetFiles(Path.Combine(work, "Logs")).Single()))
    End Sub

    <Fact>
    Public Sub CopyTakesTheOfficialFileInsteadOfGenerating()
        ' The official file is placed in the unit's Official Data folder under the same base name
        ' plus " official".
        Dim official As String = Path.Combine(mPlant.UnitFolder, "Official Data", "1234_1_2020q1 official.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(official))
        File.Copy(mPlant.Generated, official)
        ' The generated file carries comments, so the missing comments checked below are due to
        ' /nocomments.
        Assert.Contains("<!--", File.ReadAllText(official))
        Dim dest As String = Path.Combine(mPlant.Root, "copy", "1234_1_2020q1.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(dest))
        ' Counted before the run, so the run can be shown to add no candidate file.
        Dim candidates As Integer = Directory.GetFiles(Path.Combine(mPlant.UnitFolder, "Work 2020q1", "Candidate Files")).Length

        ' /copy takes the official file, and /nocomments removes its comments.
        Assert.Equal(0, mPlant.RunProgram("/autoEM", "/oris=1234", "/unit=1", "/y=2020", "/q=1", "/dest=" & dest, "/copy", "/nocomments", "/nologo"))

        ' The official file without its comments; nothing new was generated.
        Dim copied As String = File.ReadAllText(dest)
        Assert.DoesNotContain("<!--", copied)
        ' Comments are not elements, so removing them must leave the root's element count
        ' unchanged.
        Assert.Equal(XDocument.Load(official).Root.Elements().Count(), XDocument.Parse(copied).Root.Elements().Count())
        ' An unchanged count shows that the copy run generated nothing new.
        Assert.Equal(candidates, Directory.GetFiles(Path.Combine(mPlant.UnitFolder, "Work 2020q1", "Candidate Files")).Length)
    End Sub
End Class
