Imports System.IO
Imports System.Net

''' <summary>
''' Starts the site with the README's command (046/host/serve.sh: nginx and fastcgi-mono-server4)
''' on a free port of 127.0.0.1, with a Cedar5.INI written here, and stops it afterwards.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    Public ReadOnly Port As Integer
    Private ReadOnly mFolder As String
    Private ReadOnly mServe As String

    Public Sub New()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(dir, "046_LantarelC6ReportWebServiceF40"))
            dir = Path.GetDirectoryName(dir)
        Loop
        mServe = Path.Combine(dir, "046_LantarelC6ReportWebServiceF40", "host", "serve.sh")
        mFolder = Path.Combine(Path.GetTempPath(), "rws" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(mFolder)
        ' Dahs2 lacks SQLConfig, so it cannot be used and must not be listed.
        Dim site As String = "DahsComputerName=DAS1" & vbLf & "CedarDir=" & mFolder & vbLf &
            "SQLAlarms=Server=DAS1;Database=C6Alarms" & vbLf & "SQLData=Server=DAS1;Database=C6Data" & vbLf &
            "SQLDataShortTerm=Server=DAS1;Database=C6DataST" & vbLf & "SQLRealtime=Server=DAS1;Database=C6Realtime" & vbLf
        File.WriteAllText(Path.Combine(mFolder, "Cedar5.INI"),
            "[Dahs1]" & vbLf & "SiteID=Plant1" & vbLf & site & "SQLConfig=Server=DAS1;Database=C6Config" & vbLf &
            "[Dahs2]" & vbLf & "SiteID=PLANT2" & vbLf & site &
            "[Dahs3]" & vbLf & "SiteID=PLANT3" & vbLf & site & "SQLConfig=Server=DAS1;Database=C6Config" & vbLf)

        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        RunServe(Port.ToString)
        ' The first request waits for the application to start and the pages to compile.
        Dim deadline As Date = Now.AddMinutes(2)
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
        Dim info As New ProcessStartInfo("sh", """" & mServe & """ " & arguments) With {.UseShellExecute = False}
        info.EnvironmentVariables("CEDAR5_SYSTEM_FOLDER") = mFolder
        info.EnvironmentVariables("TMPDIR") = mFolder
        Using p As Process = Process.Start(info)
            p.WaitForExit()
        End Using
    End Sub

    Public Function Fetch(relativeUrl As String) As String
        Using client As New WebClient()
            Return client.DownloadString(String.Format("http://127.0.0.1:{0}/{1}", Port, relativeUrl))
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        RunServe("stop " & Port)
        Try
            Directory.Delete(mFolder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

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
        Assert.Contains("<li>1 - PLANT1</li>", html)
        Assert.Contains("<li>3 - PLANT3</li>", html)
        Assert.DoesNotContain("PLANT2", html)
    End Sub

    <Fact>
    Public Sub ReportWithBadFormatOrUnusableSiteShowsTheErrorPage()
        Dim html As String = mSite.Fetch("Report.axd?siteid=plant1&fmt=GIF")
        Assert.Contains("There was an error processing the request.", html)
        Assert.Contains("unrecognized report format [C6RWS-0009]", html)
        Assert.Contains("/Report.axd?siteid=plant1&amp;fmt=GIF", html)
        Assert.Contains("Site ID &#39;PLANT2&#39; is not valid [C6RWS-0007]", mSite.Fetch("Report.axd?siteid=PLANT2&fmt=PDF"))
    End Sub

    <Fact>
    Public Sub ReportBytesAnswersAnErrorWithStatus400()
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
End Class
