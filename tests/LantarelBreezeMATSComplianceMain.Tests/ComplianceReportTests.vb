Imports System.IO
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports QuarterType = Lantarel.Breeze.XmlEmissions.QuarterType
Imports ComplianceMain = Lantarel.Breeze.MATSComplianceMain.Main

''' <summary>
''' Unit 1 of ORIS 1234 monitors its MATS SO2 rate (SO2RH) by CEM; the report covers the first
''' quarter of 2024. Each operating day runs hours 10 and 11, whose MATS SO2 rates (MODC 36) are
''' averaged over the last 30 MATS operating days, the earlier ones read from the official file of
''' the quarter before.
''' </summary>
Public Class ComplianceReportTests
    Implements IDisposable

    ''' <summary>
    ''' First day of the quarter under report, shared by every data array and by the ComplianceMain
    ''' calls.
    ''' </summary>
    Private Shared ReadOnly Quarter As New Date(2024, 1, 1)
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own folder, message list
    ''' and handler.
    ''' </summary>
    Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), "MATSCOMP_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mMessages As New List(Of String)
    ''' <summary>
    ''' Records only the source location of each raised message, for the MATSCOMP-0004 check.
    ''' </summary>
    Private ReadOnly mHandler As MessageRaising.LantarelMessageEventHandler = Sub(s, e) mMessages.Add(e.SourceLocation)

    Public Sub New()
        ' The official subfolder must exist before any history file is written into it.
        Directory.CreateDirectory(Path.Combine(mFolder, "official"))
        AddHandler MessageRaising.LantarelMessage, mHandler
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler MessageRaising.LantarelMessage, mHandler
        ' The recursive delete removes the plan, history file and PDF. The handler is removed
        ' first, so messages from later tests are not recorded here.
        Directory.Delete(mFolder, True)
    End Sub

    ''' <summary>
    ''' Writes a minimal plan for unit 1 whose only method is SO2RH by CEM, starting at hour 0 of
    ''' methodBegin. That start date decides whether history is read and which days show NA.
    ''' </summary>
    Private Function Plan(ByVal methodBegin As Date) As MonitoringPlan
        Dim file As String = Path.Combine(mFolder, "plan.xml")
        System.IO.File.WriteAllText(file, "<MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version><MonitoringLocationData><UnitID>1</UnitID><UnitData>" &
            "<NonLoadBasedIndicator>0</NonLoadBasedIndicator><MonitoringMethodData><ParameterCode>SO2RH</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode>" &
            "<BeginDate>" & methodBegin.ToString("yyyy-MM-dd") & "</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData></UnitData></MonitoringLocationData></MonitoringPlan>")
        Dim wrapper As New MonPlanWrapper()
        Assert.True(wrapper.ReadFromFile(file, False))
        Return wrapper.RawMP
    End Function

    ' The official file of Q4 2023: days are (date, rate, flag of hour 11, flag of hour 10).
    Private Sub WriteHistoryQ4(ByVal ParamArray days As Tuple(Of Date, Decimal, MATSStartupShutdownFlagType, MATSStartupShutdownFlagType)())
        Dim data As New Emissions With {.ORISCode = "1234", .Year = "2023", .Quarter = QuarterType.Quarter4, .Version_ = Emissions.EmissionsSchemaVersionType_.V18}
        data.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = "1", .ParameterCode = SummaryValueParameterCodeType.OPTIME, .CurrentReportingPeriodTotal_ = 60D})
        For Each d In days
            For Each hour As Integer In {10, 11}
                ' Each hour is fully operating. Hour 11 takes the tuple's third item as its flag
                ' and hour 10 takes the fourth.
                Dim hod As New HourlyOperatingData With {.UnitStackPipeID_ = "1", .DateHour_ = d.Item1.AddHours(hour), .OperatingTime_ = 1D,
                                                         .MATSStartupShutdownFlag = If(hour = 11, d.Item3, d.Item4)}
                hod.MATSDerivedHourlyValueData.Add(New MATSDerivedHourlyValueData With {.ParameterCode = MATSDerivedHourlyParameterCodeType.SO2RH,
                                                   .UnadjustedHourlyValue = d.Item2.ToString(Globalization.CultureInfo.InvariantCulture), .MODCCode = MODCCodeType.modc36})
                data.HourlyOperatingData.Add(hod)
            Next
        Next
        ' The name 2023Q4.xml places the file as the official data of the quarter before Q1 2024.
        Assert.True(New EmissionsWrapper(data).WriteToFile(Path.Combine(mFolder, "official", "2023Q4.xml")))
    End Sub

    ''' <summary>The quarter's reported hourly data of unit 1, as the emissions engine leaves it.</summary>
    Private Shared Function ReportData(ByVal ParamArray days As Tuple(Of Date, Decimal, MATSStartupShutdownFlagType, MATSStartupShutdownFlagType)()) As DPADictionary
        ' Each key ties an array to ORIS 1234, unit "1" and one parameter, so the compliance code
        ' can find the array in the dictionary.
        Dim key = Function(p As ReportedHourlyDataParameterEnum) ReportedHourlyData.AssembleKey(1234, "1", p, Nothing)
        Dim opTime As New DPANumeric(Of TermiteDecimal)("op", Quarter, key(ReportedHourlyDataParameterEnum.Unit_Time))
        Dim flags As New DPA(Of MATSStartupShutdownFlagType)("flag", Quarter, key(ReportedHourlyDataParameterEnum.Unit_MATSSUSDFlag))
        Dim rate As New DPANumeric(Of TermiteDecimal)("rate", Quarter, key(ReportedHourlyDataParameterEnum.MATS_SO2Rate_Value))
        Dim modc As New DPANumeric(Of TermiteDecimal)("modc", Quarter, key(ReportedHourlyDataParameterEnum.MATS_SO2Rate_MODC))
        ' Every hour of the quarter starts as not operating, with flag None and null rate and
        ' MODC. Only hours 10 and 11 of the listed days are then filled.
        opTime.SetAllValues(0D)
        flags.SetAllValues(MATSStartupShutdownFlagType.None)
        rate.SetAllValues(TermiteDecimal.Null)
        modc.SetAllValues(TermiteDecimal.Null)
        For Each d In days
            For Each hour As Integer In {10, 11}
                opTime.SetValue(d.Item1.AddHours(hour), 1D)
                rate.SetValue(d.Item1.AddHours(hour), d.Item2)
                modc.SetValue(d.Item1.AddHours(hour), 36D)
                flags.SetValue(d.Item1.AddHours(hour), If(hour = 11, d.Item3, d.Item4))
            Next
        Next
        Dim report As New DPADictionary
        For Each dpa As IDPA In New IDPA() {opTime, flags, rate, modc}
            ' Each array is stored under the key it was built with.
            report.Add(dpa.Key, dpa)
        Next
        Return report
    End Function

    ''' <summary>
    ''' Both hours default to Operating, so the day counts as a MATS operating day unless a flag
    ''' says otherwise.
    ''' </summary>
    Private Shared Function Day(ByVal d As Date, ByVal rate As Decimal, Optional ByVal flag11 As MATSStartupShutdownFlagType = MATSStartupShutdownFlagType.Operating,
                                Optional ByVal flag10 As MATSStartupShutdownFlagType = MATSStartupShutdownFlagType.Operating) As Tuple(Of Date, Decimal, MATSStartupShutdownFlagType, MATSStartupShutdownFlagType)
        Return Tuple.Create(d, rate, flag11, flag10)
    End Function

    ' Runs the four steps as 032's MATSComplianceGenerator does and reads the PDF back with
    ' pdftotext: the row of each day of the month, the Day column first.
    Private Function Run(ByVal main As ComplianceMain, ByRef stepResults As Boolean()) As Dictionary(Of String, String())
        Dim pdf As String = Path.Combine(mFolder, "compliance.pdf")
        ' The array literal evaluates all four steps in order even if one fails, so later steps
        ' still run and every result is kept.
        stepResults = {main.Step01_SetMATSMethodologies(), main.Step02_LoadHistoryData(), main.Step03_CalculateComplianceData(), main.Step04_ExportFile(pdf)}
        ' -layout keeps the table columns aligned, and "-" sends the text to standard output.
        Dim psi As New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim pdfText As String
        Using p As Process = Process.Start(psi)
            ' Output is read to the end before WaitForExit, so a full pipe cannot block the
            ' process.
            pdfText = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
        Dim rows As New Dictionary(Of String, String())
        For Each line As String In pdfText.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            ' Cells are split on runs of two or more spaces, so single spaces inside a cell such
            ' as "4.000 - 1 Day(s)" stay put.
            Dim cells() As String = Text.RegularExpressions.Regex.Split(line.Trim(), "\s{2,}")
            ' The first cell is the key and only the first line with that key is kept, so header
            ' lines such as "ORIS: 1234" become keys too.
            If Not rows.ContainsKey(cells(0)) Then rows.Add(cells(0), cells)
        Next
        Return rows
    End Function

    <Fact>
    Public Sub RollingAveragesCarryOnFromTheLastQuarterAndGoIntoThePdf()
        ' Q4 2023: a high day, a startup-only day (no MATS operating day), then 29 days at 1 every
        ' other day, so the last 30 operating days reach back to Nov 1.
        Dim history As New List(Of Tuple(Of Date, Decimal, MATSStartupShutdownFlagType, MATSStartupShutdownFlagType)) From {Day(#11/1/2023#, 100D), Day(#12/2/2023#, 9D, MATSStartupShutdownFlagType.Startup, MATSStartupShutdownFlagType.Startup)}
        ' i from 0 to 28 gives Nov 3, Nov 5, … Dec 29. With Nov 1 that makes 30 operating days,
        ' while the startup-only Dec 2 adds none.
        history.AddRange(Enumerable.Range(0, 29).Select(Function(i) Day(#11/3/2023#.AddDays(2 * i), 1D)))
        WriteHistoryQ4(history.ToArray())
        Dim folder As New HistoryFolder(Path.Combine(mFolder, "official"))
        Assert.True(folder.ParseFiles())

        ' Jan 3 has a startup at hour 10 and a shutdown at hour 11, so it has no operating hour.
        ' Jan 4 has one operating hour and one shutdown hour.
        Dim report As DPADictionary = ReportData(Day(#1/2/2024#, 4D), Day(#1/3/2024#, 9D, MATSStartupShutdownFlagType.Shutdown, MATSStartupShutdownFlagType.Startup), Day(#1/4/2024#, 4D, MATSStartupShutdownFlagType.Shutdown))

        Dim results() As Boolean = Nothing
        ' The plan's method began before the quarter, so the Q4 history is loaded and the averages
        ' carry on from it.
        Dim rows = Run(New ComplianceMain(Quarter, "Federal Registry ID", Plan(#10/1/2023#), report, folder), results)
        Assert.Equal(New Boolean() {True, True, True, True}, results)

        Assert.True(rows.ContainsKey("ORIS: 1234"))
        Assert.True(rows.ContainsKey("Period: Q1 2024"))
        Assert.True(rows.ContainsKey("30-Day Average: 1 SO2RH"))
        Assert.Equal(New String() {"Day", "January", "February", "March"}, rows("Day"))
        ' Days without operation show OFFLINE, as do all of February and March, which have no
        ' data.
        Assert.Equal(New String() {"1", "OFFLINE", "OFFLINE", "OFFLINE"}, rows("1"))
        ' Jan 2 pushes Nov 1 out: (29 days x 2 hours x 1 + 2 x 4) / 60.
        Assert.Equal(New String() {"2", "1.100", "OFFLINE", "OFFLINE"}, rows("2"))
        ' Jan 3 has no MATS operating hour, so it shows SU/SD and leaves the 30-day window
        ' unchanged for Jan 4.
        Assert.Equal(New String() {"3", "SU/SD", "OFFLINE", "OFFLINE"}, rows("3"))
        ' Jan 4's shutdown hour is left out and Nov 3 drops: (28 x 2 x 1 + 2 x 4 + 4) / 59.
        Assert.Equal(New String() {"4", "1.153", "OFFLINE", "OFFLINE"}, rows("4"))
        ' The rows for the 30th and 31st have three cells because February has no such day, so its
        ' empty column vanishes in the split. Above, 68 / 59 ≈ 1.1525 shows as 1.153.
        Assert.Equal(New String() {"30", "OFFLINE", "OFFLINE"}, rows("30"))
        Assert.Equal(New String() {"31", "OFFLINE", "OFFLINE"}, rows("31"))
    End Sub

    <Fact>
    Public Sub AMethodBegunInTheQuarterReadsNoHistoryAndShowsNABeforeItsStart()
        ' Jan 2's rate of 9 falls before the method's start and enters no average.
        Dim report As DPADictionary = ReportData(Day(#1/2/2024#, 9D), Day(#1/3/2024#, 4D), Day(#1/4/2024#, 2D))
        Dim results() As Boolean = Nothing
        ' The method begins Jan 3 2024, inside the quarter, so no history is needed and the empty
        ' official folder is no failure.
        Dim rows = Run(New ComplianceMain(Quarter, "", Plan(#1/3/2024#), report, New HistoryFolder(Path.Combine(mFolder, "official"))), results)
        Assert.Equal(New Boolean() {True, True, True, True}, results)
        Assert.Equal(New String() {"1", "NA", "OFFLINE", "OFFLINE"}, rows("1"))
        Assert.Equal(New String() {"2", "NA", "OFFLINE", "OFFLINE"}, rows("2"))
        ' With fewer than 30 days the cell adds the day count. Jan 3 averages 4, and Jan 4 gives
        ' (2 × 4 + 2 × 2) / 4 = 3 over 2 days.
        Assert.Equal(New String() {"3", "4.000 - 1 Day(s)", "OFFLINE", "OFFLINE"}, rows("3"))
        Assert.Equal(New String() {"4", "3.000 - 2 Day(s)", "OFFLINE", "OFFLINE"}, rows("4"))
    End Sub

    <Fact>
    Public Sub AMissingHistoryQuarterFailsTheLoadButTheQuarterIsStillAveraged()
        Dim folder As New HistoryFolder(Path.Combine(mFolder, "official"))
        Dim results() As Boolean = Nothing
        ' The method starts Dec 15 2023, so Q4 history is needed, but the official folder is
        ' empty.
        Dim rows = Run(New ComplianceMain(Quarter, "", Plan(#12/15/2023#), ReportData(Day(#1/2/2024#, 4D)), folder), results)
        ' Only the history load fails, raising MATSCOMP-0004. The calculation and the export still
        ' run on the quarter's own data.
        Assert.Equal(New Boolean() {True, False, True, True}, results)
        Assert.Contains("MATSCOMP-0004", mMessages)
        Assert.Equal(New String() {"2", "4.000 - 1 Day(s)", "OFFLINE", "OFFLINE"}, rows("2"))
    End Sub

    <Fact>
    Public Sub WithoutAPlanTheFileSaysNoMATSData()
        Dim results() As Boolean = Nothing
        ' Without a plan, setting methodologies and exporting both report failure, yet a PDF is
        ' still produced whose text holds "No MATS Data.".
        Dim rows = Run(New ComplianceMain(Quarter, "", Nothing, ReportData(), New HistoryFolder(mFolder)), results)
        Assert.Equal(New Boolean() {False, True, True, False}, results)
        Assert.True(rows.ContainsKey("No MATS Data."))
    End Sub

End Class
