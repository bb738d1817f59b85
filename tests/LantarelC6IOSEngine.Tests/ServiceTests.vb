Imports System.IO
Imports System.Threading
Imports Lantarel.C6.IOS.Engine

''' <summary>
''' The engine as the service (012) and the tester (036) make it, from Cedar5.INI and its databases,
''' here the SQL Server stand-in's tables.
''' </summary>
Public Class ServiceTests

    ' One GE PLC (device 1) with an INT channel a register for each ID.
    Private Shared Sub AddPlcChannels(sql As SqlServerStandIn, ParamArray ids As Integer())
        ' The device row and the channel rows all carry SiteID S1, which is the site
        ' SqlServerStandIn writes into the [Dahs1] section of Cedar5.INI. Each channel row points
        ' back to its device through DeviceID 1, and each row gets a fresh RecordID.
        sql.AddRow("config", "RecordID=" & Guid.NewGuid().ToString(), "SiteID=S1", "ConfigClass=C6IODEVICE",
                   "XValue=<DeviceID>1</DeviceID><DeviceName>PLC1</DeviceName><DriverName>ASGESRTP</DriverName><PLCType>GEPAC</PLCType><Connection>IP=127.0.0.1;</Connection><WatchdogTimeout>30</WatchdogTimeout>")
        For Each id As Integer In ids
            ' The last digit of HWAddress is id Mod 10, so 10101 becomes %R00001 and 10102 becomes
            ' %R00002. Two IDs with the same last digit would therefore share one register.
            sql.AddRow("config", "RecordID=" & Guid.NewGuid().ToString(), "SiteID=S1", "ConfigClass=C6IOCHANNEL",
                       String.Format("XValue=<ChannelID>{0}</ChannelID><DeviceID>1</DeviceID><HWAddress>%R0000{1}</HWAddress><HWQty>1</HWQty><HWDataType>INT</HWDataType><DASDataType>INT</DASDataType><RefreshRate>10000</RefreshRate><HWRead>True</HWRead><HWWrite>True</HWWrite>", id, id Mod 10))
        Next
    End Sub

    <Fact>
    Public Sub EngineLoadsItsChannelsFromTheDatabaseAndCarriesOutACommandMessage()
        Using sql As New SqlServerStandIn()
            AddPlcChannels(sql, 10101, 10102, 10103)
            ' The engine finds Cedar5.INI through this process-wide variable, so it must be set
            ' before IOSMain is built. It is cleared in Finally so that later tests in the same
            ' process start without it.
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", sql.Folder)
            Try
                ' "/DAHSID=1" selects the [Dahs1] section. The channel keys are asserted straight
                ' after construction, which shows that the constructor has already loaded the
                ' config table.
                Using engine As New IOSMain("/DAHSID=1")
                    ' OrderBy is there because the assertion compares sequences in order, and
                    ' Dictionary key order is not guaranteed.
                    Assert.Equal({10101, 10102, 10103}, engine.ChannelsManager.Channels.Keys.OrderBy(Function(k) k))
                    Dim message As String = Guid.NewGuid().ToString()
                    ' The message is added only after the engine is running, so the engine must
                    ' pick it up from the messages table while it runs. Within one MsgXValue,
                    ' device 1 is put into simulation mode before channel C10101 (the channel ID
                    ' with a C prefix) is written with 42.
                    sql.AddRow("messages", "RecordID=" & message, "SiteID=S1", "MsgClass=C6IOCOMMAND",
                               "MsgXValue=<Command action=""SetDeviceSimulationMode"" id=""1"" value=""1""/><Command action=""WriteToChannel"" id=""C10101"" value=""42""/>")

                    ' Polls for up to 30000 ms for a currentio row of C10101 whose NValue is "42".
                    ' ContainsKey guards rows that have no NValue field, where the indexer would
                    ' throw KeyNotFoundException.
                    Assert.True(SpinWait.SpinUntil(Function() sql.Rows("currentio").Any(Function(r) r("IOID") = "C10101" AndAlso r.ContainsKey("NValue") AndAlso r("NValue") = "42"), 30000))
                    ' Single also requires the messages table to still hold exactly one row. So
                    ' the engine's "DONE" must arrive as a field of the original row, not as an
                    ' added row.
                    Assert.Equal("DONE", sql.Rows("messages").Single()("State"))
                End Using
            Finally
                Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", Nothing)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EachStartIOAuditCommandOfAMessageAuditsItsOwnChannels()
        Using sql As New SqlServerStandIn()
            AddPlcChannels(sql, 10101, 10102)
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", sql.Folder)
            Try
                Using engine As New IOSMain("/DAHSID=1")
                    ' The two StartIOAudit commands differ in sourceid, desc and their single
                    ' IOChannel, so each group's contents can be traced back to its own command.
                    sql.AddRow("messages", "RecordID=" & Guid.NewGuid().ToString(), "SiteID=S1", "MsgClass=C6IOCOMMAND",
                               "MsgXValue=<Command action=""StartIOAudit"" sourceid=""A1"" desc=""One""><IOChannel id=""C10101""/></Command>" &
                               "<Command action=""StartIOAudit"" sourceid=""A2"" desc=""Two""><IOChannel id=""C10102""/></Command>")

                    ' Two ioauditgroups rows are expected, one per command, not a single group for
                    ' the whole message.
                    Assert.True(SpinWait.SpinUntil(Function() sql.Rows("ioauditgroups").Count = 2, 30000))
                    ' The group is picked by its Desc text. It must name C10101 and must not name
                    ' C10102, so the second command's channel did not leak into the first group.
                    Dim one As String = sql.Rows("ioauditgroups").Single(Function(r) r("XValue").Contains("<Desc>One</Desc>"))("XValue")
                    Assert.Contains("id=""C10101""", one)
                    Assert.DoesNotContain("C10102", one)
                End Using
            Finally
                Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", Nothing)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ServiceWhoseEngineCannotBeSetUpEndsWithAFailureCode()
        Using sql As New SqlServerStandIn()
            ' The INI holds no DAHS 9, so the engine's constructor throws at once.
            Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Lantarel.C6.IOS.Service.exe")
            ' mono-service runs the service in the foreground (--no-daemon), so WaitForExit can
            ' see it end. Its lock file is placed in sql.Folder, which Dispose deletes.
            Dim info As New ProcessStartInfo("mono-service", String.Format("--no-daemon -l:{0} {1} /DAHSID=9", Path.Combine(sql.Folder, "ios.lock"), exe)) With {.UseShellExecute = False}
            info.EnvironmentVariables("CEDAR5_SYSTEM_FOLDER") = sql.Folder
            ' The Mono event log is kept as local files in the same folder, so whatever the
            ' failing service logs is removed along with it.
            info.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & sql.Folder
            Using service As Process = Process.Start(info)
                ' WaitForExit returns False after 30 s. The service is then killed so it does not
                ' outlive the test, and only after that does Assert.True report the timeout.
                Dim ended As Boolean = service.WaitForExit(30000)
                If Not ended Then service.Kill()
                Assert.True(ended)
                ' Exit code 1 is what the service must return when its engine cannot be built,
                ' here because DAHS 9 is absent.
                Assert.Equal(1, service.ExitCode)
            End Using
        End Using
    End Sub

End Class
