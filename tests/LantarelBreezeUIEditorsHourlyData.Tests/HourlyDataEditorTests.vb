Imports DIWrapper = Lantarel.Common.CedarAxBridge.DIWrapper
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.UI.Editors.HourlyData

''' <summary>
''' The hourly data editor on a shown form (under Xvfb), loading a quarter of the host stand-in's
''' data as the emissions program does. One collection, since the host folder is named by an
''' environment variable.
''' </summary>
<Collection("Host")>
Public Class HourlyDataEditorTests
    Implements IDisposable

    Private Const cOpTime As Integer = 140520001     ' 1-405-2-00-01
    Private Const cLoad As Integer = 140620001       ' 1-406-2-00-01
    Private Const cNOxControls As Integer = 140720001 ' 1-407-2-00-01
    Private ReadOnly mPlant As New PlantFixture()
    Private ReadOnly mQuarter As New Date(2020, 1, 1)
    Private ReadOnly mForm As New Form
    Private ReadOnly mEditor As New HourlyDataEditor With {.Dock = DockStyle.Fill}

    Public Sub New()
        mForm.Size = New Drawing.Size(900, 600)
        mForm.Controls.Add(mEditor)
        mForm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
        mPlant.Dispose()
    End Sub

    ''' <summary>
    ''' A plan of one load-based unit with NOx controls (SCR) and no monitors.
    ''' </summary>
    Private Function UnitPlan() As MonitoringPlan
        Dim file As String = IO.Path.Combine(mPlant.Root, "unit.xml")
        IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
            "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
            "<UnitControlData><ParameterCode>NOX</ParameterCode><ControlCode>SCR</ControlCode><OptimizationDate>2019-01-01</OptimizationDate></UnitControlData></UnitData></MonitoringLocationData></MonitoringPlan>")
        Dim wrapper As New MonPlanWrapper()
        wrapper.ReadFromFile(file)
        Return wrapper.RawMP
    End Function

    ''' <summary>
    ''' Unit 1 runs all quarter at a load of 100 MW, its NOx controls on.
    ''' </summary>
    Private Function OpenPlant() As DIWrapper
        mPlant.WriteTable("breezeecmps",
            Row("ID=1", "ItemName=001234.1.UNIT.TIME", "DataSource=1-405-2-00-01"),
            Row("ID=2", "ItemName=001234.1.UNIT.LOAD", "DataSource=1-406-2-00-01"),
            Row("ID=3", "ItemName=" & HourlyParameterFunctions.AssembleItemName(1234, "1", BreezeHourlyParameterEnum.Unit_NOxControlStatus), "DataSource=1-407-2-00-01"))
        mPlant.WriteTable("params",
            Row("PID=" & cOpTime, "Name=Unit 1 op time", "DBDataIO=True"),
            Row("PID=" & cLoad, "Name=Unit 1 load", "DBDataIO=True"),
            Row("PID=" & cNOxControls, "Name=Unit 1 NOx controls", "DBDataIO=True"))
        Dim di As DIWrapper = mPlant.OpenDI()
        For Each pid As Integer In {cOpTime, cLoad, cNOxControls}
            Dim dpa As New DPANumeric(Of TermiteDecimalMC)("test", mQuarter, "test")
            dpa.SetAllValues(New TermiteDecimalMC(If(pid = cLoad, 100D, 1D), MCFunctions.MCEnum.MC_Normal))
            di.Param_WriteValues(pid, dpa)
        Next
        Return di
    End Function

    Private Function Grid(ByVal name As String) As Xceed.Grid.GridControl
        Return DirectCast(mEditor.Controls.Find(name, True).Single(), Xceed.Grid.GridControl)
    End Function

    <Fact>
    Public Sub AnEditedValueIsSavedToTheHost()
        Using di As DIWrapper = OpenPlant()
            Assert.True(mEditor.LoadData(di, mQuarter, UnitPlan(), "1", mPlant.Root, New List(Of ILKAnalyzerUsagePeriod), New List(Of IDataImportOverridePeriod)),
                        String.Join(vbLf, mPlant.Messages.Select(Function(m) m.SourceLocation & " " & m.BasicText & " " & m.DetailText)))
            Dim hours As Xceed.Grid.GridControl = Grid("gcHours")
            Assert.Equal(CalendarRoutines.GetHoursInQuarter(mQuarter), hours.DataRows.Count)
            Dim cell As Xceed.Grid.Cell = hours.DataRows(10).Cells("001234.1.UNIT.LOAD")
            Assert.Equal("100", cell.Value.ToString())
            Assert.False(mEditor.HasUnsavedEdits)

            ' The user types 87.5 into the load of the quarter's 11th hour.
            Assert.True(cell.EnterEdit())
            Dim editControl As Control = hours.Controls.OfType(Of Xceed.Editors.WinTextBox)().Single()
            editControl.Text = "87.5"
            cell.LeaveEdit(True)
            Assert.True(mEditor.HasUnsavedEdits)

            mEditor.SaveAllEdits()
            Assert.False(mEditor.HasUnsavedEdits)
            Dim saved As IDPA = di.Param_GetDPA_StringMC(cLoad, mQuarter.AddHours(9), 3, New TimeInterval(1, DateInterval.Hour))
            Assert.Equal({"100", "87.5", "100"}, saved.Values.Cast(Of Object)().Select(Function(v) v.ToString()).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub TheHourEditorEndsWithOKAndLeavesTheEditorUsable()
        Using di As DIWrapper = OpenPlant(), dialogs As New DialogAnswers
            Assert.True(mEditor.LoadData(di, mQuarter, UnitPlan(), "1", mPlant.Root, New List(Of ILKAnalyzerUsagePeriod), New List(Of IDataImportOverridePeriod)))
            Grid("gcHours").CurrentRow = Grid("gcHours").DataRows(10)
            dialogs.AnswerButton("OK")
            DirectCast(mEditor.Controls.Find("HourlyDataToolStrip", True).Single(), ToolStrip).Items("ButtonEdit").PerformClick()
            Assert.Null(dialogs.Unexpected)
            Assert.True(mForm.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AConflictIsListedAndItsHoursCanBeShownAlone()
        Using di As DIWrapper = OpenPlant()
            di.Param_WriteVMC_Null(cNOxControls, mQuarter.AddHours(20), MCFunctions.MCEnum.MC_Normal)
            Assert.True(mEditor.LoadData(di, mQuarter, UnitPlan(), "1", mPlant.Root, New List(Of ILKAnalyzerUsagePeriod), New List(Of IDataImportOverridePeriod)))
        End Using

        Dim conflicts As Xceed.Grid.GridControl = Grid("gcConflicts")
        Dim listed As Xceed.Grid.DataRow = conflicts.DataRows.Single()
        Assert.Equal({"Online warning", "2020/01/01 20:00", "1.UNIT.NOXCONTROLSTATUS is blank. Use 1 when the add-on controls operated properly, or 0 otherwise."}, listed.Cells.Select(Function(c) c.Value.ToString()).ToArray())

        ' Conflict hours with the 4 hours before and after them.
        Dim filter As ToolStripComboBox = DirectCast(DirectCast(mEditor.Controls.Find("HourlyDataToolStrip", True).Single(), ToolStrip).Items("cboSelectedRowFilter"), ToolStripComboBox)
        filter.SelectedIndex = RowFilters.RowFilterTypeEnum.ConflictsPlus4Hours
        Dim hours As Xceed.Grid.GridControl = Grid("gcHours")
        Assert.Equal(Enumerable.Range(16, 9), hours.DataRows.Where(Function(r) r.Visible).Select(Function(r) r.Index))
        filter.SelectedIndex = RowFilters.RowFilterTypeEnum.AllHours
        Assert.True(hours.DataRows.All(Function(r) r.Visible))
    End Sub

End Class
