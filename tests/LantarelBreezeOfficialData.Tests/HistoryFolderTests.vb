Imports System.IO
Imports Lantarel.Common.General
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlQACert
Imports IndicatorType = Lantarel.Breeze.XmlQACert.IndicatorType
Imports QuarterType = Lantarel.Breeze.XmlEmissions.QuarterType

''' <summary>
''' Each test gets a fresh instance of this class under xUnit, so the constructor and Dispose
''' bracket every test with its own empty folder on disk.
''' </summary>
Public Class HistoryFolderTests
    Implements IDisposable

    ''' <summary>
    ''' A GUID in "N" form makes the folder name unique per instance, so tests running in parallel
    ''' never see each other's files.
    ''' </summary>
    Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), "BODTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes everything a test wrote, including the unreadable and
        ' duplicate files some tests plant on purpose.
        Directory.Delete(mFolder, True)
    End Sub

    ''' <summary>
    ''' Builds one reported hour with a single NOXC value. Its MODC is what LoadHourlyData later
    ''' turns into a monitor code on the NOx series.
    ''' </summary>
    Private Shared Function NewHour(ByVal uspID As String, ByVal hour As Date, ByVal opTime As Decimal, ByVal noxPpm As Decimal, ByVal modc As MODCCodeType) As HourlyOperatingData
        Dim hod As New HourlyOperatingData With {.UnitStackPipeID_ = uspID, .DateHour_ = hour, .OperatingTime_ = opTime}
        hod.MonitorHourlyValueData.Add(New MonitorHourlyValueData With {.ParameterCode = MonitorHourlyParameterCodeType.NOXC,
                                       .AdjustedHourlyValue_ = noxPpm, .MODCCode = modc})
        Return hod
    End Function

    ' Q2 2024 for unit 1; Q3 2024 for stack CS001 and unit 1, so the Q3 file's key names both.
    Private Function WriteEmissionsFile(ByVal name As String, ByVal quarter As QuarterType, ByVal ids As String(), ByVal ParamArray hours As HourlyOperatingData()) As String
        ' Only the quarter varies between files; ORIS 1234 and year 2024 are fixed, so every file
        ' written here lands in the same plant and year.
        Dim data As New Emissions With {.ORISCode = "1234", .Year = "2024", .Quarter = quarter, .Version_ = Emissions.EmissionsSchemaVersionType_.V18}
        For Each id As String In ids
            ' Each ID gets an OPTIME summary row with the totals 42.25 and 20.5 that the summary
            ' test checks against.
            data.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = id, .ParameterCode = SummaryValueParameterCodeType.OPTIME,
                                      .CurrentReportingPeriodTotal_ = 10D, .YearToDateTotal_ = 42.25D, .OzoneSeasonToDateTotal_ = 20.5D})
        Next
        ' Hours may be empty, as in the scan test, which leaves the file with summary rows only.
        data.HourlyOperatingData.AddRange(hours)
        Dim file As String = Path.Combine(mFolder, name)
        ' Writing is asserted here so that a later failure points at loading, not at a file that
        ' was never written.
        Assert.True(New EmissionsWrapper(data).WriteToFile(file))
        Return file
    End Function

    Private Sub WriteQAFile()
        Dim data As New QualityAssuranceAndCert With {.ORISCode = "1234", .Version_ = QualityAssuranceAndCert.QASchemaVersionType_.V13}
        ' The test window checks rely on this RATA ending at 7 May 11:21 and belonging only to
        ' stack CS001.
        data.TestSummaryData.Add(New TestSummaryData With {.USPID = "CS001", .TestTypeCode = TestTypeCodeType.RATA, .MonitoringSystemID = "N01",
                                 .TestNumber = "RATA-24-1", .TestReasonCode = TestReasonCodeType.QA, .TestResultCode = TestSummaryTestResultCodeType.PASSED,
                                 .GracePeriodIndicator = IndicatorType.Item0,
                                 .BeginDateTime_ = New Date(2024, 5, 7, 9, 0, 0), .EndDateTime_ = New Date(2024, 5, 7, 11, 21, 0)})
        Assert.True(New QACertWrapper(data).WriteToFile(Path.Combine(mFolder, "qa.xml")))
    End Sub

    Private Sub WriteTwoQuarters()
        ' The Q2 hour is the last one of June and the Q3 hour the first of July. This makes a
        ' range spanning the two files cross a file boundary between adjacent hours.
        WriteEmissionsFile("q2.xml", QuarterType.Quarter2, {"1"},
                           NewHour("1", New Date(2024, 6, 30, 22, 0, 0), 1D, 40.5D, MODCCodeType.modc01))
        WriteEmissionsFile("q3.xml", QuarterType.Quarter3, {"CS001", "1"},
                           NewHour("1", New Date(2024, 7, 1, 0, 0, 0), 0.5D, 38D, MODCCodeType.modc06))
    End Sub

    <Fact>
    Public Sub LoadsHourlyAndSummaryDataAcrossTheQuartersOfAFolder()
        WriteTwoQuarters()
        WriteQAFile()

        ' ParseFiles is called through the loader's Folder before any load is asked for.
        Dim loader As New HistoryDataLoader(mFolder)
        Assert.True(loader.Folder.ParseFiles())
        Assert.Equal(2, loader.Folder.EmissionFiles.Count)
        Assert.Equal(1, loader.Folder.QACertFiles.Count)

        ' Jun 30 22:00 to Jul 1 01:00 spans both files; hours without a record did not operate.
        Dim opTime As IDPANumeric = DirectCast(loader.LoadHourlyData(1234, "1", New Date(2024, 6, 30, 22, 0, 0), New Date(2024, 7, 1, 1, 0, 0),
                                               "optime", True, HistoryLoadableHourlyParameter.Unit_Time), IDPANumeric)
        ' The range includes its end hour, which gives four values: 22:00 reads 1 from Q2, 23:00
        ' has no record and reads 0, 00:00 reads 0.5 from Q3, and 01:00 reads 0.
        Assert.Equal(New Decimal() {1D, 0D, 0.5D, 0D}, Enumerable.Range(0, 4).Select(Function(i) opTime.GetValue_Decimal(i).ValueOrZero).ToArray())

        ' The NOx values carry their MODC as a monitor code; Q4 has no file.
        Dim nox = DirectCast(loader.LoadHourlyData(1234, "1", New Date(2024, 6, 30, 22, 0, 0), New Date(2024, 10, 1, 0, 0, 0),
                             "nox", True, HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC), DPANumeric(Of TermiteDecimalMC))
        Assert.Equal(40.5D, nox.GetValue(0).Value)
        Assert.Equal(MCFunctions.MCEnum.MC_Normal, nox.GetValue(0).MC)
        Assert.False(nox.GetValue(1).HasValue)
        Assert.Equal(38D, nox.GetValue(2).Value)
        Assert.Equal(MCFunctions.MCEnum.MC_Substitute_AvgHBHA, nox.GetValue(2).MC)
        Assert.False(nox.GetValue(nox.Count - 1).HasValue)
        Assert.Equal(MCFunctions.MCEnum.MC_InsufficientData, nox.GetValue(nox.Count - 1).MC)

        ' 15 Aug picks the Q3 file, and the key is built from the quarter's last day, 30 Sep. A
        ' date in Q1, which has no file, gives an empty result rather than failing.
        Dim summary As HistorySummaryData = Assert.Single(loader.LoadSummaryData(1234, "1", New Date(2024, 8, 15)).Values)
        Assert.Equal(42.25D, summary.AnnualTotal)
        Assert.Equal(20.5D, summary.OzoneSeasonTotal)
        Assert.Equal(HistorySummaryData.AssembleKey(1234, "1", New Date(2024, 9, 30), summary.Parameter), summary.Key)
        Assert.Empty(loader.LoadSummaryData(1234, "1", New Date(2024, 2, 1)))
    End Sub

    <Fact>
    Public Sub QAFilesGiveTheTestsThatEndInTheWindow()
        WriteTwoQuarters()
        WriteQAFile()
        Dim folder As New HistoryFolder(mFolder)
        Assert.True(folder.ParseFiles())

        ' Found keys take the form "USPID TestNumber". The window from 1 Apr to 30 Jun 23:00
        ' contains the RATA's end at 7 May 11:21.
        Dim found = folder.QACertFiles.GetTestSummarySortedList(1234, "CS001", TestTypeCodeType.RATA, New Date(2024, 4, 1), New Date(2024, 6, 30, 23, 0, 0))
        Assert.Equal("CS001 RATA-24-1", Assert.Single(found.Keys))
        ' With only 7 May 10:00, which is before the RATA ends at 11:21, nothing is found.
        Assert.Empty(folder.QACertFiles.GetTestSummarySortedList(1234, "CS001", TestTypeCodeType.RATA, New Date(2024, 5, 7, 10, 0, 0)))
        ' Unit 1 has no RATA in the QA file, so the same window finds nothing for it.
        Assert.Empty(folder.QACertFiles.GetTestSummarySortedList(1234, "1", TestTypeCodeType.RATA, New Date(2024, 6, 30, 23, 0, 0)))
    End Sub

    ''' <summary>
    ''' The test begins two hours before it ends. Each call gets its own bias factor, so a looked-up
    ''' value shows which RATA supplied it.
    ''' </summary>
    Private Shared Function NewRATA(ByVal number As String, ByVal ended As Date, ByVal bias As Decimal) As TestSummaryData
        Dim tsd As New TestSummaryData With {.USPID = "CS001", .TestTypeCode = TestTypeCodeType.RATA, .MonitoringSystemID = "N01",
                                             .TestNumber = number, .TestReasonCode = TestReasonCodeType.QA, .TestResultCode = TestSummaryTestResultCodeType.PASSED,
                                             .GracePeriodIndicator = IndicatorType.Item0, .BeginDateTime_ = ended.AddHours(-2), .EndDateTime_ = ended}
        tsd.Items.Add(New RATAData With {.NumberOfLoadLevels_ = 1D, .RelativeAccuracy_ = 4.5D, .OverallBiasAdjustmentFactor_ = bias})
        Return tsd
    End Function

    ' Two RATAs of one system in the quarter, the later one first in the file.
    Private Function ParseTwoRATAs() As HistoryFolder
        Dim data As New QualityAssuranceAndCert With {.ORISCode = "1234", .Version_ = QualityAssuranceAndCert.QASchemaVersionType_.V13}
        ' RATA-B ends on 7 May and is added before RATA-A, which ends on 10 Apr. Any
        ' earliest-first result must therefore come from sorting by date, not from file order.
        data.TestSummaryData.Add(NewRATA("RATA-B", New Date(2024, 5, 7, 11, 0, 0), 1.02D))
        data.TestSummaryData.Add(NewRATA("RATA-A", New Date(2024, 4, 10, 11, 0, 0), 1.05D))
        Assert.True(New QACertWrapper(data).WriteToFile(Path.Combine(mFolder, "qa.xml")))
        Dim folder As New HistoryFolder(mFolder)
        Assert.True(folder.ParseFiles())
        Return folder
    End Function

    <Fact>
    Public Sub ReturnEarliestGivesTheEarlierOfTwoTestsOfASeries()
        ' Both RATAs end in the window, but ReturnEarliest keeps only RATA-A of 10 Apr, although
        ' it comes second in the file.
        Dim found = ParseTwoRATAs().QACertFiles.GetTestSummarySortedList(1234, "CS001", "N01", "", TestTypeCodeType.RATA, New Date(2024, 4, 1), New Date(2024, 6, 30, 23, 0, 0),
                                                                         HistoryQACertFileCollection.QATestReturnOptions.ReturnEarliest)
        Assert.Equal("CS001 RATA-A", Assert.Single(found.Keys))
    End Sub

    ' The hours after the quarter's last RATA take its bias factor, the hours before it the earlier one's.
    <Fact>
    Public Sub BiasFactorsOfTheQuarterFollowItsRATAs()
        ' The date 15 May selects Q2, so the array covers 1 Apr to 30 Jun 23:00.
        Dim dpa As DPA(Of TermiteDecimal) = ParseTwoRATAs().QACertFiles.GetBiasFactorsDPAForQuarter(New Date(2024, 5, 15), 1234, "CS001", "N01")
        Assert.Equal(1.02D, dpa.GetValue(New Date(2024, 6, 30, 23, 0, 0)).Value)
        ' RATA-B's own end hour, 11:00, already takes its factor of 1.02, while the hour before
        ' it, 10:00, still has RATA-A's 1.05.
        Assert.Equal(1.02D, dpa.GetValue(New Date(2024, 5, 7, 11, 0, 0)).Value)
        Assert.Equal(1.05D, dpa.GetValue(New Date(2024, 5, 7, 10, 0, 0)).Value)
    End Sub

    <Fact>
    Public Sub DuplicateAndUnreadableFilesFailTheParseButTheRestIsRead()
        Dim q3 As String = WriteEmissionsFile("q3.xml", QuarterType.Quarter3, {"1"},
                                              NewHour("1", New Date(2024, 7, 1, 0, 0, 0), 0.5D, 38D, MODCCodeType.modc01))
        ' A byte-for-byte copy repeats the same ORIS, unit and quarter as q3.xml.
        File.Copy(q3, Path.Combine(mFolder, "q3-copy.xml"))
        File.WriteAllText(Path.Combine(mFolder, "notes.txt"), "not a history file")
        WriteQAFile()

        Dim folder As New HistoryFolder(mFolder)
        ' The parse reports failure, yet exactly one emissions file and the QA file are still
        ' loaded.
        Assert.False(folder.ParseFiles())
        Assert.Equal(1, folder.EmissionFiles.Count)
        Assert.Equal(1, folder.QACertFiles.Count)
        ' The indexer finds the kept Q3 file by a date inside the quarter. ItemOrNothing gives
        ' Nothing for a unit that no file holds.
        Assert.NotNull(folder.EmissionFiles(1234, "1", New Date(2024, 9, 1)))
        Assert.Null(folder.EmissionFiles.ItemOrNothing(1234, "2", New Date(2024, 9, 1)))
    End Sub

    ' A flat EDR file: header 100 (ORIS, quarter, year), unit record 504 and hourly record 300.
    <Fact>
    Public Sub ReadsOperatingTimeFromAFlatEDRFile()
        ' The unit ID is padded to six characters. The hourly record holds 24070101 and then an
        ' operating time of 0.75, which the assert below places at 1 Jul 01:00.
        File.WriteAllLines(Path.Combine(mFolder, "q3.edr"), {"100" & "001234" & "3" & "2024", "504" & "1     ",
                                                              "300" & "1     " & "24070101" & "0.75"})
        Dim loader As New HistoryDataLoader(mFolder)
        Assert.True(loader.Folder.ParseFiles())
        ' The flat file is indexed like an XML file, by ORIS, unit and a date in its quarter.
        Dim edr As HistoryEmissionFile = loader.Folder.EmissionFiles(1234, "1", New Date(2024, 7, 1))
        Assert.Equal(HistoryFileFormatVersion.EDR, edr.FileFormat)

        Dim opTime As IDPANumeric = DirectCast(loader.LoadHourlyData(1234, "1", New Date(2024, 7, 1, 0, 0, 0), New Date(2024, 7, 1, 2, 0, 0),
                                               "optime", True, HistoryLoadableHourlyParameter.Unit_Time), IDPANumeric)
        ' Hours 00:00 to 02:00 give three values, and only 01:00 has a record.
        Assert.Equal(New Decimal() {0D, 0.75D, 0D}, Enumerable.Range(0, 3).Select(Function(i) opTime.GetValue_Decimal(i).ValueOrZero).ToArray())
    End Sub

    ' The first load column (22) is blank, so the load is read from the second one (28).
    <Fact>
    Public Sub ReadsLoadFromTheSecondColumnOfAFlatEDRFileWhenTheFirstIsBlank()
        ' The prefix is 3 + 6 + 8 + 4 = 21 characters long, so the blank field fills columns 22 to
        ' 27 and "   150" fills columns 28 to 33.
        File.WriteAllLines(Path.Combine(mFolder, "q3.edr"), {"100" & "001234" & "3" & "2024", "504" & "1     ",
                                                              "300" & "1     " & "24070101" & "1.00" & "      " & "   150"})
        Dim loader As New HistoryDataLoader(mFolder)
        Assert.True(loader.Folder.ParseFiles())
        ' When the start and end are the same hour, the array holds a single value at index 0.
        Dim load As IDPANumeric = DirectCast(loader.LoadHourlyData(1234, "1", New Date(2024, 7, 1, 1, 0, 0), New Date(2024, 7, 1, 1, 0, 0),
                                             "load", True, HistoryLoadableHourlyParameter.Unit_Load), IDPANumeric)
        Assert.Equal(150D, load.GetValue_Decimal(0).ValueOrZero)
    End Sub

    <Fact>
    Public Sub ScanFolderTellsPlansAndEmissionsFiles()
        ' No hours are given, so the file carries only its two summary rows, and the scan reads
        ' the IDs from those.
        WriteEmissionsFile("q3.xml", QuarterType.Quarter3, {"CS001", "1"})
        ' A minimal plan with one unit is enough for the scanner to type it and to read its ORIS
        ' and unit ID.
        File.WriteAllText(Path.Combine(mFolder, "mp.xml"),
            "<MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
            "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator></UnitData></MonitoringLocationData></MonitoringPlan>")
        WriteQAFile()

        ' Results are keyed by bare file name, because Filename may be a full path.
        Dim results = FileScanner.ScanFolder(mFolder, False).ToDictionary(Function(r) Path.GetFileName(r.Filename))
        Assert.Equal(3, results.Count)
        Dim em As FileScanner.FileScanResults = results("q3.xml")
        Assert.Equal(FileScanner.ScannedFileType.EMData, em.FileType)
        Assert.Equal(1234, em.Oris)
        ' The IDs come back in the order of the file's summary rows, with CS001 first.
        Assert.Equal(New String() {"CS001", "1"}, em.USPIDs)
        Assert.Equal(2024, em.EmYear)
        Assert.Equal(3, em.EmQuarter)
        Dim mp As FileScanner.FileScanResults = results("mp.xml")
        Assert.Equal(FileScanner.ScannedFileType.Monplan, mp.FileType)
        Assert.Equal(1234, mp.Oris)
        Assert.Equal(New String() {"1"}, mp.USPIDs)
        ' The QA file is still listed, but as Unknown.
        Assert.Equal(FileScanner.ScannedFileType.Unknown, results("qa.xml").FileType)

        ' A folder that does not exist gives Nothing, not an empty list.
        Assert.Null(FileScanner.ScanFolder(Path.Combine(mFolder, "missing"), False))
    End Sub

End Class
