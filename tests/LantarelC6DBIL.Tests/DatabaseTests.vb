Imports Lantarel.C6.DBIL.F40

''' <summary>The layer's lookup and message calls against the SQL Server stand-in's databases.</summary>
<Collection("Shared message event")>
Public Class DatabaseTests

    ''' <summary>
    ''' Sets up site S1 with all five connection strings taken from the given SqlServerStandIn; the
    ''' caller owns and disposes the result.
    ''' </summary>
    Private Shared Function NewDbil(sql As SqlServerStandIn) As DBILMain
        Dim dbil As New DBILMain("DBIL tests")
        Assert.True(dbil.SetupSiteID("S1", sql.ConnectionString("Config"), sql.ConnectionString("Alarms"), sql.ConnectionString("Data"),
                                     sql.ConnectionString("DataShortTerm"), sql.ConnectionString("Realtime")))
        Return dbil
    End Function

    <Fact>
    Public Sub LookupItemsWithoutARecordIDAreSavedOneByOneAndReportSuccess()
        Using sql As New SqlServerStandIn(), dbil As DBILMain = NewDbil(sql)
            ' Nothing as the first argument leaves the item without a record ID.
            Dim items As New List(Of ConfigLookupItem) From {New ConfigLookupItem(Nothing, "S1", "Unit1Name", "Unit 1", Nothing)}
            Assert.True(dbil.CedarDBConfig.SaveUserConfigLookupItems("S1", ConfigTableEnum.UserConfig, "C5LOOKUP", items))
            ' With no description, the stored XValue holds only ItemName and Value, and Single
            ' shows that exactly one row was written.
            Assert.Equal("<ItemName>Unit1Name</ItemName><Value>Unit 1</Value>", sql.Rows("userconfig").Single()("XValue"))
        End Using
    End Sub

    <Fact>
    Public Sub SavingALookupValueKeepsItsDescription()
        Using sql As New SqlServerStandIn(), dbil As DBILMain = NewDbil(sql)
            ' The seeded row already carries a Description element.
            sql.AddRow("userconfig", "RecordID=" & Guid.NewGuid().ToString(), "SiteID=S1", "ConfigClass=C5LOOKUP",
                       "XValue=<ItemName>AlarmDelay</ItemName><Value>-1</Value><Description>Alarm delay, seconds</Description>")
            ' SaveLookupValue changes only the Value element of the matching item.
            Assert.True(dbil.CedarDBConfig.SaveLookupValue("S1", ConfigTableEnum.UserConfig, "C5LOOKUP", "AlarmDelay", "900"))
            ' The description survives and no second row appears.
            Assert.Equal("<ItemName>AlarmDelay</ItemName><Value>900</Value><Description>Alarm delay, seconds</Description>",
                         sql.Rows("userconfig").Single()("XValue"))
        End Using
    End Sub

    <Fact>
    Public Sub NewMessagesOfAClassNotExpectedAreLeftOut()
        Using sql As New SqlServerStandIn(), dbil As DBILMain = NewDbil(sql)
            ' IOCOMMAND is contained in C6IOCOMMAND but is a different class.
            sql.AddRow("messages", "RecordID=" & Guid.NewGuid().ToString(), "SiteID=S1", "MsgClass=C6IOCOMMAND", "MsgXValue=<Command/>")
            sql.AddRow("messages", "RecordID=" & Guid.NewGuid().ToString(), "SiteID=S1", "MsgClass=IOCOMMAND", "MsgXValue=<Command/>")
            ' Only records whose class equals the requested one are returned.
            Dim records = dbil.CedarDBRealtime.GetNewMessageRecords("S1", Nothing, "C6IOCOMMAND")
            Assert.Equal({"C6IOCOMMAND"}, records.Select(Function(r) r.MsgClass))
        End Using
    End Sub

End Class
