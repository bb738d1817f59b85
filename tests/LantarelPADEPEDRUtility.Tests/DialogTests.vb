Imports System.IO
Imports System.Reflection
Imports Lantarel.PADEPEDRUtility

''' <summary>
''' frmMain's dialogs on a shown window: the linearity comments and the host's DAHS list. The host
''' data is that of the Create EDR test.
''' </summary>
<Collection("Host")>
Public Class DialogTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder, with the
    ''' constructor and Dispose running around it.
    ''' </summary>
    Private ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), "PADEPDialogs" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mOldSystem As String = Environment.GetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER")
    Private ReadOnly mQStart As New Date(Now.Year - 1, 1, 1)
    ''' <summary>
    ''' Actions queued on Answers are run against dialogs as they open; Unexpected is checked after
    ''' each dialog-opening step.
    ''' </summary>
    Private ReadOnly mDialogs As New DialogAnswers

    Public Sub New()
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", mDir)
        ' The same layout and host data as the Create EDR test, for the quarter from January of
        ' last year.
        CreateEDRTests.WriteHostData(mDir, mQStart, CInt((mQStart.AddMonths(3) - mQStart).TotalHours))
    End Sub

    ''' <summary>
    ''' The folder is deleted last, after the variable has been set back.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mDialogs.Dispose()
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", mOldSystem)
        Directory.Delete(mDir, True)
    End Sub

    ''' <summary>
    ''' Shows the window on the first quarter of last year.
    ''' </summary>
    Private Function OpenForm() As frmMain
        Dim form As New frmMain
        form.Show()
        Find(Of ComboBox)(form, "cmbQuarter").SelectedIndex = 0
        Find(Of ComboBox)(form, "cmbYear").SelectedIndex = 1
        Return form
    End Function

    <Fact>
    Public Sub LinearityCommentsClosedLeaveTheWindowUsableAndAreReported()
        Dim output As String = Path.Combine(mDir, "edr.txt")
        Using form As frmMain = OpenForm()
            ' Queued before the click so that it is waiting when the comments dialog appears.
            mDialogs.Answers.Enqueue(Sub(d)
                                         Find(Of TextBox)(d, "txtComments").Text = "Gas cylinder changed"
                                         Click(d, "Close")
                                     End Sub)
            Find(Of Button)(form, "cmdLinearityComments").PerformClick()
            Assert.Null(mDialogs.Unexpected)
            ' Closing the comments dialog must leave the main window enabled.
            Assert.True(form.Enabled)

            Dim args As Object() = {Nothing}
            Assert.True(CBool(GetType(frmMain).GetMethod("CreateRecords", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, args)))
            Assert.True(CType(args(0), RecordsBase.PADEPRecords).WriteToFile(output))
        End Using
        ' Single fails unless exactly one line starts with "888", the linearity record.
        Dim linearity As String = File.ReadAllText(output).Split({vbCrLf}, StringSplitOptions.None).Single(Function(l) l.StartsWith("888"))
        ' The comment fills the record's last 50 characters, padded; with no comment the Create
        ' EDR test expects 50 spaces there.
        Assert.EndsWith("Gas cylinder changed".PadRight(50), linearity)
    End Sub

    <Fact>
    Public Sub ChooseDAHSLoadsTheOnePickedInTheHostsList()
        ' The second DAHS copies the padep and params tables but has its own units.txt, so only
        ' the unit name tells the two apart.
        Directory.CreateDirectory(Path.Combine(mDir, "data2"))
        File.AppendAllLines(Path.Combine(mDir, "Cedar5.INI"), {"[Dahs2]", "SiteID=SITE2", "CedarDir=data2"})
        For Each table In {"padep.txt", "params.txt"}
            File.Copy(Path.Combine(mDir, "data", table), Path.Combine(mDir, "data2", table))
        Next
        File.WriteAllLines(Path.Combine(mDir, "data2", "units.txt"), {"Unit=1" & vbTab & "Name=South unit"})
        Using form As frmMain = OpenForm()
            Assert.Equal("Unit 1", Find(Of ComboBox)(form, "cmbUnit").Text)
            mDialogs.Answers.Enqueue(Sub(d)
                                         ' The host's list names each DAHS by the number of its
                                         ' INI section; Single fails unless there is exactly one
                                         ' list and one item "2".
                                         AllControls(d).OfType(Of ListView)().Single().Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "2").Selected = True
                                         Click(d, "OK")
                                     End Sub)
            Dim fileMenu = CType(Find(Of MenuStrip)(form, "MenuStrip1").Items("mnuFile"), ToolStripMenuItem)
            fileMenu.DropDownItems("mnuDAHS").PerformClick()
            Assert.Null(mDialogs.Unexpected)
            ' After the choice, the unit list comes from data2's units.txt.
            Assert.Equal("South unit", Find(Of ComboBox)(form, "cmbUnit").Text)
        End Using
    End Sub

End Class
