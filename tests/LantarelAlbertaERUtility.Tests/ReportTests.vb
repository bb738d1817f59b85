Imports System.Configuration
Imports System.IO
Imports Lantarel.AlbertaERUtility

''' <summary>
''' The monthly report as the program's window runs it: the window reads the AER configuration and
''' the month's data through the host stand-in, the editors save to it, Create writes the file and
''' Submit sends it. Each test lays out the host's data folder: station 1234 of approval 1001, whose
''' status PID holds process codes by the minute, reporting NO2 ppm hourly with its availability.
''' </summary>
Public Class ReportTests
    Implements IDisposable

    ''' <summary>
    ''' Parameter IDs that tie the three host files together: each one appears in params.txt, in the
    ''' aer2.txt records and as the name of its values file, so changing one here changes all of
    ''' them.
    ''' </summary>
    Private Const StatusPID As Integer = 100000100
    Private Const NO2PID As Integer = 100000101
    Private Const AvailPID As Integer = 100000102
    ''' <summary>
    ''' The report file Create is expected to write, made of approval 1001 padded to eight digits
    ''' and then the year and month of Month; the header record carries the same name without its
    ''' extension.
    ''' </summary>
    Private Const FileName As String = "00001001-202303-01.mdf"
    ''' <summary>
    ''' The report month; OpenForm takes the month list index (3 - 1 = 2) and the year text from it,
    ''' and every host row is timed from its first hour.
    ''' </summary>
    Private Shared ReadOnly Month As New Date(2023, 3, 1)

    ''' <summary>
    ''' xUnit builds one class instance per test, so each test gets its own root folder and never
    ''' sees another test's host data; the "N" format writes the GUID as 32 digits without hyphens.
    ''' </summary>
    Private ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), "AERTest" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mOutDir As String = Path.Combine(mDir, "out")
    ''' <summary>
    ''' Read by the field initializers, before the constructor overwrites the variable, so Dispose
    ''' can put back whatever the process had, including Nothing.
    ''' </summary>
    Private ReadOnly mOldSystem As String = Environment.GetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER")

    ''' <summary>
    ''' Creating the out folder also creates the root; the variable points at the root, and the data
    ''' is written before any test opens the window.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(mOutDir)
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", mDir)
        WriteHostData()
    End Sub

    ''' <summary>
    ''' Puts the variable back first, then deletes the root with everything under it, including the
    ''' report and any FTP or script folders a test added.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", mOldSystem)
        Directory.Delete(mDir, True)
    End Sub

    ''' <summary>
    ''' For example, 02:00 on the first day with "V=4" and "MC=0" gives "T=2023-03-01T02:00:00", a
    ''' tab, "V=4", a tab, "MC=0"; HH is the 24-hour clock.
    ''' </summary>
    Private Shared Function Row(ByVal time As Date, ByVal ParamArray fields As String()) As String
        Return "T=" & time.ToString("yyyy-MM-ddTHH:mm:ss") & vbTab & String.Join(vbTab, fields)
    End Function

    Private Sub WriteHostData()
        Dim data As String = Path.Combine(mDir, "data")
        Directory.CreateDirectory(Path.Combine(data, "values"))
        Directory.CreateDirectory(Path.Combine(data, "shortterm"))
        ' The settings file names "data", the subfolder created above, as the data folder.
        File.WriteAllLines(Path.Combine(mDir, "Cedar5.INI"), {"[Dahs1]", "SiteID=SITE1", "CedarDir=data"})
        ' NO2 and its availability carry Fmt=0.00, which matches the two decimals of 12.50 and
        ' 99.60 in the expected records.
        File.WriteAllLines(Path.Combine(data, "params.txt"), {
            "PID=" & StatusPID & vbTab & "Name=Station status" & vbTab & "DBDataIO=True" & vbTab & "Fmt=0",
            "PID=" & NO2PID & vbTab & "Name=NO2" & vbTab & "DBDataIO=True" & vbTab & "Fmt=0.00",
            "PID=" & AvailPID & vbTab & "Name=NO2 availability" & vbTab & "DBDataIO=True" & vbTab & "Fmt=0.00"})
        ' One status (SS) record and one hourly (RD) record for station 1234; their VMV codes come
        ' back in the report, 99905 on every hourly line and 99934 on the availability line.
        File.WriteAllLines(Path.Combine(data, "aer2.txt"), {
            String.Join(vbTab, "ID=1", "ApprovalID=1001", "StationID=1234", "RecordType=SS", "ReportPID=" & StatusPID, "ReportVMVCode=0"),
            String.Join(vbTab, "ID=2", "ApprovalID=1001", "StationID=1234", "RecordType=RD", "ReportPID=" & NO2PID, "ReportVMVCode=99905",
                        "AvailPID=" & AvailPID, "AvailVMVCode=99934")})

        ' Process codes by the minute, no data elsewhere: shut down (4) from 02:00 to 02:59 and
        ' from 05:00 to 05:29, a manual transition (5) from 07:00 to 07:09.
        Dim status As New List(Of String)
        ' All sixty minutes of hour 2 are shut down, so that hour gets no hourly record, while
        ' hour 5, only half shut down, is still reported.
        For m As Integer = 0 To 59 : status.Add(Row(Month.AddHours(2).AddMinutes(m), "V=4", "MC=0")) : Next
        For m As Integer = 0 To 29 : status.Add(Row(Month.AddHours(5).AddMinutes(m), "V=4", "MC=0")) : Next
        ' These ten minutes give the SS record at 0700 its TRN and put the station back to NOP at
        ' 0710.
        For m As Integer = 0 To 9 : status.Add(Row(Month.AddHours(7).AddMinutes(m), "V=5", "MC=0")) : Next
        File.WriteAllLines(Path.Combine(data, "values", StatusPID & ".txt"), status)
        ' The short-term file holds only the comment at 02:00, which the SS record starting at
        ' 0200 carries as "Planned outage".
        File.WriteAllLines(Path.Combine(data, "shortterm", StatusPID & ".txt"), {Row(Month.AddHours(2), "X=<XValue><AER Comment=""Planned outage"" /></XValue>")})

        ' Hourly NO2, valid except process down at 10:00, a malfunction at 11:00 and an hour
        ' before/hour after substitute at 12:00. The user's edits of 00:00 are in its XValue.
        Dim values As New List(Of String)
        ' 31 days × 24 = 744 hours, so h runs from 0 to 743 with one row each.
        For h As Integer = 0 To 31 * 24 - 1
            ' Every row holds 12.5 whatever its code, so the blank value the report shows at 10:00
            ' and 11:00 comes from the code alone.
            Dim mc As String = If(h = 10, "13", If(h = 11, "16", If(h = 12, "40", "0")))
            values.Add(Row(Month.AddHours(h), "V=12.5", "MC=" & mc))
        Next
        ' Appended to row 0, the 00:00 hour; its attributes come back in hour 0's record as CAL,
        ' Checked, 4321 and QAD.
        values(0) &= vbTab & "X=<XValue><AER Comment=""Checked"" AnalyzerCode=""CAL"" DataQualityFlag=""QAD"" ERCCallReference=""4321"" /></XValue>"
        File.WriteAllLines(Path.Combine(data, "values", NO2PID & ".txt"), values)
        ' The availability series holds only a comment at the month's first hour and no V, yet the
        ' report shows 99.60: 740 valid hours out of 743 operating hours is 99.596, which rounds
        ' to 99.60.
        File.WriteAllLines(Path.Combine(data, "values", AvailPID & ".txt"), {Row(Month, "X=<XValue><AER Comment=""Avail note"" /></XValue>")})
    End Sub

    ''' <summary>
    ''' Find searches every nested child; if no control has the name, indexing the empty result
    ''' throws, and a control of another type fails the cast, so a renamed control fails the test at
    ''' once.
    ''' </summary>
    Private Shared Function Ctl(Of C As Control)(ByVal parent As Control, ByVal name As String) As C
        Return CType(parent.Controls.Find(name, True)(0), C)
    End Function

    ''' <summary>
    ''' Looks up the settings class by its full name in the program's assembly and reads its shared
    ''' Default property with no instance; values set through it stay on that shared object for
    ''' later tests in the same process.
    ''' </summary>
    Private Shared Function Settings() As ApplicationSettingsBase
        Dim t As Type = GetType(frmMain).Assembly.GetType("Lantarel.AlbertaERUtility.My.MySettings")
        Return CType(t.GetProperty("Default").GetValue(Nothing, Nothing), ApplicationSettingsBase)
    End Function

    ''' <summary>
    ''' Opens the window on approval 1001 for March 2023, the file to go to the out folder.
    ''' </summary>
    Private Function OpenForm() As frmMain
        ' Show raises the Load event before any of the fields below are set.
        Dim form As New frmMain
        form.Show()
        ' Month.Month - 1 = 2, the third entry of the month list.
        Ctl(Of ComboBox)(form, "cmbMonth").SelectedIndex = Month.Month - 1
        Ctl(Of ComboBox)(form, "cmbYear").Text = CStr(Month.Year)
        ' Create writes into the out folder, which is where ReportLines looks for the file.
        Ctl(Of TextBox)(form, "txtSubmissionFolder").Text = mOutDir
        Ctl(Of TextBox)(form, "txtEmail").Text = "ops@plant.example"
        ' The Create test checks the header record's e-mail field against this same address.
        Settings()("HHEmail") = "ops@plant.example"
        Return form
    End Function

    ''' <summary>
    ''' Throws if Create wrote nothing under the expected name.
    ''' </summary>
    Private Function ReportLines() As String()
        Return File.ReadAllLines(Path.Combine(mOutDir, FileName))
    End Function

    <Fact>
    Public Sub CreateWritesTheMonthsRecordsFromHostData()
        Using form As frmMain = OpenForm()
            Ctl(Of Button)(form, "cmdCreate").PerformClick()
            ' The window shows the full path joined with a backslash.
            Assert.Equal(mOutDir & "\" & FileName, Ctl(Of TextBox)(form, "txtFileName").Text)
        End Using

        Dim lines As String() = ReportLines()
        ' The header fields are HH, the padded approval, today's date as yyyyMMdd, the e-mail
        ' address, the report month and the file name without its extension.
        Assert.Equal("HH|00001001|" & Now.ToString("yyyyMMdd") & "|ops@plant.example|202303|00001001-202303-01|", lines(0))
        ' A status record where the station's status code changes, the stored comment with it.
        Assert.Equal({"SS|I|1234|20230301|0000|NOP|", "SS|I|1234|20230301|0200|SHD|Planned outage", "SS|I|1234|20230301|0300|NOP|",
                      "SS|I|1234|20230301|0500|SHD|", "SS|I|1234|20230301|0530|NOP|", "SS|I|1234|20230301|0700|TRN|",
                      "SS|I|1234|20230301|0710|NOP|"}, lines.Skip(1).Take(7).ToArray())
        ' An hourly record for every hour the station operated (all but 02:00), then availability.
        Dim rd As List(Of String) = lines.Skip(8).Take(lines.Length - 9).ToList()
        ' rd holds everything between the seven SS records and the EOF line: 744 hours less the
        ' fully shut-down hour 2 gives 743 hourly records, plus one availability record.
        Assert.Equal(31 * 24 - 1 + 1, rd.Count)
        ' Finds an hour of the first day by its leading fields; {0:00} pads the hour, so 5 gives
        ' "0500", and an hour with no record yields Nothing.
        Dim hour As Func(Of Integer, String) = Function(h) rd.FirstOrDefault(Function(l) l.StartsWith(String.Format("RD|I|1234|2615|1|1HR|ppm|2438|20230301|{0:00}00|", h)))
        Assert.Equal("RD|I|1234|2615|1|1HR|ppm|2438|20230301|0000|12.50|CAL|1HR|99905|AVG|||Checked|NOP|4321|QAD||", hour(0))
        ' Every minute of 02:00 is shut down, so this hour has no record.
        Assert.Null(hour(2))
        ' Half of this hour is shut down, and its record carries PAR in the field where hour 0
        ' carries CAL.
        Assert.Equal("RD|I|1234|2615|1|1HR|ppm|2438|20230301|0500|12.50|PAR|1HR|99905|AVG||||NOP||||", hour(5))
        ' The transition minutes put TRN in the status field and leave the code field blank.
        Assert.Equal("RD|I|1234|2615|1|1HR|ppm|2438|20230301|0700|12.50||1HR|99905|AVG||||TRN||||", hour(7))
        ' Invalid values are left out (the box is not checked); substituted ones are reported.
        Assert.Equal("RD|I|1234|2615|1|1HR|ppm|2438|20230301|1000||UOL|1HR|99905|AVG||||NOP||||", hour(10))
        ' MC 13 at 10:00 gives a blank value with UOL; MC 16 here gives a blank value with OTH and
        ' adds MDA.
        Assert.Equal("RD|I|1234|2615|1|1HR|ppm|2438|20230301|1100||OTH|1HR|99905|AVG||||NOP||MDA||", hour(11))
        ' The substitute code keeps 12.50 and puts the substitution method's text in the comment
        ' field.
        Assert.Equal("RD|I|1234|2615|1|1HR|ppm|2438|20230301|1200|12.50||1HR|99905|AVG|||Method 1 Substitution - Average of Hour Before/Hour After|NOP||MDA||", hour(12))
        ' 740 of the 743 operating hours hold valid, measured data.
        Assert.Equal("RD|I|1234|2602|1|1MON|%|2525|20230301|0000|99.60||1MON|99934|CML|||Avail note|NOP||||", rd.Last())
        ' The file ends with the EOF trailer line.
        Assert.Equal("EOF", lines.Last())
    End Sub

    <Fact>
    Public Sub CommentEditedInTheIntervalEditorIsSavedAndReported()
        Using form As frmMain = OpenForm()
            ' Single fails unless exactly one tab has the title "1HR".
            Dim page As TabPage = Ctl(Of TabControl)(form, "TabControl1").TabPages.Cast(Of TabPage)().Single(Function(p) p.Text = "1HR")
            ' The tab's first control is taken as the hourly editor; any other control there fails
            ' the cast.
            Dim editor As RDIntervalEditor = CType(page.Controls(0), RDIntervalEditor)
            Dim grid As Xceed.Grid.GridControl = Ctl(Of Xceed.Grid.GridControl)(editor, "GridControl1")
            ' Data row 0 is the 00:00 hour, whose stored comment is "Checked"; the cell key names
            ' the station, VMV code, interval and statistic before the column.
            grid.DataRows(0).Cells("00001234:099905:HR_1:AVG:Comment").Value = "Rechecked"
            Assert.True(editor.HasUnsavedEdits)
            ' SaveEdits returns True once the edit is saved; the record built afterwards shows the
            ' new comment and still has CAL, 4321 and QAD from the same XValue.
            Assert.True(editor.SaveEdits())
            Ctl(Of Button)(form, "cmdCreate").PerformClick()
        End Using

        ' Index 8 is the first hourly record, after the header and the seven SS records.
        Assert.Equal("RD|I|1234|2615|1|1HR|ppm|2438|20230301|0000|12.50|CAL|1HR|99905|AVG|||Rechecked|NOP|4321|QAD||", ReportLines()(8))
    End Sub

    <Fact>
    Public Sub AFlareStationsSO2IsReportedInTonnes()
        ' Flare SO2 (VMV 107195) on the same station, from its own PID.
        Const FlarePID As Integer = 100000103
        ' The extra PID is appended to params.txt and aer2.txt before OpenForm, so station 1234
        ' has a second RD record when the window opens.
        Dim data As String = Path.Combine(mDir, "data")
        File.AppendAllLines(Path.Combine(data, "params.txt"), {"PID=" & FlarePID & vbTab & "Name=Flare SO2" & vbTab & "DBDataIO=True" & vbTab & "Fmt=0.00"})
        File.AppendAllLines(Path.Combine(data, "aer2.txt"), {String.Join(vbTab, "ID=3", "ApprovalID=1001", "StationID=1234", "RecordType=RD", "ReportPID=" & FlarePID, "ReportVMVCode=107195")})
        ' A single value at 01:00, since the check below needs only one record with unit t.
        File.WriteAllLines(Path.Combine(data, "values", FlarePID & ".txt"), {Row(Month.AddHours(1), "V=0.25", "MC=0")})
        Using form As frmMain = OpenForm()
            Ctl(Of Button)(form, "cmdCreate").PerformClick()
        End Using

        ' The NO2 records have 2615 and ppm in these positions; the flare record has to carry 2616
        ' and t there.
        Assert.Contains(ReportLines(), Function(l) l.StartsWith("RD|I|1234|2616|1|1HR|t|"))
    End Sub

    <Fact>
    Public Sub PreviewOpensTheCreatedFile()
        ' The desktop's opener, found first on the PATH, notes the file it is given.
        Dim bin As String = Path.Combine(mDir, "bin")
        ' The script writes this file, not the program, so its content is the argument the opener
        ' was given.
        Dim opened As String = Path.Combine(mDir, "opened.txt")
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        Directory.CreateDirectory(bin)
        ' A two-line shell script that echoes its first argument into opened.txt; vbLf gives it
        ' the Unix line ends the shell reads.
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & opened & """" & vbLf)
        ' WaitForExit makes sure the script is executable before Preview can start it.
        Process.Start("chmod", "+x """ & Path.Combine(bin, "xdg-open") & """").WaitForExit()
        Try
            ' Putting bin first, with ":" as the separator, makes this script the opener found
            ' before any other on the PATH.
            Environment.SetEnvironmentVariable("PATH", bin & ":" & oldPath)
            ' End Using disposes the two objects in reverse order, the window first and then the
            ' dialog answers.
            Using dialogs As New DialogAnswers, form As frmMain = OpenForm()
                Ctl(Of Button)(form, "cmdCreate").PerformClick()
                Ctl(Of Button)(form, "cmdPreview").PerformClick()
                Assert.Null(dialogs.Unexpected)
            End Using
            ' The opener runs as a separate process and may finish after Preview returns, so the
            ' test polls every 100 ms for up to 20 s; if the file never appears, ReadAllText below
            ' throws.
            Dim waited As Stopwatch = Stopwatch.StartNew()
            Do Until File.Exists(opened) OrElse waited.Elapsed.TotalSeconds > 20
                Threading.Thread.Sleep(100)
            Loop
            ' TrimEnd drops the newline that echo adds; here the path is joined with "/".
            Assert.Equal(mOutDir & "/" & FileName, File.ReadAllText(opened).TrimEnd())
        Finally
            ' PATH belongs to the whole process, so it is put back even when an assertion fails.
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
    End Sub

    <Fact>
    Public Sub SubmitUploadsTheFileToTheSettingsFtpSite()
        ' The upload folder has to exist under the server's root before the upload.
        Directory.CreateDirectory(Path.Combine(mDir, "ftp", "incoming"))
        Using ftp As New LocalFtpServer(Path.Combine(mDir, "ftp"), "aer", "secret")
            Try
                ' The site is the server's URL with the folder appended, and the user and password
                ' match the ones the server was started with.
                Settings()("FTPSite") = ftp.Url & "/incoming"
                Settings()("FTPUser") = "aer"
                Settings()("FTPPassword") = "secret"
                Using form As frmMain = OpenForm()
                    Ctl(Of Button)(form, "cmdCreate").PerformClick()
                    Ctl(Of Button)(form, "cmdSubmit").PerformClick()
                End Using
                ' Compares the written file and the uploaded one byte for byte.
                Assert.Equal(File.ReadAllBytes(Path.Combine(mOutDir, FileName)), File.ReadAllBytes(Path.Combine(ftp.Root, "incoming", FileName)))
            Finally
                ' The settings object is shared, so the FTP values are cleared even after a
                ' failure, before the server is disposed.
                Settings()("FTPSite") = ""
                Settings()("FTPUser") = ""
                Settings()("FTPPassword") = ""
            End Try
        End Using
    End Sub

End Class
