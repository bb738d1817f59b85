Imports System.IO
Imports System.Reflection
Imports Lantarel.PADEPEDRUtility

''' <summary>
''' The Create EDR job as frmMain runs it: Load reads the PADEP configuration and the units through
''' the host stand-in, the quarter is chosen, and CreateRecords gathers the lookup items, hourly
''' data, linearity tests and opacity occurrences into the records that are written to the file.
''' The test lays out the host's data folder and writes the lookup items itself.
''' </summary>
<Collection("Host")>
Public Class CreateEDRTests

    ''' <summary>
    ''' Each PID is written as a plain number in params.txt and in the bracketed, dashed form shown
    ''' beside it in padep.txt's SourceText, so a changed constant must be changed in both.
    ''' </summary>
    Private Const SO2 As Integer = 101030001          ' 1-010-3-00-01
    Private Const ProcessCode As Integer = 101030002  ' 1-010-3-00-02
    Private Const Opacity As Integer = 101130001      ' 1-011-3-00-01
    Private Const OpacityMinute As Integer = 101120001 ' 1-011-2-00-01
    Private Const OpacityOcc As Integer = 101230001   ' 1-012-3-00-01
    Private Const Linearity As Integer = 101330001    ' 1-013-3-00-01

    ''' <summary>
    ''' The host table files hold one record per line as tab-separated Key=Value fields.
    ''' </summary>
    Private Shared Function Row(ByVal ParamArray fields As String()) As String
        Return String.Join(vbTab, fields)
    End Function

    ''' <summary>
    ''' Builds one Injection element per measured value, all sharing the gas level and reference
    ''' value; the invariant culture keeps 51.3 from becoming 51,3, and the fixed EndTime is a
    ''' marker that is replaced once the test's end time is known.
    ''' </summary>
    Private Shared Function Injections(ByVal level As String, ByVal ref As Decimal, ByVal ParamArray meas As Decimal()) As String
        Return String.Concat(meas.Select(Function(m, i) String.Format(Globalization.CultureInfo.InvariantCulture,
            "<Injection><GasLevel>{0}</GasLevel><RefValue>{1}</RefValue><MeasValue>{2}</MeasValue><EndTime>{3}</EndTime></Injection>",
            level, ref, m, "2000-01-01 00:00:00")))
    End Function

    ''' <summary>
    ''' Also used by DialogTests: puts the INI in dir with a [Dahs1] section pointing at the
    ''' relative data folder, fills that folder's tables, then writes the lookup items and host data
    ''' for the quarter from qstart, where hours is that quarter's length in hours.
    ''' </summary>
    Friend Shared Sub WriteHostData(ByVal dir As String, ByVal qstart As Date, ByVal hours As Integer)
        Dim data As String = Path.Combine(dir, "data")
        Directory.CreateDirectory(data)
        File.WriteAllLines(Path.Combine(dir, "Cedar5.INI"), {"[Dahs1]", "SiteID=SITE1", "CedarDir=data"})
        File.WriteAllLines(Path.Combine(data, "units.txt"), {Row("Unit=1", "Name=Unit 1")})
        ' SV-58 on the linearity PID holds the same test type name that CreateQATest is given
        ' below.
        File.WriteAllLines(Path.Combine(data, "params.txt"), {
            Row("PID=" & SO2, "Type=3", "Name=U1 SO2"), Row("PID=" & ProcessCode, "Type=3", "Name=U1 PC"),
            Row("PID=" & Opacity, "Type=3", "Name=U1 Opacity"), Row("PID=" & OpacityMinute, "Type=2", "Name=U1 Opacity 1 min"),
            Row("PID=" & OpacityOcc, "Type=31", "Name=U1 Opacity Exceedance"),
            Row("PID=" & Linearity, "Type=3", "Name=U1 SO2 Analyzer", "SV-58=C5PADEPLINEARITY")})
        ' Facility 4321; SO2 emission 101 with its process code; opacity emission 201 with its
        ' occurrence and one-minute PIDs; linearity analyzer 1234567.
        File.WriteAllLines(Path.Combine(data, "padep.txt"), {
            Row("ID=1", "RecordType=G", "SourceText=[1-010-3-00-01];4321"),
            Row("ID=2", "RecordType=E2", "SourceText=[1-010-3-00-01];101;[1-010-3-00-02]", "Description=SO2 Emissions"),
            Row("ID=3", "RecordType=O", "SourceText=[1-011-3-00-01];201;[1-010-3-00-02];[1-012-3-00-01];[1-011-2-00-01]", "Description=Opacity"),
            Row("ID=4", "RecordType=L", "SourceText=[1-013-3-00-01];1234567")})

        ' Lookup items are stored per site under the "PaDEP:" prefix; the two "PDF" keys end in
        ' the Descriptions of the padep.txt E2 and O records, and the expected signature records
        ' carry so2sig.pdf for emission 101 and opsig.pdf for 201.
        Dim lookup As Object = CreateObject("C5WrapperDN.LookUpWrapper")
        Assert.True(lookup.SetupSiteID("SITE1", "", "", "", "", ""))
        For Each item In {"FirstName=Ann", "MiddleInitial=B", "LastName=Carter", "Title=Manager", "CompanyName=Plant Power",
                          "Salutation=Ms.", "StreetLine1=1 Main St", "StreetLine2=", "City=Springfield", "StateCode=PA",
                          "ZipCode=17101", "PhoneNumber=7175550100", "FaxNumber=", "Email=ann@plant.example",
                          "PDF SO2 Emissions=so2sig.pdf", "PDF Opacity=opsig.pdf"}
            ' Splitting on "=" turns an entry with nothing after the sign into an empty value,
            ' which the second expected record shows as 50 spaces for the second street line and
            ' ten zeros for the fax number.
            Dim parts = item.Split("="c)
            lookup.SaveItemValue("SITE1", "PaDEP:" & parts(0), parts(1), "", True)
        Next

        Dim host As Object = CreateObject("C5WrapperDN.DIWrapper")
        Assert.True(host.Setup3(1, "test"))
        ' Normal operation (PC 8) every hour of the quarter.
        Assert.True(host.Param_WriteValues(ProcessCode, qstart, hours, "h", 1, String.Join(vbTab, Enumerable.Repeat("8", hours)),
                                           Enumerable.Repeat(0, hours).ToArray(), Enumerable.Repeat(3, hours).ToArray()))
        ' SO2: hour 0 good, hour 1 process down (13), hour 3 primary malfunction (16); hour 2 has no data.
        Assert.True(host.Param_WriteVMC_Single(SO2, qstart, 12.5F, 0))
        ' Written as 3.0, hour 1 is still expected as 0.000 in its hourly record, next to its
        ' status 13.
        Assert.True(host.Param_WriteVMC_Single(SO2, qstart.AddHours(1), 3.0F, 13))
        Assert.True(host.Param_WriteVMC_Single(SO2, qstart.AddHours(3), 5.0F, 16))
        ' Opacity gets only hour 0, which is expected at index 4 + hours, after all of emission
        ' 101's hours.
        Assert.True(host.Param_WriteVMC_Single(Opacity, qstart, 7.2F, 0))

        ' An opacity exceedance at 10:17 on the 32nd day; the minutes of its hour, one of them a
        ' calibration minute that is not counted.
        Dim occHour As Date = qstart.AddDays(31).AddHours(10)
        ' With the last minute flagged 14, the counted minutes are 5, 10, 25, 30 and 70, so 90
        ' appears nowhere in the expected 892 record.
        Dim minutes() As Single = {5, 10, 25, 30, 70, 90}
        Assert.True(host.Param_WriteValues(OpacityMinute, occHour, 6, "n", 1, String.Join(vbTab, minutes),
                                           New Integer() {0, 0, 0, 0, 0, 14}, Enumerable.Repeat(3, 6).ToArray()))
        ' The occurrence falls at 10:17 within occHour, so the expected record carries hour 10 of
        ' the 32nd day.
        Assert.True(host.SaveOccurrence(New CWrapperDN.OccurrenceRecord With {
            .AffectedPID = OpacityOcc, .StartDate = occHour.AddMinutes(17), .HasExcursion = True, .Excursion_PID = OpacityOcc}))

        ' A linearity test completed at 10:15 on the 41st day.
        Dim testEnd As Date = qstart.AddDays(40).AddHours(10).AddMinutes(15)
        ' The three levels are joined into one document and the EndTime marker is replaced with
        ' testEnd, so every injection ends at 10:15 on day 41.
        Dim xml As String = (Injections("LOW", 50D, 51.3D, 51.3D, 51.3D) & Injections("MID", 100D, 99D, 99D, 99D) &
                             Injections("HIGH", 150D, 150D, 150D, 150D)).Replace("2000-01-01 00:00:00", testEnd.ToString("yyyy-MM-dd HH:mm:ss"))
        ' The test runs from an hour before testEnd to testEnd; its date, qstart plus 40 days, is
        ' the one the 888 record carries.
        Assert.True(host.SaveQATest(host.CreateQATest(Linearity, Linearity, "SO2", "H", "C5PADEPLINEARITY",
                                                      testEnd.AddHours(-1), testEnd, "PASSED", xml)))
    End Sub

    <Fact>
    Public Sub CreateWritesTheQuartersRecordsInKeyOrder()
        ' A GUID-named folder per run, deleted with all its contents in Finally.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "PADEPTest" & Guid.NewGuid().ToString("N"))
        Dim oldSystem As String = Environment.GetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER")
        ' January 1 of last year; the file-name check ties cmbYear index 1 to qstart.Year.
        Dim qstart As New Date(Now.Year - 1, 1, 1)
        ' January to March is 31 + 28 + 31 = 90 days or 2160 hours, 91 days or 2184 hours in a
        ' leap year; Date subtraction ignores daylight saving, so the count is whole.
        Dim hours As Integer = CInt((qstart.AddMonths(3) - qstart).TotalHours)
        Dim output As String = Path.Combine(dir, "edr.txt")
        Dim messages As New List(Of MessageEventArgs)
        ' Collects every message raised; at the end none may have a Severity at or below Warning.
        Dim handler As MessageRaising.LantarelMessageEventHandler = Sub(s, e) messages.Add(e)
        Try
            ' Set first, since the host data, the lookup items and the form all work from this
            ' folder.
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", dir)
            WriteHostData(dir, qstart, hours)
            ' Subscribed after the data is written, so only messages from the form's Load onward
            ' are collected.
            AddHandler MessageRaising.LantarelMessage, handler

            Using form As New frmMain
                form.Show()
                ' Find searches nested controls too; the first match is taken and cast, so the
                ' name must belong to a ComboBox.
                Dim ctl = Function(name As String) CType(form.Controls.Find(name, True)(0), ComboBox)
                Assert.Equal("Unit 1", ctl("cmbUnit").Text)
                ctl("cmbQuarter").SelectedIndex = 0
                ctl("cmbYear").SelectedIndex = 1
                Dim fileName As String = Path.GetFileName(form.Controls.Find("txtFile", True)(0).Text)
                Assert.StartsWith(String.Format("PADEP{0}Q1 Unit 1 gen", qstart.Year), fileName)

                ' CreateRecords hands back its records through a ByRef parameter, and Invoke
                ' writes that value back into args(0).
                Dim args As Object() = {Nothing}
                Assert.True(CBool(GetType(frmMain).GetMethod("CreateRecords", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, args)))
                Assert.True(CType(args(0), RecordsBase.PADEPRecords).WriteToFile(output))
                form.Close()
            End Using
            Assert.Empty(messages.Where(Function(m) m.Severity <= SeverityLevel.Warning))

            ' RemoveEmptyEntries drops the empty piece after the final CRLF.
            Dim lines As String() = File.ReadAllText(output).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim d As String = qstart.ToString("yyyyMMdd")
            ' Two contact records, two signature records, one hourly record per hour for each of
            ' emissions 101 and 201, one linearity and one opacity record: with 2160 hours that is
            ' 4326 lines.
            Assert.Equal(2 + 2 + 2 * hours + 1 + 1, lines.Length)
            ' Fields are fixed width and built with PadRight, so a wrong width in any field shifts
            ' every field after it.
            Assert.Equal("8012.00E04321Ann                      BCarter                   Manager".PadRight(114) &
                         "Plant Power".PadRight(50) & "Ms.".PadRight(30) & "1 Main St".PadRight(50), lines(0))
            Assert.Equal("8022.00E04321" & Space(50) & "Springfield".PadRight(50) & "PA" & "171010000" &
                         "7175550100" & "0000000000" & "ann@plant.example".PadRight(75) & "E", lines(1))
            Assert.Equal("8802.00      101" & d & "so2sig.pdf".PadRight(25), lines(2))
            Assert.Equal("8802.00      201" & d & "opsig.pdf".PadRight(25), lines(3))
            ' Good hour, process down, no data (no valid value), primary malfunction.
            Assert.Equal("8842.00      101" & d & "00" & "       12.500" & "0800P  ", lines(4))
            Assert.Equal("8842.00      101" & d & "01" & "        0.000" & "0813P  ", lines(5))
            Assert.Equal("8842.00      101" & d & "02" & Space(13) & "0818NV ", lines(6))
            Assert.Equal("8842.00      101" & d & "03" & Space(13) & "0816NV ", lines(7))
            ' Emission 201's first hour sits at 4 + hours because, in key order, all of emission
            ' 101's hours come first.
            Assert.Equal("8842.00      201" & d & "00" & "        7.200" & "0800P  ", lines(4 + hours))
            ' Low 50 against 51.3 is 1.3 units or 2.6 %; mid 100 against 99 is 1 unit or 1 %.
            Assert.Equal("8882.00      1234567" & qstart.AddDays(40).ToString("yyyyMMdd") & "1" &
                         "  2.6        1.300  1.0        1.000  0.0        0.000" & Space(50), lines(4 + 2 * hours))
            ' 70 is above 60, 25 and 30 lie between 20 and 60; 70 is the highest and 10 the fourth.
            Assert.Equal("8922.00      201" & qstart.AddDays(31).ToString("yyyyMMdd") & "10" & " 2 1" &
                         "       70.000       10.000", lines(5 + 2 * hours))
        Finally
            ' Removed in Finally because LantarelMessage is shared; a handler left attached would
            ' keep filling this test's list during later tests.
            RemoveHandler MessageRaising.LantarelMessage, handler
            ' When the variable was unset before, oldSystem is Nothing, and setting Nothing
            ' removes it again.
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", oldSystem)
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

End Class
