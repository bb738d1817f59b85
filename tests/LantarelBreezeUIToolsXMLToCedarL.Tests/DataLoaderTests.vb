Imports System.IO

''' <summary>
''' Load Data and the "*" buttons of the loader against the host stand-in (stubs/C5WrapperDN), in a
''' host data folder made for each test by the bridge's TestHost: Cedar5.INI names site PLANT1,
''' found through CEDAR5_SYSTEM_FOLDER, with its data in plant1.
''' </summary>
<Collection("Host")>
Public Class DataLoaderTests
    Implements IDisposable

    ''' <summary>
    ''' Distinct parameter IDs that the loader is told to write to and that the tests read back by.
    ''' </summary>
    Private Const cSO2 As Integer = 308820507
    Private Const cFlow As Integer = 308820508
    Private Const cAnalyzer As Integer = 308820509
    Private Const cZeroCal As Integer = 308820510
    Private Const cUpscaleCal As Integer = 308820511
    Private ReadOnly mHost As New TestHost()
    ''' <summary>
    ''' The emissions file lives in the per-test host root, so tests never see each other's input.
    ''' </summary>
    Private ReadOnly mXml As String = Path.Combine(mHost.Root, "emissions.xml")

    Public Sub Dispose() Implements IDisposable.Dispose
        mHost.Dispose()
    End Sub

    ''' <summary>
    ''' One hour of the given unit on 2024-01-01, with SO2 and flow readings, both with MODC 01. An
    ''' empty flow string gives an empty UnadjustedHourlyValue element.
    ''' </summary>
    Private Shared Function Hour(ByVal unit As String, ByVal hr As Integer, ByVal so2 As String, ByVal flow As String) As String
        Return String.Format("<HourlyOperatingData><UnitID>{0}</UnitID><Date>2024-01-01</Date><Hour>{1}</Hour><OperatingTime>1.00</OperatingTime>" &
            "<MonitorHourlyValueData><ParameterCode>SO2C</ParameterCode><UnadjustedHourlyValue>{2}</UnadjustedHourlyValue><MODCCode>01</MODCCode></MonitorHourlyValueData>" &
            "<MonitorHourlyValueData><ParameterCode>FLOW</ParameterCode><UnadjustedHourlyValue>{3}</UnadjustedHourlyValue><MODCCode>01</MODCCode></MonitorHourlyValueData>" &
            "</HourlyOperatingData>", unit, hr, so2, flow)
    End Function

    ''' <summary>
    ''' A daily calibration of unit 1 summarised at 10:15 on 2024-01-02. The zero is injected at
    ''' 10:05 and the upscale at 10:15; zero reads 0.5 against 0.0, and upscale reads 240 against
    ''' 250.
    ''' </summary>
    Private Shared Function DailyCal(ByVal cid As String, ByVal result As String) As String
        Return "<DailyTestSummaryData><UnitID>1</UnitID><Date>2024-01-02</Date><Hour>10</Hour><Minute>15</Minute><MonitoringSystemID>S01</MonitoringSystemID>" &
            "<ComponentID>" & cid & "</ComponentID><TestTypeCode>DAYCAL</TestTypeCode><TestResultCode>" & result & "</TestResultCode><SpanScaleCode>H</SpanScaleCode>" &
            "<DailyCalibrationData><OnLineOffLineIndicator>1</OnLineOffLineIndicator><UpscaleGasCode>HIGH</UpscaleGasCode>" &
            "<ZeroInjectionDate>2024-01-02</ZeroInjectionDate><ZeroInjectionHour>10</ZeroInjectionHour><ZeroInjectionMinute>5</ZeroInjectionMinute>" &
            "<UpscaleInjectionDate>2024-01-02</UpscaleInjectionDate><UpscaleInjectionHour>10</UpscaleInjectionHour><UpscaleInjectionMinute>15</UpscaleInjectionMinute>" &
            "<ZeroMeasuredValue>0.5</ZeroMeasuredValue><UpscaleMeasuredValue>240.0</UpscaleMeasuredValue><ZeroReferenceValue>0.0</ZeroReferenceValue>" &
            "<UpscaleReferenceValue>250.0</UpscaleReferenceValue><UpscaleGasTypeCode>SO2</UpscaleGasTypeCode><VendorIdentifier>V1</VendorIdentifier>" &
            "<CylinderIdentifier>CC1</CylinderIdentifier><ExpirationDate>2025-01-01</ExpirationDate></DailyCalibrationData></DailyTestSummaryData>"
    End Function

    ''' <summary>
    ''' Wraps the records in an Emissions root for ORIS 1234, quarter 1 of 2024.
    ''' </summary>
    Private Sub WriteEmissionsFile(ByVal ParamArray records As String())
        File.WriteAllText(mXml, "<?xml version=""1.0"" encoding=""utf-8""?><Emissions><ORISCode>1234</ORISCode><Year>2024</Year><Quarter>1</Quarter>" &
                                "<Version>1.8</Version>" & String.Join("", records) & "</Emissions>")
    End Sub

    ''' <summary>
    ''' Writes params.txt into the site's data folder. Each row describes one PID as tab-separated
    ''' key=value pairs.
    ''' </summary>
    Private Sub WriteParams(ByVal ParamArray rows As String())
        File.WriteAllLines(Path.Combine(mHost.DataFolder(1), "params.txt"), rows)
    End Sub

    ''' <summary>
    ''' A Cedar5 loader for site PLANT1 and unit 1 that reads mXml. Tests change single properties
    ''' of it afterwards.
    ''' </summary>
    Private Function NewLoader() As DataLoader
        Return New DataLoader With {.CedarVersionToTarget = DataLoader.CedarTargetVersionEnum.Cedar5, .Cedar5SiteID = "PLANT1",
                                    .Cedar5ConfigDBConnectionString = "config", .Cedar5DataDBConnectionString = "data",
                                    .XMLFilename = mXml, .USPID = "1", .ADFuelCode = "PNG"}
    End Function

    ''' <summary>
    ''' Opens a new DIWrapper on PLANT1 and reads count hourly points of one PID, starting at
    ''' 2024-01-01 00:00.
    ''' </summary>
    Private Shared Function ReadHours(ByVal pid As Integer, ByVal count As Integer) As TermiteDecimalMC()
        Using di As New DIWrapper("PLANT1", "", "", "", "", "", "test")
            Dim dpa = di.Param_GetDPA_TermiteDecimalMC(pid, New Date(2024, 1, 1), count, TimeInterval.OneHour, "k")
            Return Enumerable.Range(0, count).Select(Function(idx) dpa.GetValue(idx)).ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Maps null points to Nothing, so an hour never written and an hour written as null look alike
    ''' here; the MC assertions tell them apart.
    ''' </summary>
    Private Shared Function Values(ByVal points As TermiteDecimalMC()) As Decimal?()
        Return points.Select(Function(p) If(p.IsNull, Nothing, CType(p.Value, Decimal?))).ToArray()
    End Function

    <Fact>
    Public Sub LoadWritesTheUnitsHoursOfTheChosenItemsIntoTheHost()
        WriteEmissionsFile(Hour("1", 0, "10.5", "1000"), Hour("1", 1, "11", "1100"), Hour("2", 2, "99", "9900"), Hour("1", 3, "13", ""))
        Dim dl As DataLoader = NewLoader()
        ' The third Init argument is 0 for SO2 and 10 for flow. SO2 is stored as read (10.5 stays
        ' 10.5), and flow is stored ten times larger (1000 becomes 10000).
        dl.SO2Info.Init("SO2 ppm", cSO2, 0)
        dl.StackFlowInfo.Init("Stack flow", cFlow, 10)

        Assert.True(dl.Load(True))

        ' Hour 2 belongs to unit 2 and stays unwritten; the empty flow of hour 3 is written as null.
        Dim so2 As TermiteDecimalMC() = ReadHours(cSO2, 4)
        Dim flow As TermiteDecimalMC() = ReadHours(cFlow, 4)
        Assert.Equal(New Decimal?() {10.5D, 11D, Nothing, 13D}, Values(so2))
        ' Unit 2's hour was never written, so its SO2 point carries the does-not-exist code. Hour
        ' 3's null flow was written and so must carry a different code.
        Assert.Equal(MCFunctions.MCEnum.MC_DataDoesNotExistInDB, so2(2).MC)
        Assert.Equal(New Decimal?() {10000D, 11000D, Nothing, Nothing}, Values(flow))
        Assert.NotEqual(MCFunctions.MCEnum.MC_DataDoesNotExistInDB, flow(3).MC)
    End Sub

    <Fact>
    Public Sub LoadWritesEachDailyCalOfTheRowAsZeroAndUpscaleQATests()
        ' Both cal PIDs map SV-21 to the analyzer PID, which every written test must report as its
        ' AffectedPID.
        WriteParams("PID=" & cZeroCal & vbTab & "SV-21=" & cAnalyzer, "PID=" & cUpscaleCal & vbTab & "SV-21=" & cAnalyzer)
        ' Only component 110 matches the cal item below, so the PASSED record for 120 must not be
        ' written.
        WriteEmissionsFile(DailyCal("110", "FAILED"), DailyCal("120", "PASSED"))
        Dim dl As DataLoader = NewLoader()
        ' The item is for component 110 at scale H with span 500. With -6, the 10:15 time is moved
        ' to the 10:09 start asserted below.
        dl.CalItems.Add(New DataLoader.OneCalItem("110", "H", 500D, 5D, cZeroCal, cUpscaleCal, -6, True))

        Assert.True(dl.Load(False))

        Using di As New DIWrapper("PLANT1", "", "", "", "", "", "test")
            ' Ordering by PID puts the zero test at index 0 and the upscale test at index 1.
            Dim tests = di.GetQATests(Nothing, Nothing, "C5CAL", Nothing, Nothing, "", "", "").OrderBy(Function(t) t.TestPID).ToList()
            Assert.Equal({cZeroCal, cUpscaleCal}, tests.Select(Function(t) t.TestPID))
            For Each test As QARecordWrapper In tests
                Assert.Equal(cAnalyzer, test.AffectedPID)
                Assert.Equal(New Date(2024, 1, 2, 10, 9, 0), test.QAStartTime.Value)
                Assert.Equal("FAILED", test.Result)
            Next test
            ' The upscale reference 250 is at most 60% of the span 500: a mid level gas, read low.
            Assert.Contains("<GasLevel>ZERO</GasLevel>", tests(0).TestInfo)
            ' The zero test read 0.5 against 0.0, so it fails above; the upscale test read 240
            ' against 250, so it fails below.
            Assert.Contains("<FailAbove>1</FailAbove>", tests(0).TestInfo)
            Assert.Contains("<GasLevel>MID</GasLevel>", tests(1).TestInfo)
            Assert.Contains("<FailBelow>1</FailBelow>", tests(1).TestInfo)
        End Using
    End Sub

    ' A daily cal summary without its calibration data is still written, with empty values.
    <Fact>
    Public Sub LoadWritesADailyCalWithoutCalibrationData()
        ' Same PID map as the calibration test above, so both tests of the summary can be written.
        WriteParams("PID=" & cZeroCal & vbTab & "SV-21=" & cAnalyzer, "PID=" & cUpscaleCal & vbTab & "SV-21=" & cAnalyzer)
        WriteEmissionsFile("<DailyTestSummaryData><UnitID>1</UnitID><Date>2024-01-02</Date><Hour>10</Hour><Minute>15</Minute><MonitoringSystemID>S01</MonitoringSystemID>" &
                           "<ComponentID>110</ComponentID><TestTypeCode>DAYCAL</TestTypeCode><TestResultCode>PASSED</TestResultCode><SpanScaleCode>H</SpanScaleCode></DailyTestSummaryData>")
        Dim dl As DataLoader = NewLoader()
        dl.CalItems.Add(New DataLoader.OneCalItem("110", "H", 500D, 5D, cZeroCal, cUpscaleCal, 0, True))

        Assert.True(dl.Load(False))

        Using di As New DIWrapper("PLANT1", "", "", "", "", "", "test")
            ' The one summary still yields both a zero test and an upscale test.
            Assert.Equal(2, di.GetQATests(Nothing, Nothing, "C5CAL", Nothing, Nothing, "", "", "").Count)
        End Using
    End Sub

    <Fact>
    Public Sub LoadIntoAVersion4HostWritesIntoTheDataDatabasesFolder()
        WriteEmissionsFile(Hour("1", 0, "10.5", "1000"))
        Dim dl As DataLoader = NewLoader()
        ' With Cedar4 the loader writes into the .ced file in the site's data folder, so ReadHours
        ' can still read the hour back through PLANT1.
        dl.CedarVersionToTarget = DataLoader.CedarTargetVersionEnum.Cedar4
        dl.Cedar4ConfigDB = "cedmaster.mdb"
        dl.Cedar4DataDB = Path.Combine(mHost.DataFolder(1), "cem2024.ced")
        dl.Cedar4UserDB = "cedaruser.mdb"
        dl.SO2Info.Init("SO2 ppm", cSO2, 0)

        Assert.True(dl.Load(False))

        Assert.Equal(New Decimal?() {10.5D}, Values(ReadHours(cSO2, 1)))
    End Sub

    <Fact>
    Public Sub StarButtonsTakeTheMultiplierFromTheCedarUnits()
        ' Per-PID units: flow in scf/hr, the SO2 PID in Btu/scf, and the analyzer PID in gal/hr.
        WriteParams("PID=" & cFlow & vbTab & "Units=scf/hr", "PID=" & cSO2 & vbTab & "Units=Btu/scf", "PID=" & cAnalyzer & vbTab & "Units=gal/hr")
        Dim dl As DataLoader = NewLoader()
        dl.ADFuelVolFlowInfo.Init("PNG vol flow", cFlow, 1)
        dl.ADFuelGCVInfo.Init("PNG GCV", cSO2, 1)
        ' The scf/hr volume flow gives a multiplier of 100, and the Btu/scf GCV gives 0.01.
        Assert.Equal(100D, dl.FindGasFlowMultiplier(False))
        Assert.Equal(0.01D, dl.FindGCVMultiplier(False))

        ' Oil units give no gas multiplier, and the factor box is left alone.
        dl.ADFuelVolFlowInfo.Init("PNG vol flow", cAnalyzer, 1)
        ' gal/hr has no gas multiplier, so the result is Nothing.
        Assert.Null(dl.FindGasFlowMultiplier(True))
    End Sub

    <Fact>
    Public Sub LoadFailsWithoutWritingWhenTheSiteIsNotInTheHost()
        WriteEmissionsFile(Hour("1", 0, "10.5", "1000"))
        Dim dl As DataLoader = NewLoader()
        ' PLANT9 is not a site the host's INI names.
        dl.Cedar5SiteID = "PLANT9"
        dl.SO2Info.Init("SO2 ppm", cSO2, 0)

        Assert.False(dl.Load(True))

        ' Load returning False is not enough on its own; no values file for SO2 may exist either.
        Assert.False(File.Exists(Path.Combine(mHost.DataFolder(1), "values", cSO2 & ".txt")))
    End Sub
End Class
