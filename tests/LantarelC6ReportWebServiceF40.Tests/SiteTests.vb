Imports System.IO
Imports System.Net

''' <summary>
''' Starts the site with the README's command (046/host/serve.sh: nginx and fastcgi-mono-server4)
''' on a free port of 127.0.0.1, with a Cedar5.INI written here whose databases are the SQL Server
''' stand-in's, and stops both afterwards.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    Public ReadOnly Port As Integer
    Public ReadOnly Sql As New SqlServerStandIn()
    Private ReadOnly mFolder As String
    Private ReadOnly mServe As String

    Public Sub New()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up parent folders from the test binaries until the site's project folder is found.
        ' If it is never found, GetDirectoryName eventually returns Nothing and Path.Combine
        ' throws ArgumentNullException.
        Do Until Directory.Exists(Path.Combine(dir, "046_LantarelC6ReportWebServiceF40"))
            dir = Path.GetDirectoryName(dir)
        Loop
        mServe = Path.Combine(dir, "046_LantarelC6ReportWebServiceF40", "host", "serve.sh")
        ' The folder name uses the first 8 characters of a GUID. It is passed to serve.sh both as
        ' the INI folder and as TMPDIR.
        mFolder = Path.Combine(Path.GetTempPath(), "rws" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(mFolder)
        ' Dahs2 lacks SQLConfig, so it cannot be used and must not be listed.
        Dim site As String = "DahsComputerName=DAS1" & vbLf & "CedarDir=" & mFolder & vbLf &
            "SQLAlarms=" & Sql.ConnectionString("Alarms") & vbLf & "SQLData=" & Sql.ConnectionString("Data") & vbLf &
            "SQLDataShortTerm=" & Sql.ConnectionString("DataShortTerm") & vbLf & "SQLRealtime=" & Sql.ConnectionString("Realtime") & vbLf
        ' SQLConfig is appended to Dahs1 and Dahs3 but not to Dahs2, which is the only difference
        ' between the three sections apart from SiteID.
        Dim config As String = "SQLConfig=" & Sql.ConnectionString("Config") & vbLf
        ' Dahs1 is written with the mixed-case ID "Plant1". The tests expect it listed as PLANT1
        ' and accept "plant1" in requests.
        File.WriteAllText(Path.Combine(mFolder, "Cedar5.INI"),
            "[Dahs1]" & vbLf & "SiteID=Plant1" & vbLf & site & config &
            "[Dahs2]" & vbLf & "SiteID=PLANT2" & vbLf & site &
            "[Dahs3]" & vbLf & "SiteID=PLANT3" & vbLf & site & config)

        ' Binding to port 0 lets the system choose a free port. The listener is stopped at once so
        ' the site can bind that port, which stays free only if nothing else takes it in between.
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' RunServe waits for serve.sh to exit, so the site must keep running after the script
        ' returns. Dispose calls the same script with "stop" and the port.
        RunServe(Port.ToString)
        ' The first request waits for the application to start and the pages to compile.
        Dim deadline As Date = Now.AddMinutes(2)
        ' Retries every 500 ms. The When filter catches WebException only before the 2-minute
        ' deadline; after that it propagates and the fixture fails.
        Do
            Try
                Fetch("Default.aspx")
                Exit Do
            Catch ex As WebException When Now < deadline
                Threading.Thread.Sleep(500)
            End Try
        Loop
    End Sub

    Private Sub RunServe(arguments As String)
        ' The script path is quoted so a folder path with spaces stays one argument.
        Dim info As New ProcessStartInfo("sh", """" & mServe & """ " & arguments) With {.UseShellExecute = False}
        info.EnvironmentVariables("CEDAR5_SYSTEM_FOLDER") = mFolder
        info.EnvironmentVariables("TMPDIR") = mFolder
        Using p As Process = Process.Start(info)
            p.WaitForExit()
        End Using
    End Sub

    Public Function Fetch(relativeUrl As String) As String
        Using client As New WebClient()
            ' DownloadString throws WebException for any non-success status, which the status-400
            ' test depends on.
            Return client.DownloadString(String.Format("http://127.0.0.1:{0}/{1}", Port, relativeUrl))
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The site is stopped before its databases go away. An IOException while deleting the
        ' folder is ignored, so cleanup does not fail the run.
        RunServe("stop " & Port)
        Sql.Dispose()
        Try
            Directory.Delete(mFolder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

''' <summary>
''' IClassFixture gives every test in this class one shared SiteFixture, so rows added to its tables
''' remain visible to later tests.
''' </summary>
Public Class SiteTests
    Implements IClassFixture(Of SiteFixture)

    Private ReadOnly mSite As SiteFixture

    Public Sub New(site As SiteFixture)
        mSite = site
    End Sub

    <Fact>
    Public Sub DefaultPageRendersInsideTheMasterPage()
        Dim html As String = mSite.Fetch("Default.aspx")
        Assert.Contains("This site serves CeDAR report content.", html)
        Assert.Contains(">Documentation</a>", html)
    End Sub

    <Fact>
    Public Sub UrlFormatListsTheUsableSitesOfTheIni()
        Dim html As String = mSite.Fetch("UrlFormat.aspx")
        ' Only sections that have every connection string are listed, with IDs in upper case, so
        ' Dahs2 (PLANT2) is left out.
        Assert.Contains("<li>1 - PLANT1</li>", html)
        Assert.Contains("<li>3 - PLANT3</li>", html)
        Assert.DoesNotContain("PLANT2", html)
    End Sub

    <Fact>
    Public Sub ReportWithBadFormatOrUnusableSiteShowsTheErrorPage()
        ' The error is about the format, not the site, so lower-case "plant1" is accepted. The
        ' page echoes the request URL HTML-encoded, with & as &amp;.
        Dim html As String = mSite.Fetch("Report.axd?siteid=plant1&fmt=GIF")
        Assert.Contains("There was an error processing the request.", html)
        Assert.Contains("unrecognized report format [C6RWS-0009]", html)
        Assert.Contains("/Report.axd?siteid=plant1&amp;fmt=GIF", html)
        ' PLANT2 exists in the INI but has no SQLConfig, so it is refused. The quotes around it
        ' are encoded as &#39;.
        Assert.Contains("Site ID &#39;PLANT2&#39; is not valid [C6RWS-0007]", mSite.Fetch("Report.axd?siteid=PLANT2&fmt=PDF"))
    End Sub

    <Fact>
    Public Sub ReportBytesAnswersAnErrorWithStatus400()
        ' The 400 status makes Fetch throw, and the response body is read from the exception's
        ' Response.
        Dim ex As WebException = Assert.Throws(Of WebException)(Function() mSite.Fetch("ReportBytes.axd?siteid=PLANT1&fmt=PDF&getbytes=1"))
        Dim response As HttpWebResponse = CType(ex.Response, HttpWebResponse)
        Assert.Equal(HttpStatusCode.BadRequest, response.StatusCode)
        Using reader As New StreamReader(response.GetResponseStream())
            Assert.Contains("getbytes is not a valid option for a web client [C6RWS-0011]", reader.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub DataRequestWithoutOperationShowsTheErrorPage()
        Dim html As String = mSite.Fetch("DataRequestHandler.ashx?siteid=PLANT3")
        Assert.Contains("missing operation in query string", html)
    End Sub

    <Fact>
    Public Sub GetQATestsWithAnUnreadableDateShowsTheErrorPage()
        ' Month 13 and day 45 make firstdate unreadable.
        Dim html As String = mSite.Fetch("DataRequestHandler.ashx?siteid=PLANT3&op=GetQATests&testtypes=LINE&firstdate=2024-13-45")
        Assert.Contains("invalid firstdate in query string [C6RWS-0000]", html)
    End Sub

    <Fact>
    Public Sub GetQATestsAnswersTheQATestsOfTheDataDatabase()
        mSite.Sql.AddRow("qatests", "RecordID=" & Guid.NewGuid().ToString(), "SiteID=PLANT3", "TagID=101", "Parameter=NOX", "TestType=LINE",
                         "QAStartDate=2024-03-05T09:00:00", "Result=PASSED", "XValue=<InstSpan>500</InstSpan>")
        ' This row differs from the first in both TestType (RATA) and date (April). Both
        ' testtypes=LINE and the March range exclude it.
        mSite.Sql.AddRow("qatests", "RecordID=" & Guid.NewGuid().ToString(), "SiteID=PLANT3", "TagID=102", "TestType=RATA", "QAStartDate=2024-04-10T08:00:00")

        Dim xml As String = mSite.Fetch("DataRequestHandler.ashx?siteid=PLANT3&op=GetQATests&testtypes=LINE&firstdate=2024-03-01&lastdate=2024-03-31")
        ' The answer starts directly with <QARecord>, with no XML declaration in front.
        Assert.StartsWith("<QARecord>", xml)
        Assert.Contains("<TagID>101</TagID><Parameter>NOX</Parameter><TestType>LINE</TestType>", xml)
        Assert.Contains("<XValue><InstSpan>500</InstSpan></XValue>", xml)
        Assert.DoesNotContain("RATA", xml)
    End Sub

    ''' <summary>
    ''' The program that runs the reports is not here: the test answers the request's C5RGCOMMAND
    ''' message in the Realtime database as it would, with the file it made.
    ''' </summary>
    <Fact>
    Public Sub ReportRequestSendsTheFileThatAnswersItsMessage()
        Dim report As String = Path.Combine(mSite.Sql.Folder, "report.csv")
        File.WriteAllText(report, "Hour,NOx" & vbLf & "0,12.5" & vbLf)
        ' Fetch runs on a separate task because the request does not return until its message is
        ' answered.
        Dim request = Task.Run(Function() mSite.Fetch("Report.axd?siteid=PLANT1&fmt=CSV&rpt=Daily"))
        Dim message As Dictionary(Of String, String) = Nothing
        Assert.True(Threading.SpinWait.SpinUntil(Function()
                                                     message = mSite.Sql.Rows("messages").FirstOrDefault(Function(r) r("MsgClass") = "C5RGCOMMAND")
                                                     Return message IsNot Nothing
                                                 End Function, 30000))
        ' The command line begins with /savetotempfile and ends with a space before the closing
        ' quote.
        Assert.Contains("cmdline=""/savetotempfile /siteid=PLANT1 /fmt=CSV /rpt=Daily """, message("MsgXValue"))

        ' ResponseXValue is set before State, so the row never reads DONE without the file name.
        mSite.Sql.SetField("messages", "RecordID", message("RecordID"), "ResponseXValue", "<ActualFilename>" & report & "</ActualFilename>")
        mSite.Sql.SetField("messages", "RecordID", message("RecordID"), "State", "DONE")
        ' Result blocks until Fetch returns, and the body must be exactly the file's contents.
        Assert.Equal("Hour,NOx" & vbLf & "0,12.5" & vbLf, request.Result)
    End Sub

    <Fact>
    Public Sub ReportRequestPassesOnAFlagOption()
        Dim report As String = Path.Combine(mSite.Sql.Folder, "flagged.csv")
        File.WriteAllText(report, "Hour,SO2" & vbLf)
        ' The valueless nocomments option is expected to reach the command line as /nocomments.
        Dim request = Task.Run(Function() mSite.Fetch("Report.axd?siteid=PLANT1&fmt=CSV&rpt=Daily&nocomments"))
        Dim message As Dictionary(Of String, String) = Nothing
        Assert.True(Threading.SpinWait.SpinUntil(Function()
                                                     message = mSite.Sql.Rows("messages").FirstOrDefault(Function(r) r("MsgXValue").Contains("/nocomments"))
                                                     ' The wait also ends if the request has already
                                                     ' finished, e.g. with an error page. Assert.NotNull
                                                     ' then reports the missing message instead of
                                                     ' waiting the full 30 s.
                                                     Return message IsNot Nothing OrElse request.IsCompleted
                                                 End Function, 30000))
        Assert.NotNull(message)
        Assert.Contains("cmdline=""/savetotempfile /siteid=PLANT1 /fmt=CSV /rpt=Daily /nocomments """, message("MsgXValue"))

        mSite.Sql.SetField("messages", "RecordID", message("RecordID"), "ResponseXValue", "<ActualFilename>" & report & "</ActualFilename>")
        mSite.Sql.SetField("messages", "RecordID", message("RecordID"), "State", "DONE")
        Assert.Equal("Hour,SO2" & vbLf, request.Result)
        ' The other report test answers the first C5RGCOMMAND message it finds.
        Dim messages As String = Path.Combine(mSite.Sql.Folder, "sql", "messages.txt")
        ' Removes this test's answered row, whichever test runs second, so the other test's
        ' FirstOrDefault cannot pick it up. The file is replaced whole, as SetField does.
        File.WriteAllLines(messages & ".test", File.ReadAllLines(messages).Where(Function(line) Not line.Contains(message("RecordID"))))
        File.Replace(messages & ".test", messages, Nothing)
    End Sub

End Class
