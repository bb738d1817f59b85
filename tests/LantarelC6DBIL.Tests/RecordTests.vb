Imports System.Data.SqlClient
Imports Lantarel.C6.DBIL.F40

''' <summary>What the layer builds for its records before they reach SQL Server, and its failures without one.</summary>
<Collection("Shared message event")>
Public Class RecordTests

    <Fact>
    Public Sub DeviceRecordIsReadFromItsXValue()
        ' The padded site ID shows that the record trims it.
        Dim device As New ConfigIO6Device(" SITE1 ", Guid.NewGuid())
        ' Each XValue element fills the property of the same name, and numbers are parsed from the
        ' element text.
        Assert.True(device.SetupInstanceUsingXValue(
            "<DeviceID>3</DeviceID><DeviceName>PLC A</DeviceName><DriverName>ASComm</DriverName><PLCType>Modbus</PLCType>" &
            "<Connection>10.0.0.5</Connection><WatchdogTimeout>60</WatchdogTimeout><Failover>none</Failover>"))
        Assert.Equal("SITE1", device.SiteID)
        Assert.Equal(3, device.DeviceID)
        Assert.Equal("PLC A", device.DeviceName)
        Assert.Equal("10.0.0.5", device.Connection)
        Assert.Equal(60, device.WatchdogTimeout)
        ' An empty XValue fails the setup.
        Assert.False(device.SetupInstanceUsingXValue(""))
    End Sub

    <Fact>
    Public Sub LookupRecordXValueHoldsNameValueAndDescription()
        ' The description holds < and &, which GetXml has to escape.
        Dim item As New ConfigLookupItem(Nothing, "SITE1", "AlarmDelay_SyncFailed", "900", "Alarm delay, seconds; <0 = default & off")
        Assert.Equal("<ItemName>AlarmDelay_SyncFailed</ItemName><Value>900</Value>" &
                     "<Description>Alarm delay, seconds; &lt;0 = default &amp; off</Description>", item.GetXml(False))
        ' With no description, the Description element is left out entirely.
        item.ItemDescription = Nothing
        Assert.Equal("<ItemName>AlarmDelay_SyncFailed</ItemName><Value>900</Value>", item.GetXml(False))
    End Sub

    <Fact>
    Public Sub MessageAndCurrentIOParametersSendEmptyValuesAsNull()
        ' The command has no connection; only the parameters it builds are checked.
        Dim cmd As New SqlCommand("csp_CreateMsgRecord")
        Dim xml As String = "<Command name=""RefreshAllData""/>"
        ' The min-date option leaves an XML string value untouched.
        cmd.AddNewParameter("@msgXValue", DbType.Xml, xml, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
        ' With no option given, Date.MinValue is still sent as DBNull.
        cmd.AddNewParameter("@tstamp", DbType.DateTime, Date.MinValue)
        ' The size of 50 is kept while the empty string is sent as DBNull.
        cmd.AddNewParameter("@source", DbType.AnsiString, 50, "", ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
        cmd.AddNewParameter("@tagID", DbType.Int32, 0, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceZeroWithNull)
        ' The two bytes set a precision of 19 and a scale of 7.
        cmd.AddNewParameter("@nValue", DbType.Decimal, 12.5D, CByte(19), CByte(7))
        Assert.Equal(xml, cmd.Parameters("@msgXValue").Value)
        Assert.Equal(DBNull.Value, cmd.Parameters("@tstamp").Value)
        Assert.Equal(DBNull.Value, cmd.Parameters("@source").Value)
        Assert.Equal(50, cmd.Parameters("@source").Size)
        Assert.Equal(DBNull.Value, cmd.Parameters("@tagID").Value)
        Assert.Equal(CByte(7), cmd.Parameters("@nValue").Scale)
    End Sub

    <Fact>
    Public Sub AlarmsWithoutTheAlarmsDatabaseAreNeitherCreatedNorClosed()
        Using dbil As New DBILMain("C6 IOS")
            ' Every connection string is empty, so the alarms database has none.
            dbil.SetupSiteID("SITE1", "", "", "", "", "")
            ' Creating an alarm gives Nothing instead of throwing.
            Assert.Null(dbil.CedarDBAlarms.CreateNewAlarmRecord("SITE1", "COMM", AlarmSeverityEnum.Alarm, "Device 3 not responding",
                                                                 Date.Now, Nothing, Nothing, Nothing, "C6IOS"))
            Dim alarm As New Alarm("SITE1") With {.RecordGUID = Guid.NewGuid(), .ActiveDate = Date.Now}
            Assert.True(alarm.IsActive)
            ' Inactivate fails and leaves the alarm active, so its in-memory state does not change
            ' when the database cannot be reached.
            Assert.False(alarm.Inactivate(dbil.CedarDBAlarms, Nothing))
            Assert.True(alarm.IsActive)
        End Using
    End Sub

End Class
