Imports System.IO
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General

Public Class BreezeConfigTests

    ''' <summary>
    ''' Sample config built to exercise the reader. It has an ORIS with leading zeros and an empty
    ''' LastYear. Date-hours are written with both dashes and slashes. There is one filled and one
    ''' blank entry of each period kind, an unknown element, and two DAHS ranges, the later one
    ''' open-ended. A second facility has an ORIS that is not a number.
    ''' </summary>
    Private Const FacilityXml As String =
        "<?xml version=""1.0""?>" &
        "<BreezeConfig>" &
        "<Facility><ORIS>000123</ORIS><FacilityName>North Plant</FacilityName>" &
        "<Unit><UnitID>1</UnitID><UnitFolder>C:\units\1</UnitFolder><UnitMonPlanFile>mp.xml</UnitMonPlanFile>" &
        "<EnableSubpartTTTT>True</EnableSubpartTTTT>" &
        "<SubpartTTTTUnit><UnitID>1</UnitID><FirstYear>2015</FirstYear><LastYear></LastYear><PotentialElectricOutput>1200</PotentialElectricOutput></SubpartTTTTUnit>" &
        "<LikeKindAnalyzerUsagePeriod><FirstDateHour>2024-01-02 05</FirstDateHour><LastDateHour>2024/01/03 17</LastDateHour><OriginalCID>A01</OriginalCID><LikeKindCID>L01</LikeKindCID><UnitStackID></UnitStackID></LikeKindAnalyzerUsagePeriod>" &
        "<LikeKindAnalyzerUsagePeriod><FirstDateHour/><LastDateHour/><OriginalCID/><LikeKindCID/><UnitStackID/></LikeKindAnalyzerUsagePeriod>" &
        "<DataImportOverridePeriod><FirstDateHour>2024-02-01 00</FirstDateHour><LastDateHour>2024-02-01 23</LastDateHour><BreezeHourlyConfigItemName>X_1_LOAD</BreezeHourlyConfigItemName><OverrideValue>42</OverrideValue></DataImportOverridePeriod>" &
        "<DataImportOverridePeriod><FirstDateHour/><LastDateHour/><BreezeHourlyConfigItemName/><OverrideValue/></DataImportOverridePeriod>" &
        "<SomethingNew>ignored</SomethingNew>" &
        "</Unit>" &
        "<DahsInfo><FirstDate>2020-01-01</FirstDate><LastDate>2023-12-31</LastDate><CedarConfigDB>old.cec</CedarConfigDB></DahsInfo>" &
        "<DahsInfo><FirstDate>2024-01-01</FirstDate><LastDate></LastDate><CedarConfigDB>C:\Cedar\ConfigDB.cec</CedarConfigDB><CedarDataDB>C:\Cedar\DataDB.ced</CedarDataDB><CedarUserDB>C:\Cedar\UserDB.ceu</CedarUserDB></DahsInfo>" &
        "</Facility>" &
        "<Facility><ORIS>N/A</ORIS></Facility>" &
        "</BreezeConfig>"

    ''' <summary>
    ''' Collects every message raised on the shared static event while action runs. The handler is
    ''' removed in Finally, so it cannot keep capturing messages from later code.
    ''' </summary>
    Private Shared Function Captured(ByVal action As Action) As List(Of MessageEventArgs)
        Dim received As New List(Of MessageEventArgs)
        Dim handler As MessageRaising.LantarelMessageEventHandler = Sub(s, e) received.Add(e)
        AddHandler MessageRaising.LantarelMessage, handler
        Try
            action()
        Finally
            RemoveHandler MessageRaising.LantarelMessage, handler
        End Try
        Return received
    End Function

    <Fact>
    Public Sub FacilityFileIsWrittenAndReadBack()
        ' A GUID name gives each run its own file, which is deleted in Finally.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        Try
            Dim first As New BreezeConfigWrapper
            Assert.True(first.ReadFromXML(New StringReader(FacilityXml)))
            ' ORIS 123 finds the facility stored as "000123", so facility lookup compares the code
            ' as a number.
            Dim unit As BreezeConfigFacilityUnit = first.FindFacility(123).Units(0)
            ' The value is edited before writing, so reading it back at the end proves the change
            ' was saved rather than reloaded from the constant.
            unit.SubpartTTTTUnits(0).PotentialElectricOutput = "1300"
            Assert.True(first.WriteToFile(path))

            Dim second As New BreezeConfigWrapper
            Assert.True(second.ReadFromFile(path))
            ' The second facility survives the round trip even though its ORIS "N/A" is not a
            ' number.
            Assert.Equal(2, second.Facilities.Count)
            Dim facility As BreezeConfigFacility = second.FindFacility(123)
            Assert.Equal("North Plant", facility.FacilityName)
            Assert.Null(second.FindFacility(124))

            ' Single succeeds because the default read drops the blank like-kind and override
            ' entries, unlike the read with False in the next test.
            unit = facility.Units.Single()
            Assert.Equal("mp.xml", unit.UnitMonPlanFile)
            Assert.True(unit.IsSubpartTTTTEnabled)
            Assert.Equal("1300", unit.SubpartTTTTUnits.Single().PotentialElectricOutput)
            Assert.Equal(2015, unit.SubpartTTTTUnits(0).GetFirstYear())
            ' The empty LastYear element reads as no value rather than as zero.
            Assert.False(unit.SubpartTTTTUnits(0).GetLastYear().HasValue)

            Dim lk As ILKAnalyzerUsagePeriod = unit.LikeKindAnalyzerUsage.Single()
            ' Both "2024-01-02 05" and "2024/01/03 17" parse to whole-hour date-times.
            Assert.Equal(New DateTime(2024, 1, 2, 5, 0, 0), lk.FirstDateHour)
            Assert.Equal(New DateTime(2024, 1, 3, 17, 0, 0), lk.LastDateHour)
            Assert.Equal("L01", lk.LikeKindCID)
            ' The file left UnitStackID empty; after the default read it holds the unit's ID "1".
            Assert.Equal("1", lk.UnitStackID)

            Dim period As IDataImportOverridePeriod = unit.DataImportOverridePeriods.Single()
            Assert.Equal("X_1_LOAD", period.BreezeHourlyConfigItemName)
            Assert.Equal(New DateTime(2024, 2, 1, 23, 0, 0), period.LastDateHour)
            Assert.Equal("42", period.OverrideValue)

            ' April 2024 falls in the open-ended range. 31 Dec 2023 is the last day of the first
            ' range and still matches it. 2019 comes before both ranges, so nothing is found.
            Assert.Equal("C:\Cedar\DataDB.ced", facility.FindDahsInfo(New Date(2024, 4, 1)).CedarDataDB)
            Assert.Equal("old.cec", facility.FindDahsInfo(New Date(2023, 12, 31)).CedarConfigDB)
            Assert.Null(facility.FindDahsInfo(New Date(2019, 1, 1)))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub BlankEntriesAreKeptOnlyWhenAsked()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        Try
            File.WriteAllText(path, FacilityXml)
            Dim wrapper As New BreezeConfigWrapper
            ' Passing False keeps both blank entries and leaves UnitStackID empty. So dropping
            ' blanks and filling in the stack ID happen only in the default read.
            Assert.True(wrapper.ReadFromFile(path, False))
            Dim unit As BreezeConfigFacilityUnit = wrapper.FindFacility(123).Units(0)
            Assert.Equal(2, unit.LikeKindAnalyzerUsage.Count)
            Assert.Equal(2, unit.DataImportOverridePeriods.Count)
            Assert.Equal("", unit.LikeKindAnalyzerUsage(0).UnitStackID)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub FailedReadsReportAndClearTheConfiguration()
        Dim wrapper As New BreezeConfigWrapper
        Assert.True(wrapper.ReadFromXML(New StringReader(FacilityXml)))
        Dim missing As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        ' The missing file gives False and exactly one message, with source BUI-0001. It also
        ' discards the configuration loaded just before, so Facilities becomes Nothing.
        Dim messages = Captured(Sub() Assert.False(wrapper.ReadFromFile(missing)))
        Assert.Equal("BUI-0001", messages.Single().SourceLocation)
        Assert.Null(wrapper.Facilities)
        Assert.Null(wrapper.FindFacility(123))
        ' With nothing loaded, WriteToFile fails and creates no file.
        Assert.False(wrapper.WriteToFile(missing))
        Assert.False(File.Exists(missing))

        ' Well-formed XML whose root is not BreezeConfig is refused with a single error message,
        ' BUI-0031.
        messages = Captured(Sub() Assert.False(wrapper.ReadFromXML(New StringReader("<Other/>"))))
        Assert.Equal("BUI-0031", messages.Single().SourceLocation)
        Assert.True(messages(0).IsError)
    End Sub

End Class
