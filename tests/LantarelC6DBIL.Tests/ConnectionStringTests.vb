Imports Lantarel.C6.DBIL.F40
Imports Lantarel.C6.Messages

''' <summary>
''' Connection strings as the DAS INI file gives them, handed to SetupSiteID; nothing here reaches a
''' server.
''' </summary>
<Collection("Shared message event")>
Public Class ConnectionStringTests

    ''' <summary>
    ''' The config, alarms and realtime strings carry numbered password placeholders; the data and
    ''' short-term strings use Windows authentication and carry none.
    ''' </summary>
    Private Const cConfig As String = "Server=DAS1\SQLEXPRESS; Database=C6Config; User Id=c6app; Pwd={PWD1};"
    Private Const cAlarms As String = "Server=DAS1\SQLEXPRESS; Database=C6Alarms; User Id=c6app; Pwd={PWD2};"
    Private Const cData As String = "Server=DAS1\SQLEXPRESS; Database=C6Data; Trusted_Connection=yes;"
    Private Const cDataST As String = "Server=DAS1\SQLEXPRESS; Database=C6DataST; Trusted_Connection=yes;"
    Private Const cRealtime As String = "Server=DAS1\SQLEXPRESS; Database=C6Realtime; User Id=c6rt; Pwd={PWD6};"

    <Fact>
    Public Sub SetupSiteIDStoresTheIniConnectionStringsPerDatabase()
        ' The argument names the program that uses the layer; each test gets its own instance,
        ' which Using disposes.
        Using dbil As New DBILMain("C6 IOS")
            Assert.True(dbil.SetupSiteID("SITE1", cConfig, cAlarms, cData, cDataST, cRealtime, True, False))
            ' SetupSiteID replaces each numbered {PWDn} placeholder with the built-in password
            ' token of the same number, here 1 for the config string.
            Assert.Equal("Server=DAS1\SQLEXPRESS; Database=C6Config; User Id=c6app; Pwd=<BUILTIN_PASSWORD_1>;", dbil.GetConnectionString_ConfigDB("SITE1"))
            Assert.Equal("Server=DAS1\SQLEXPRESS; Database=C6Alarms; User Id=c6app; Pwd=<BUILTIN_PASSWORD_2>;", dbil.CedarDBAlarms.GetConnectionString("SITE1"))
            ' A string with no placeholders comes back exactly as given.
            Assert.Equal(cData, dbil.CedarDBData.GetConnectionString("SITE1"))
            Assert.Equal(cDataST, dbil.GetConnectionString_DataShortTermDB("SITE1"))
            ' Asking for a timeout appends "; Connect Timeout=5" to the stored string, after its
            ' own trailing semicolon, which is where the doubled semicolon comes from.
            Assert.Equal("Server=DAS1\SQLEXPRESS; Database=C6Realtime; User Id=c6rt; Pwd=<BUILTIN_PASSWORD_6>;; Connect Timeout=5",
                         dbil.CedarDBRealtime.GetConnectionString("SITE1", 5))
            ' A site that was never set up gives Nothing rather than an exception.
            Assert.Null(dbil.GetConnectionString_ConfigDB("OTHER"))
        End Using
    End Sub

    <Fact>
    Public Sub ForcedWindowsAuthenticationDropsTheCredentials()
        Using dbil As New DBILMain("C6 IOS")
            ' The last argument True forces Windows authentication.
            Assert.True(dbil.SetupSiteID("SITE1", cConfig, cAlarms, cData, cDataST, cRealtime, True, True))
            Dim config As String = dbil.GetConnectionString_ConfigDB("SITE1")
            ' User Id and Pwd are dropped together with the trailing semicolon, and Integrated
            ' Security=SSPI is added in their place.
            Assert.Equal("Server=DAS1\SQLEXPRESS; Database=C6Config; Integrated Security=SSPI", config)
        End Using
    End Sub

    <Fact>
    Public Sub UnpairedPlaceholdersOrBlankSiteFailTheSetup()
        Using dbil As New DBILMain("C6 IOS")
            ' A {UID} placeholder with no matching password placeholder.
            Dim uidOnly As String = "Server=DAS1; Database=C6Config; User Id={UID};"
            ' One bad string fails the whole setup.
            Assert.False(dbil.SetupSiteID("SITE1", uidOnly, cAlarms, cData, cDataST, cRealtime, True, False))
            Assert.Null(dbil.GetConnectionString_ConfigDB("SITE1"))
            ' On failure nothing is stored for the site, not even the valid alarms string.
            Assert.Null(dbil.GetConnectionString_AlarmsDB("SITE1"))
            ' A blank site ID also fails; this call uses the shorter overload.
            Assert.False(dbil.SetupSiteID("", cConfig, cAlarms, cData, cDataST, cRealtime))
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionStringWithQuoteFailsTheInjectionCheck()
        Using dbil As New DBILMain("C6 IOS")
            ' The quote in this string is what makes the layer reject it.
            Dim quoted As String = "Server=DAS1; Database='C6Config'--;"
            ' Setup still reports success: a rejected string only leaves its own database without
            ' a connection string.
            Assert.True(dbil.SetupSiteID("SITE1", quoted, cAlarms, cData, cDataST, cRealtime))
            Assert.Null(dbil.GetConnectionString_ConfigDB("SITE1"))
            ' The other databases of the same site are stored as usual.
            Assert.Equal(cData, dbil.GetConnectionString_DataDB("SITE1"))
        End Using
    End Sub

    <Fact>
    Public Sub NamedSetupRequiresARealtimeConnectionStringOnlyWhenAsked()
        Using dbil As New DBILMain("C6 HealthMonitor")
            ' With the realtime database required, an empty realtime string fails the setup and
            ' nothing is stored for the site.
            Assert.False(dbil.SetupSiteID("SITE1", "", cAlarms, "", "", "", realtimeDatabaseRequired:=True, addTablesForAutoOutputDB:=False))
            Assert.Null(dbil.GetConnectionString_AlarmsDB("SITE1"))
            ' Empty config, data and short-term strings do not fail this setup; among the empty
            ' ones, only the required realtime string is checked.
            Assert.True(dbil.SetupSiteID("SITE1", "", cAlarms, "", "", cRealtime, realtimeDatabaseRequired:=True, addTablesForAutoOutputDB:=False))
            Assert.Equal("Server=DAS1\SQLEXPRESS; Database=C6Realtime; User Id=c6rt; Pwd=<BUILTIN_PASSWORD_6>;", dbil.GetConnectionString_RealtimeDB("SITE1"))
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionTestsFailOnlyForTestedDatabasesWithoutAConnectionString()
        Using dbil As New DBILMain("C6 HealthMonitor")
            ' With nothing required, all-empty strings still set up the site.
            Assert.True(dbil.SetupSiteID("SITE1", "", "", "", "", "", realtimeDatabaseRequired:=False, addTablesForAutoOutputDB:=False))
            ' Testing the config database with no connection string fails, and attemptReconnection
            ' does not change that.
            Assert.False(dbil.TestConnections2("SITE1", testConfigDBConnection:=True, testAlarmDBConnection:=False, testDataDBConnection:=False,
                                               testDataSTDBConnection:=False, testRealtimeDBConnection:=False, attemptReconnection:=True))
            ' Databases that are not tested do not count, so testing none of them succeeds.
            Assert.True(dbil.TestConnections2("SITE1", testConfigDBConnection:=False, testAlarmDBConnection:=False, testDataDBConnection:=False,
                                              testDataSTDBConnection:=False, testRealtimeDBConnection:=False))
            Assert.False(dbil.TestConfigDBReadOnlyConnection("SITE1"))
        End Using
    End Sub

    ' The site's original strings, kept beside it, still hold their placeholders: the all-sites test tests the site alone.
    <Fact>
    Public Sub AllSitesTestTestsEachSiteOnce()
        Using sql As New SqlServerStandIn(), dbil As New DBILMain("C6 IOS")
            Assert.True(dbil.SetupSiteID("S1", sql.ConnectionString("Config").Replace("Password=cedar", "Password={PWD1}"), "", "", "", ""))
            Dim tested As Integer = 0
            ' Counts the messages whose source location is C6DBIL-0036; the test expects one for
            ' each site tested.
            Dim handler As MessageRaising.LantarelMessageEventHandler =
                Sub(sender, e) If e.SourceLocation = "C6DBIL-0036" Then tested += 1
            AddHandler MessageRaising.LantarelMessage, handler
            Try
                ' No site argument, so every site that was set up is tested; here that is only S1,
                ' and only its config database.
                Assert.True(dbil.TestConnections2(testAlarmDBConnection:=False, testDataDBConnection:=False, testDataSTDBConnection:=False, testRealtimeDBConnection:=False))
            Finally
                ' The message event is shared across tests, so the handler is removed even if the
                ' assertion throws.
                RemoveHandler MessageRaising.LantarelMessage, handler
            End Try
            Assert.Equal(1, tested)
        End Using
    End Sub

End Class
