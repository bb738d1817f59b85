Imports System.IO
Imports System.Reflection
Imports NPOI.HSSF.UserModel
Imports NPOI.POIFS.FileSystem
Imports NPOI.SS.UserModel
Imports MivoVex

''' <summary>
''' The Create job as frmMain runs it: Load reads the DAHS through the host stand-in, the template
''' is chosen, and CreateReport writes the copy. The test lays out the host's data folder and writes
''' the template itself.
''' </summary>
Public Class CreateReportTests

    Private Const UnitPID As Integer = 100000001
    Private Const DowntimePID As Integer = 100000002
    Private Const ExceedPID As Integer = 100000003

    ''' <summary>
    ''' Invokes a non-public instance method by name; the name must not be overloaded, or GetMethod
    ''' throws AmbiguousMatchException.
    ''' </summary>
    Private Shared Function Private_(ByVal form As frmMain, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return GetType(frmMain).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, args)
    End Function

    Private Shared Function Ctl(Of T As Control)(ByVal form As frmMain, ByVal name As String) As T
        ' Takes the first nested control of that name; the cast fails if it is of another type.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' The quarter runs from April to June: 30 + 31 + 30 = 91 days, or 2184 hours.
    ''' </summary>
    Private Shared Sub WriteHostData(ByVal dir As String, ByVal qstart As Date)
        Dim data As String = Path.Combine(dir, "data")
        Directory.CreateDirectory(data)
        File.WriteAllLines(Path.Combine(dir, "Cedar5.INI"), {"[Dahs1]", "SiteID=SITE1", "CedarDir=data"})
        ' Unit 2 has no occurrence parameters, so it gets no tab.
        File.WriteAllLines(Path.Combine(data, "params.txt"), {
            "PID=" & UnitPID & vbTab & "Type=25" & vbTab & "Name=Unit 1",
            "PID=" & DowntimePID & vbTab & "Type=31" & vbTab & "Name=U1 Downtime" & vbTab & "SV-3=4" & vbTab & "SV-13=900",
            "PID=" & ExceedPID & vbTab & "Type=31" & vbTab & "Name=U1 Opacity" & vbTab & "SV-3=3",
            "PID=200000001" & vbTab & "Type=25" & vbTab & "Name=Unit 2"})
        ' Only the report with Classification=3 reaches the form's report list, and its ID 7 is
        ' what the facility attachment names.
        File.WriteAllLines(Path.Combine(data, "reports.txt"), {
            "ID=7" & vbTab & "Name=Quarterly Summary" & vbTab & "Classification=3" & vbTab & "DefinedBy=2",
            "ID=8" & vbTab & "Name=Daily Summary" & vbTab & "Classification=1" & vbTab & "DefinedBy=2"})

        Dim host As Object = CreateObject("C5WrapperDN.DIWrapper")
        Assert.True(host.Setup3(1, "test"))
        ' Operating minutes: 60 + 60 + 65 = 185 in the quarter; the point after it is not counted.
        host.Param_WriteValue_Integer(DowntimePID, qstart.AddHours(1), 60)
        host.Param_WriteValue_Integer(DowntimePID, qstart.AddHours(2), 60)
        host.Param_WriteValue_Integer(DowntimePID, qstart.AddMonths(3).AddHours(-1), 65)
        ' qstart.AddMonths(3) is the first instant of July, so this 600 lies outside the quarter,
        ' while the 65 one hour earlier is inside.
        host.Param_WriteValue_Integer(DowntimePID, qstart.AddMonths(3), 600)
        ' Two downtimes and three excursions in the quarter (one excludable), one downtime after it.
        For Each occ In {New With {.Pid = DowntimePID, .Hour = 5, .Excl = False}, New With {.Pid = DowntimePID, .Hour = 9, .Excl = True},
                         New With {.Pid = DowntimePID, .Hour = 24 * 100, .Excl = False},
                         New With {.Pid = ExceedPID, .Hour = 3, .Excl = False}, New With {.Pid = ExceedPID, .Hour = 4, .Excl = True},
                         New With {.Pid = ExceedPID, .Hour = 6, .Excl = False}}
            ' Hour 24 × 100 = 2400 is past the quarter's 2184 hours; the expected 3 in C23 and 2
            ' in C30 match the three excursions and two downtimes inside the quarter.
            Dim rec As New CWrapperDN.OccurrenceRecord With {.StartDate = qstart.AddHours(occ.Hour), .AffectedPID = occ.Pid}
            If occ.Pid = DowntimePID Then
                ' A downtime fills the Downtime fields and an excursion the Excursion fields, each
                ' with its own PID also as the affected PID.
                rec.HasDowntime = True : rec.Downtime_PID = occ.Pid : rec.Downtime_Excludable = occ.Excl : rec.Downtime_Reason = "Other"
            Else
                rec.HasExcursion = True : rec.Excursion_PID = occ.Pid : rec.Excursion_Excludable = occ.Excl : rec.Excursion_Reason = "Other"
            End If
            Assert.True(host.SaveOccurrence(rec))
        Next
    End Sub

    Private Shared Sub WriteTemplate(ByVal fileName As String)
        Dim wb As New HSSFWorkbook
        ' Row 5, cell 2 counted from zero is C6, which the report fills with the quarter start;
        ' the template itself must still hold "start" there afterwards.
        wb.CreateSheet("Unit 1 Report").CreateRow(5).CreateCell(2).SetCellValue("start")
        ' Sheet names start with the unit's name; Unit 2 has no occurrence parameters and gets no
        ' sheet.
        wb.CreateSheet("Unit 1 Attachments")
        wb.CreateSheet("Facility Attachments")
        Using fs As New FileStream(fileName, FileMode.Create)
            wb.Write(fs)
        End Using
    End Sub

    ''' <summary>The embedded files of a sheet, in the order they were added.</summary>
    Private Shared Function EmbeddedFiles(ByVal sheet As ISheet) As List(Of String)
        Dim files As New List(Of String)
        Dim patriarch As HSSFPatriarch = CType(sheet.DrawingPatriarch, HSSFPatriarch)
        ' A sheet without drawings has no patriarch and gives an empty list.
        If patriarch Is Nothing Then Return files
        For Each obj As HSSFObjectData In patriarch.Children.OfType(Of HSSFObjectData)()
            ' Each OLE object's native data buffer is read as ASCII text for the checks below.
            files.Add(Text.Encoding.ASCII.GetString(Ole10Native.CreateFromEmbeddedOleObject(CType(obj.GetDirectory(), DirectoryNode)).DataBuffer))
        Next
        Return files
    End Function

    <Fact>
    Public Sub CreateWritesReportCellsAndAttachmentsIntoCopyOfTemplate()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "MivoVexTest" & Guid.NewGuid().ToString("N"))
        Dim oldSystem As String = Environment.GetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER")
        ' April 1 of last year; quarter index 1 with year index 1 selects it, as the dates
        ' expected in C6 and F6 show.
        Dim qstart As New Date(Now.Year - 1, 4, 1)
        Dim template As String = Path.Combine(dir, "template.xls")
        Dim destination As String = Path.Combine(dir, "report.xls")
        Try
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", dir)
            WriteHostData(dir, qstart)
            WriteTemplate(template)

            Using form As New frmMain, answers As New DialogAnswers
                ' Set before Show so that message boxes raised during Load do not hold up the
                ' test.
                GetType(frmMain).GetField("mSuppressMsgBox", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, True)
                ' The host asks for the DAHS at start: its one DAHS is taken.
                answers.AnswerButton("OK")
                form.Show()
                ' The empty queue shows that the DAHS question was asked and answered.
                Assert.Null(answers.Unexpected) : Assert.Empty(answers.Answers)
                Dim tabs As TabControl = Ctl(Of TabControl)(form, "tbcUnits")
                Assert.Equal({"Unit 1", "Facility"}, tabs.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray())
                Dim reports As CheckedListBox = Ctl(Of CheckedListBox)(form, "CheckedListBox1")
                Assert.Equal({"Quarterly Summary"}, reports.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
                reports.SetItemChecked(0, True)

                Ctl(Of ComboBox)(form, "cmbQTR").SelectedIndex = 1
                Ctl(Of ComboBox)(form, "cmbYYYY").SelectedIndex = 1
                Ctl(Of TextBox)(form, "txtTemplate").Text = template
                ' Setting Text does not raise Validated, so the handlers are invoked directly.
                Private_(form, "txtTemplate_Validated", form, EventArgs.Empty)
                Ctl(Of TextBox)(form, "txtDestination").Text = destination
                Private_(form, "txtDestination_Validated", form, EventArgs.Empty)

                Using progress As New frmProgress
                    Assert.True(CBool(Private_(form, "CreateReport", progress)))
                End Using
                ' An existing destination is never written over.
                Dim written As Byte() = File.ReadAllBytes(destination)
                ' CType makes Nothing a single IProgress argument; plain Nothing passed to a
                ' ParamArray is taken as the array itself, and Invoke would then get no argument
                ' for CreateReport's one parameter.
                Assert.False(CBool(Private_(form, "CreateReport", CType(Nothing, Lantarel.Common.General.IProgress))))
                Assert.Equal(written, File.ReadAllBytes(destination))
                form.Close()
            End Using

            Using fs As FileStream = File.OpenRead(destination)
                Dim wb As New HSSFWorkbook(fs)
                Dim sheet As ISheet = wb.GetSheet("Unit 1 Report")
                ' Each name such as "D20" becomes a zero-based row and column; a missing row or
                ' cell throws.
                Dim cell = Function(name As String) sheet.GetRow(New NPOI.SS.Util.CellReference(name).Row).GetCell(New NPOI.SS.Util.CellReference(name).Col)
                ' GetJavaDate turns the stored day number back into a Date.
                Assert.Equal(qstart, DateUtil.GetJavaDate(cell("C6").NumericCellValue))
                Assert.Equal(New Date(qstart.Year, 6, 30), DateUtil.GetJavaDate(cell("F6").NumericCellValue))
                ' 185 minutes is 3.08 hours; less two downtimes of 900 s gives 2.58.
                Assert.Equal(3.08, cell("D20").NumericCellValue, 3)
                Assert.Equal(2.58, cell("D21").NumericCellValue, 3)
                Assert.Equal(3.0, cell("C23").NumericCellValue)
                Assert.Equal(2.0, cell("C30").NumericCellValue)

                Dim unitFiles = EmbeddedFiles(wb.GetSheet("Unit 1 Attachments"))
                Assert.Equal(2, unitFiles.Count)
                Assert.Contains("Options=18", unitFiles(0))
                Assert.Contains("PIDs=" & DowntimePID, unitFiles(0))
                Assert.Contains("Options=49", unitFiles(1))
                Dim facilityFiles = EmbeddedFiles(wb.GetSheet("Facility Attachments"))
                Assert.Equal(1, facilityFiles.Count)
                ' The first line names report 7, the Quarterly Summary from reports.txt.
                Assert.StartsWith("Report=7" & Environment.NewLine, facilityFiles(0))
                ' The embedded file is the engine's file exactly, with no byte added.
                Assert.EndsWith(Environment.NewLine, facilityFiles(0), StringComparison.Ordinal)
            End Using
            ' The template itself is not changed.
            Using fs As FileStream = File.OpenRead(template)
                Assert.Equal("start", New HSSFWorkbook(fs).GetSheet("Unit 1 Report").GetRow(5).GetCell(2).StringCellValue)
            End Using
        Finally
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", oldSystem)
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub OccurrenceReasonIsItsText()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "MivoVexTest" & Guid.NewGuid().ToString("N"))
        Dim oldSystem As String = Environment.GetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER")
        Dim qstart As New Date(Now.Year - 1, 4, 1)
        Try
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", dir)
            WriteHostData(dir, qstart)
            Using form As New frmMain, answers As New DialogAnswers
                GetType(frmMain).GetField("mSuppressMsgBox", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, True)
                answers.AnswerButton("OK")
                form.Show()
                ' mREWrapper is read by reflection and called late-bound, so GetOccurrences and
                ' Reason are resolved only at run time.
                Dim wrapper As Object = GetType(frmMain).GetField("mREWrapper", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)
                ' Downtime = 4; the reason "Other" is no date.
                Assert.Equal("Other", wrapper.GetOccurrences(DowntimePID, 4, qstart)(0).Reason)
                form.Close()
            End Using
        Finally
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", oldSystem)
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

End Class
