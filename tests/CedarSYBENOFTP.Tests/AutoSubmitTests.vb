Imports System.IO

''' <summary>
''' The /AUTO job as the program runs it: CedarSYBENOFTP.exe in its own process, with a host data
''' folder (Cedar5.INI, parameters, values, the SYBENO:FTP lookup items) and a local FTP server;
''' and the window's jobs, shown in this process (one collection with the INI tests, since the host
''' folder is named by an environment variable).
''' </summary>
<Collection("Host folder")>
Public Class AutoSubmitTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own instance and so its own folder; the 32 hex digits of the GUID keep
    ''' runs apart, and Dispose deletes the whole tree.
    ''' </summary>
    Private ReadOnly mRoot As String = Path.Combine(Path.GetTempPath(), "sybeno-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' This folder is the CedarDir of the single DAHS section written below, so the parameter,
    ''' value, lookup and alarm files all live here.
    ''' </summary>
    Private ReadOnly mData As String = Path.Combine(mRoot, "plant1")
    Private ReadOnly mServer As LocalFtpServer
    Private ReadOnly mDay As Date = Date.Now.Date.AddDays(-1)
    ''' <summary>
    ''' The file name repeats the FileNamePrefix lookup item, PLANTX, followed by yesterday as
    ''' yyyyMMdd, so it names the file an /AUTO run is expected to upload.
    ''' </summary>
    Private ReadOnly mFileName As String = String.Format("PLANTX_{0:yyyyMMdd}.csv", Date.Now.Date.AddDays(-1))

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(mData, "values"))
        ' The server's root is the "ftp" folder, and "incoming" under it is the folder that the
        ' FTPDirectory lookup item names.
        Directory.CreateDirectory(Path.Combine(mRoot, "ftp", "incoming"))
        ' The user name and password match the UserName and UserPassword lookup items, so the
        ' program's login succeeds.
        mServer = New LocalFtpServer(Path.Combine(mRoot, "ftp"), "sybeno", "secret")
        ' Cedar5.INI sits in mRoot, which the child process is pointed to through
        ' CEDAR5_SYSTEM_FOLDER; DahsComputerName=localhost keeps the DAHS local.
        File.WriteAllLines(Path.Combine(mRoot, "Cedar5.INI"), {
            "[Dahs1]", "SiteID=PLANT1", "DahsComputerName=localhost", "CedarDir=" & mData,
            "SQLAlarms=Data Source=p1;Initial Catalog=alarms", "SQLConfig=Data Source=p1;Initial Catalog=config",
            "SQLData=Data Source=p1;Initial Catalog=data", "SQLDataShortTerm=Data Source=p1;Initial Catalog=st",
            "SQLRealtime=Data Source=p1;Initial Catalog=rt"})
        ' Two SYBENO parameters: NOx hourly, named by user spare 2, value and flag stored as
        ' "value,flag"; fuel daily, named by the parameter, flag stored as the last character. A
        ' parameter of another type is not sent.
        File.WriteAllLines(Path.Combine(mData, "params.txt"), {
            "PID=101" & vbTab & "Type=65" & vbTab & "Name=NOx stack" & vbTab & "SV-42=NOX" & vbTab & "SV-43=True" & vbTab & "SV-13=3600",
            "PID=102" & vbTab & "Type=65" & vbTab & "Name=FUEL" & vbTab & "SV-43=False" & vbTab & "SV-13=86400",
            "PID=103" & vbTab & "Type=1" & vbTab & "Name=SO2"})
        ' The point at mDay plus 24 hours falls on the next day and must not appear, which is why
        ' the upload test expects no 99 row.
        File.WriteAllLines(Path.Combine(mData, "values", "101.txt"), {Point(mDay, "12.5,V"), Point(mDay.AddHours(1), "13.0,M"), Point(mDay.AddHours(24), "99,V")})
        ' The point a day before mDay is outside the day; "350.2A" is expected back as value 350.2
        ' with flag A.
        File.WriteAllLines(Path.Combine(mData, "values", "102.txt"), {Point(mDay, "350.2A"), Point(mDay.AddDays(-1), "1.0A")})
        ' FTPSite carries the server's Url, whose port is picked at run time.
        Dim items As New Dictionary(Of String, String) From {
            {"SiteName", "Plant One"}, {"UserName", "sybeno"}, {"UserPassword", "secret"},
            {"FTPSite", mServer.Url}, {"FTPDirectory", "incoming"}, {"FileNamePrefix", "PLANTX"}}
        ' Each item becomes one row keyed by site PLANT1 and by the name SYBENO:FTP: followed by
        ' the key.
        File.WriteAllLines(Path.Combine(mData, "lookup.txt"), items.Select(Function(i) "Site=PLANT1" & vbTab & "Name=SYBENO:FTP:" & i.Key & vbTab & "Value=" & i.Value))
    End Sub

    ''' <summary>
    ''' Formats one stored value, e.g. mDay plus one hour with "13.0,M" gives T= with the time part
    ''' T01:00:00, then V=13.0,M and MC=1.
    ''' </summary>
    Private Shared Function Point(ByVal tstamp As Date, ByVal text As String) As String
        Return "T=" & tstamp.ToString("yyyy-MM-ddTHH:mm:ss") & vbTab & "V=" & text & vbTab & "MC=1"
    End Function

    Private Sub RunAuto()
        ' The built program runs under mono for DAHS 1; its path is quoted because the base folder
        ' may hold spaces.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CedarSYBENOFTP.exe") & """ /AUTO /DAHSID=1")
        ' Environment variables can only be set for the child when the shell is not used.
        info.UseShellExecute = False
        info.EnvironmentVariables("CEDAR5_SYSTEM_FOLDER") = mRoot
        ' MONO_IOMAP=all lets Mono match paths regardless of case and of backslashes.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(info)
            ' A run longer than two minutes (120000 ms) fails the test instead of hanging it.
            Assert.True(program.WaitForExit(120000), "the /AUTO run did not end")
            ' The refused-upload tests also expect exit code 0, so a run reports failures as alarm
            ' rows, not through its exit code.
            Assert.Equal(0, program.ExitCode)
        End Using
    End Sub

    ''' <summary>
    ''' The host's alarm rows written by the run, as their Source and Message fields.
    ''' </summary>
    Private Function Alarms() As List(Of String)
        Dim fileName As String = Path.Combine(mData, "alarms.txt")
        ' With no alarm file the list is empty, so the Assert.Equal against a one-row array fails
        ' with a readable difference.
        If Not File.Exists(fileName) Then Return New List(Of String)
        ' Each tab-separated row is reduced to its first Source= and Message= fields joined by a
        ' space; First throws if a row lacks either field.
        Return File.ReadAllLines(fileName).Select(Function(l) l.Split(ControlChars.Tab).First(Function(f) f.StartsWith("Source=")) & " " & l.Split(ControlChars.Tab).First(Function(f) f.StartsWith("Message="))).ToList()
    End Function

    <Fact>
    Public Sub AutoUploadsYesterdaysFileWithARowPerHourAndPerDay()
        RunAuto()

        Dim uploaded As String = Path.Combine(mRoot, "ftp", "incoming", mFileName)
        Assert.True(File.Exists(uploaded), "nothing uploaded")
        Dim rows As String() = File.ReadAllLines(uploaded)
        Dim dateText As String = mDay.ToString("MM-dd-yyyy")
        Dim expected As New List(Of String) From {"SITE=Plant One", "#PARAMETER,DATE(mm-dd-yyyy),HOUR,VALUE,FLAG",
            "NOX," & dateText & ",00,12.5,V", "NOX," & dateText & ",01,13.0,M"}
        ' Hours 02 to 23 have no stored NOX value, yet each still gets a row with an empty value
        ' and flag, so the hourly parameter always gives 24 rows.
        For hour As Integer = 2 To 23
            expected.Add(String.Format("NOX,{0},{1:00},", dateText, hour))
        Next hour
        ' FUEL has no SV-42 and so is named by its parameter name; PID 103 is of another type and
        ' must give no row.
        expected.Add("FUEL," & dateText & ",00,350.2,A")
        Assert.Equal(expected, rows)
        ' The date in the alarm text follows the current culture's short date format.
        Assert.Equal({"Source=SYBENOFTP-0002 Message=Successfully submitted SYBENO FTP data for '" & mDay.ToShortDateString() & "'"}, Alarms())
    End Sub

    <Fact>
    Public Sub AutoLeavesAFileAlreadyOnTheSiteAndRaisesAnAlarm()
        Dim existing As String = Path.Combine(mRoot, "ftp", "incoming", mFileName)
        ' A file already on the site must survive the run: the run does not delete it or write
        ' over it.
        File.WriteAllText(existing, "SITE=earlier")

        RunAuto()

        Assert.Equal("SITE=earlier", File.ReadAllText(existing))
        Assert.Equal({"Source=SYBENOFTP-0001 Message=Did not submit SYBENO FTP data for '" & mDay.ToShortDateString() & "'; did not delete existing file"}, Alarms())
    End Sub

    <Fact>
    Public Sub AutoDoesNotUploadWhenTheSiteCannotBeListed()
        Dim existing As String = Path.Combine(mRoot, "ftp", "incoming", mFileName)
        File.WriteAllText(existing, "SITE=earlier")
        ' The session threads read this flag, so every NLST from the run is answered 550.
        mServer.RefuseListing = True

        RunAuto()

        Assert.Equal("SITE=earlier", File.ReadAllText(existing))
        Assert.Equal({"Source=SYBENOFTP-0016 Message=Did not submit SYBENO FTP data for '" & mDay.ToShortDateString() & "'; could not list the FTP site"}, Alarms())
    End Sub

    Private Function OpenWindow() As frmMain
        ' The window runs in this process, so the variable is set here rather than in a child's
        ' environment; Dispose clears it.
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", mRoot)
        Dim form As New frmMain
        ' Showing the form makes its controls visible and enabled before the buttons and menu are
        ' clicked.
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub SubmitOfADayChosenInThePickerHasItsDailyRow()
        Using form As frmMain = OpenWindow()
            ' A day chosen in the picker keeps the picker's time of day.
            Find(Of DateTimePicker)(form, "dtmPicker").Value = mDay.AddHours(14).AddMinutes(37)
            Find(Of Button)(form, "cmdSubmitFTP").PerformClick()
        End Using

        Dim rows As String() = File.ReadAllLines(Path.Combine(mRoot, "ftp", "incoming", mFileName))
        ' The daily row follows the hourly rows, so it is the last row of the file.
        Assert.Equal("FUEL," & mDay.ToString("MM-dd-yyyy") & ",00,350.2,A", rows.Last())
    End Sub

    <Fact>
    Public Sub SettingsSavedWithOKLeaveTheWindowUsable()
        Using dialogs As New DialogAnswers, form As frmMain = OpenWindow()
            ' The queued action answers the settings dialog the menu opens: it sets the prefix to
            ' PLANTY and clicks OK.
            dialogs.Answers.Enqueue(Sub(d)
                                        Find(Of TextBox)(d, "txtFilePrefix").Text = "PLANTY"
                                        Click(d, "OK")
                                    End Sub)
            Dim fileMenu = CType(Find(Of MenuStrip)(form, "MenuStrip1").Items("FileToolStripMenuItem"), ToolStripMenuItem)
            fileMenu.DropDownItems("SettingsToolStripMenuItem").PerformClick()
            ' Unexpected must stay Nothing, and the window must be enabled again once the dialog
            ' has closed.
            Assert.Null(dialogs.Unexpected)
            Assert.True(form.Enabled)
        End Using
        ' The new prefix must reach lookup.txt once the window is disposed.
        Assert.Contains("Name=SYBENO:FTP:FileNamePrefix" & vbTab & "Value=PLANTY", File.ReadAllText(Path.Combine(mData, "lookup.txt")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the variable keeps a later test in the collection from reading a deleted
        ' folder.
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", Nothing)
        mServer.Dispose()
        Directory.Delete(mRoot, True)
    End Sub
End Class
