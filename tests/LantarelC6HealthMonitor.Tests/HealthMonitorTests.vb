Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Threading
Imports Lantarel.C6.DBIL.F40
Imports Lantarel.C6.HealthMonitor.Engine
Imports Lantarel.C6.IOS.Engine
Imports Lantarel.C6.Messages

' The tests listen to the process-wide message event and set CEDAR5_SYSTEM_FOLDER: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The health monitor's decisions that need no SQL Server. The database layer is set up with blank
''' connection strings, so every database call fails at once, as it does with no server. Alarms are
''' seen through the "&gt;&gt;&gt;&gt;&gt;&gt;&gt;&gt; ALARM" message (ZZ-0240) raised before each alarm record is written.
''' </summary>
Public Class HealthMonitorTests
    Implements IDisposable

    ''' <summary>
    ''' These flags reach the private fields and methods of HMMain that the tests read or call
    ''' through reflection.
    ''' </summary>
    Private Const NonPublicInstance As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
    ''' <summary>
    ''' Gathers every message raised while a test runs. The handler and the readers both lock it,
    ''' because the event may be raised from threads other than the test's.
    ''' </summary>
    Private ReadOnly mMessages As New List(Of MessageEventArgs)

    Public Sub New()
        ' The subscription lasts only for this test instance, since Dispose removes it. Without
        ' that, messages from later tests would also be collected into a list nobody reads.
        AddHandler MessageRaising.LantarelMessage, AddressOf OnMessage
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler MessageRaising.LantarelMessage, AddressOf OnMessage
    End Sub

    Private Sub OnMessage(sender As Object, e As MessageEventArgs)
        SyncLock mMessages
            mMessages.Add(e)
        End SyncLock
    End Sub

    Private Function Alarms() As List(Of String)
        SyncLock mMessages
            ' Keeps only the alarm messages, which are identified by their source location, and
            ' returns their text for matching.
            Return mMessages.Where(Function(m) m.SourceLocation = "ZZ-0240").Select(Function(m) m.BasicText).ToList()
        End SyncLock
    End Function

    Private Shared Function NoServerDbil() As DBILMain
        Dim dbil As New DBILMain("HealthMonitor tests")
        ' Blank connection strings still let setup succeed when no realtime database is required.
        ' After that, each database call through this DBIL fails straight away.
        Assert.True(dbil.SetupSiteID("S1", "", "", "", "", "", realtimeDatabaseRequired:=False, addTablesForAutoOutputDB:=False))
        Return dbil
    End Function

    ''' <summary>An engine without its constructor's INI and database setup, with the given local DBIL.</summary>
    Private Shared Function NewEngine(dbil As DBILMain) As HMMain
        ' Skipping the constructor leaves every field at its default, so no INI file or database
        ' is touched. Only mDBILLocal is then set, so the engine can run only code that needs
        ' nothing beyond that field.
        Dim engine = DirectCast(FormatterServices.GetUninitializedObject(GetType(HMMain)), HMMain)
        GetType(HMMain).GetField("mDBILLocal", NonPublicInstance).SetValue(engine, dbil)
        Return engine
    End Function

    <Fact>
    Public Sub UnreadableCurrentHealthMakesTheDasUnhealthyAndRaisesItsHealthAlarm()
        Dim dbil = NoServerDbil()
        ' The state describes a DAS in the secondary role on host 'hostb', and the alarm text
        ' checked below names that role and host.
        Dim state As New DasHealthStateData("S1", ZZIniFileWrapper.RedundantDasRoleOptions.Secondary, False, 0, "hostb", "hosta", dbil, dbil)

        ' The realtime read inside the check fails because there is no server. That failure alone
        ' must mark the DAS unhealthy and raise its alarm.
        GetType(HMMain).GetMethod("CheckDasHealthStatus", NonPublicInstance).Invoke(NewEngine(dbil), {dbil.CedarDBRealtime, "S1", state})

        Assert.False(state.OverallDasHealth)
        Assert.Contains(Alarms(), Function(a) a.Contains("Cannot determine Cedar health of secondary DAS 'hostb'"))
    End Sub

    <Fact>
    Public Sub OnlyRecordsSeenBeforeWithAnotherValueCountAsChanged()
        ' Builds a health row that affects site health, with a given name, value and OK flag.
        Dim row = Function(name As String, value As String, ok As Boolean) _
            New RealtimeCurrentHealthBasic("S1") With {.ItemName = name, .ItemValue = value, .IsOk = ok, .AffectsSiteHealth = True}
        Dim before As New Dictionary(Of String, RealtimeCurrentHealthBasic) From {
            {"DR.Running.NLT", row("DR.Running.NLT", "Running", True)},
            {"IOS6.AllCommsOk", row("IOS6.AllCommsOk", Nothing, True)}}
        Dim now As New Dictionary(Of String, RealtimeCurrentHealthBasic) From {
            {"DR.Running.NLT", row("DR.Running.NLT", "running", True)},
            {"IOS6.AllCommsOk", row("IOS6.AllCommsOk", Nothing, False)},
            {"DR.Running.LT", row("DR.Running.LT", Nothing, False)}}

        ' In this example, DR.Running.NLT differs only in the case of its value and is not
        ' reported. IOS6.AllCommsOk keeps a Nothing value, but its IsOk changes from True to
        ' False, so it is reported. DR.Running.LT is missing from before and is not reported
        ' either.
        Dim changed = NewEngine(Nothing).FindChangedCurrentHealthRecords(now, before)

        Assert.Equal({"IOS6.AllCommsOk"}, changed.Select(Function(r) r.ItemName))
    End Sub

    <Fact>
    Public Sub BackupSeenCountsAsInProgressUntilTenChecksInARowHaveNotSeenIt()
        Dim dbil = NoServerDbil()
        ' A new state starts with no backup in progress.
        Dim state As New DasHealthStateData("S1", ZZIniFileWrapper.RedundantDasRoleOptions.Primary, False, 1200, "hosta", "hostb", dbil, dbil)
        Assert.False(state.IsDbBackupInProgress)

        ' A single check that sees the backup sets it in progress at once.
        state.UpdateActiveBackupTimestamp(True)
        Assert.True(state.IsDbBackupInProgress)
        ' Nine checks in a row that miss the backup still leave it in progress, and the tenth such
        ' check clears it.
        For i As Integer = 1 To 9
            state.UpdateActiveBackupTimestamp(False)
        Next
        Assert.True(state.IsDbBackupInProgress)
        state.UpdateActiveBackupTimestamp(False)
        Assert.False(state.IsDbBackupInProgress)
    End Sub

    <Fact>
    Public Sub UnreachableDatabaseGivesAnErrorBackupStateAndLeavesTheOthersUndetermined()
        ' With the database unreachable, the overall state records a connection error. The
        ' realtime database's own backup state stays Undetermined instead of being guessed.
        Dim status = New DbBackupStatusAggregator().Update(NoServerDbil(), "S1", 1)

        Assert.Equal(DbBackupStateEnum.ErrorConnectingToDB, status.OverallStatus)
        Assert.Equal(DbBackupStateEnum.Undetermined, status.BackupStatusRealtimeDb.BackupState)
    End Sub

    <Fact>
    Public Sub DelayedAlarmIsWrittenOnlyOnceTheConditionHasLastedItsInitialDelay()
        ' The 1 here is the initial delay that the 1.1 s sleep below outlasts. "DAS" is the
        ' category that the alarm text is expected to contain.
        Dim alarm As New HMDelayedAlarm("Sync Failed - Local", NoServerDbil(), "S1", 1, 3600, "DAS", AlarmSeverityEnum.High,
                                        "Redundant database synchronization failed on 'hosta'.")

        ' The first report only starts the delay, so nothing is written yet.
        alarm.Update(True, "C6HM-0124")
        Assert.Empty(Alarms())

        Thread.Sleep(1100)
        ' Once the condition has lasted past the delay, an alarm is written. It uses the message
        ' given with this update instead of the one from the constructor, and it is written
        ' exactly once.
        alarm.Update(True, "C6HM-0124", "Redundant database synchronization failed on 'hostb'.")
        Assert.Single(Alarms(), Function(a) a.Contains("DAS, ") AndAlso a.Contains("Redundant database synchronization failed on 'hostb'."))
    End Sub

    <Fact>
    Public Sub ClearedConditionStartsTheDelayAgain()
        Dim alarm As New HMDelayedAlarm("Sync Failed - Local", NoServerDbil(), "S1", 1, 3600, "DAS", AlarmSeverityEnum.High, "Sync failed")

        ' True, then False after the delay has passed, then True again restarts the timing from
        ' zero. So even with over a second elapsed in total, no alarm is written.
        alarm.Update(True, "C6HM-0124")
        Thread.Sleep(1100)
        alarm.Update(False, "C6HM-0124")
        alarm.Update(True, "C6HM-0124")

        Assert.Empty(Alarms())
    End Sub

    ''' <summary>
    ''' Writes Cedar5.INI with two DAS sections of one site, the second one's databases on
    ''' dahs2Server, and points CEDAR5_SYSTEM_FOLDER at it; returns its folder.
    ''' </summary>
    Private Shared Function WriteIni(dahs1Extra As String, dahs2Extra As String, Optional dahs2Server As String = "hostb") As String
        ' A fresh folder per call keeps INI files from different tests apart.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hmtest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim section = Function(id As Integer, host As String, server As String, extra As String) _
            $"[Dahs{id}]{vbLf}SiteID=S1{vbLf}DahsComputerName={host}{vbLf}CedarDir={dir}{vbLf}LogsDir={dir}{vbLf}" &
            String.Concat({"Alarms", "Config", "Data", "DataShortTerm", "Realtime"}.Select(Function(db) $"SQL{db}=Data Source={server};Initial Catalog={db}{vbLf}")) &
            extra & vbLf
        File.WriteAllText(Path.Combine(dir, "Cedar5.INI"), section(1, "hosta", "hosta", dahs1Extra) & section(2, "hostb", dahs2Server, dahs2Extra))
        ' The environment variable is process-wide, so the engine code reads this INI file.
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", dir)
        Return dir
    End Function

    Private Shared Sub DeleteIni(dir As String)
        ' The variable is cleared before the folder goes, so nothing goes on pointing at a deleted
        ' folder.
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", Nothing)
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>Reads the setup for DAHS 1: the arguments of ReadDasSetupFromIniFile, its out values filled in.</summary>
    Private Shared Function ReadDasSetup(dahs1Extra As String, dahs2Role As String) As Object()
        Dim dir As String = WriteIni(dahs1Extra, "RedundantDasRole=" & dahs2Role)
        Try
            ' Only the first argument is an input. The other nine are ByRef outputs that Invoke
            ' writes back into this array: index 1 is this DAS's role, 2 the other host, 3 to 5
            ' flags, 6 the other role, 7 and 8 the other DAS's Alarms and Realtime connection
            ' strings, and 9 a configuration-fault flag.
            Dim args As Object() = {New ZZSelectedDahs(1, [readOnly]:=True), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}
            Assert.True(CBool(GetType(HMMain).GetMethod("ReadDasSetupFromIniFile", NonPublicInstance).Invoke(NewEngine(Nothing), args)))
            Return args
        Finally
            ' The INI file and the environment variable are removed even when the read or its
            ' assert fails.
            DeleteIni(dir)
        End Try
    End Function

    <Fact>
    Public Sub RedundantPairInTheIniGivesBothRolesAndTheOtherDasDatabases()
        Dim setup = ReadDasSetup("RedundantDasRole=Primary" & vbLf & "RedundantDASSyncMergeEnabled=0", "Secondary")

        Assert.Equal(ZZIniFileWrapper.RedundantDasRoleOptions.Primary, setup(1))
        Assert.Equal("hostb", setup(2))
        ' The third flag is False while the INI file sets RedundantDASSyncMergeEnabled=0 for this
        ' DAS.
        Assert.Equal(New Object() {True, True, False}, New Object() {setup(3), setup(4), setup(5)})
        Assert.Equal(ZZIniFileWrapper.RedundantDasRoleOptions.Secondary, setup(6))
        Assert.Contains("Data Source=hostb;Initial Catalog=Alarms", CStr(setup(7)))
        Assert.Contains("Data Source=hostb;Initial Catalog=Realtime", CStr(setup(8)))
        Assert.False(CBool(setup(9)))
    End Sub

    <Fact>
    Public Sub SameRoleOnBothDasIsAConfigurationFaultAndLeavesThisDasStandalone()
        ' Both sections claim the Primary role.
        Dim setup = ReadDasSetup("RedundantDasRole=Primary", "Primary")

        Assert.True(CBool(setup(9)))
        Assert.Equal(ZZIniFileWrapper.RedundantDasRoleOptions.Standalone, setup(1))
        ' In the standalone fallback, all three flags are off and both connection strings to the
        ' other DAS are empty.
        Assert.Equal(New Object() {False, False, False, "", ""}, New Object() {setup(3), setup(4), setup(5), setup(7), setup(8)})
    End Sub

    <Fact>
    Public Sub FirstHealthCheckReportsTheOtherDasDatabasesUnreachable()
        ' Binding to port 0 gets a free port, and stopping the listener leaves nothing on it, so
        ' connections to it are refused. Connect Timeout=1 keeps each attempt short.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim deadPort As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim dir As String = WriteIni("RedundantDasRole=Primary" & vbLf & "RedundantDASSyncCompareEnabled=0" & vbLf & "RedundantDASSyncMergeEnabled=0",
                                     "RedundantDasRole=Secondary", $"127.0.0.1,{deadPort};Connect Timeout=1")
        Try
            Dim engine = NewEngine(NoServerDbil())
            ' Because the constructor was skipped, the selected local DAS has to be set by hand
            ' before the first-check setup can read the INI file.
            GetType(HMMain).GetField("mSelectedLocalDas", NonPublicInstance).SetValue(engine, New ZZSelectedDahs(1, [readOnly]:=True))
            GetType(HMMain).GetMethod("PerformInitializationForFirstHealthCheck", NonPublicInstance).Invoke(engine, Nothing)
        Finally
            DeleteIni(dir)
        End Try

        ' This message shows that the other DAS's databases could not be reached.
        Assert.Contains(mMessages, Function(m) m.SourceLocation = "C6HM-0038")
    End Sub

    ''' <summary>
    ''' The service's engine as it starts (the INI and the SQL Server stand-in's databases) up to its first
    ''' health check, 15 s on; a standalone DAS writes its health rows and its sync alarms.
    ''' </summary>
    <Fact>
    Public Sub FirstHealthCheckWritesTheHealthRowsAndAlarmsIntoTheDatabases()
        ' The sql object supplies the folder that holds the INI file and the tables whose rows are
        ' read back below.
        Using sql As New SqlServerStandIn()
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", sql.Folder)
            Try
                ' This is the full constructor, run for DAHS 1. The test waits up to 40 s for the
                ' first health check to write its DAS.HealthOK row, and disposing the monitor then
                ' stops it.
                Using monitor As New HMMain("/DAHSID=1")
                    Assert.True(SpinWait.SpinUntil(Function() sql.Rows("currenthealth").Any(Function(r) r("ItemName") = "DAS.HealthOK"), 40000))
                End Using
            Finally
                Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", Nothing)
            End Try

            ' With no redundant partner configured, this DAS reports itself as standalone.
            Assert.Contains(sql.Rows("currenthealth"), Function(r) r("ItemName") = "DAS.Role" AndAlso r("ItemValue") = "STANDALONE")
            ' The disabled synchronization produces a DAS-category alarm written to the alarms
            ' table.
            Assert.Contains(sql.Rows("alarms"), Function(r) r("Category") = "DAS" AndAlso r("AlarmMsg").StartsWith("Redundant database synchronization is disabled."))
            ' Each alarm delay the Config database lacks gets its own UserConfig item.
            Assert.Equal({"<ItemName>HM:HealthFault:AlarmInitialDelay:Local</ItemName>", "<ItemName>HM:HealthFault:AlarmInitialDelay:Remote</ItemName>"},
                         sql.Rows("userconfig").Select(Function(r) r("XValue").Substring(0, r("XValue").IndexOf("</ItemName>") + 11)))
        End Using
    End Sub
End Class
