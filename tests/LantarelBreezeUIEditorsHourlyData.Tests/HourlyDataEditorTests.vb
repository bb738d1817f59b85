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

    ''' <summary>
    ''' Parameter ID of the unit's op time. OpenPlant writes 1 to every hour of the quarter under
    ''' it.
    ''' </summary>
    Private Const cOpTime As Integer = 140520001     ' 1-405-2-00-01
    ''' <summary>
    ''' Parameter ID of the unit's load. OpenPlant writes 100 to every hour under it, and the edit
    ''' tests change one of those hours.
    ''' </summary>
    Private Const cLoad As Integer = 140620001       ' 1-406-2-00-01
    ''' <summary>
    ''' Parameter ID of the NOx control status. The conflict test blanks one hour under it.
    ''' </summary>
    Private Const cNOxControls As Integer = 140720001 ' 1-407-2-00-01
    ''' <summary>
    ''' xUnit creates one class instance per test, so each test gets its own fixture and host
    ''' folder; Dispose releases it.
    ''' </summary>
    Private ReadOnly mPlant As New PlantFixture()
    ''' <summary>
    ''' First day of the quarter. LoadData, the written values and the hour counts all start here.
    ''' </summary>
    Private ReadOnly mQuarter As New Date(2020, 1, 1)
    Private ReadOnly mForm As New Form
    Private ReadOnly mEditor As New HourlyDataEditor With {.Dock = DockStyle.Fill}

    ''' <summary>
    ''' The editor fills a form that is shown at once, so each test works on controls that are
    ''' already on screen, as in the program.
    ''' </summary>
    Public Sub New()
        mForm.Size = New Drawing.Size(900, 600)
        mForm.Controls.Add(mEditor)
        mForm.Show()
    End Sub

    ''' <summary>
    ''' The form goes first, so the editor is gone before the fixture it read from is disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
        mPlant.Dispose()
    End Sub

    ''' <summary>
    ''' A plan of one load-based unit with NOx controls (SCR) and no monitors.
    ''' </summary>
    Private Function UnitPlan() As MonitoringPlan
        ' The plan is written to the fixture root and read back through MonPlanWrapper, so it is
        ' parsed the way any plan file is.
        Dim file As String = IO.Path.Combine(mPlant.Root, "unit.xml")
        ' Single-location plan: NonLoadBasedIndicator 0 and one NOx control record (SCR, optimized
        ' 2019-01-01), with no methods, spans or components.
        IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
            "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
            "<UnitControlData><ParameterCode>NOX</ParameterCode><ControlCode>SCR</ControlCode><OptimizationDate>2019-01-01</OptimizationDate></UnitControlData></UnitData></MonitoringLocationData></MonitoringPlan>")
        Dim wrapper As New MonPlanWrapper()
        wrapper.ReadFromFile(file)
        ' RawMP is the parsed MonitoringPlan that LoadData takes.
        Return wrapper.RawMP
    End Function

    ''' <summary>
    ''' Unit 1 runs all quarter at a load of 100 MW, its NOx controls on.
    ''' </summary>
    Private Function OpenPlant() As DIWrapper
        ' Maps each item name the editor shows to its data source. The third name comes from
        ' AssembleItemName rather than being typed, so it matches the name the editor builds for
        ' Unit_NOxControlStatus.
        mPlant.WriteTable("breezeecmps",
            Row("ID=1", "ItemName=001234.1.UNIT.TIME", "DataSource=1-405-2-00-01"),
            Row("ID=2", "ItemName=001234.1.UNIT.LOAD", "DataSource=1-406-2-00-01"),
            Row("ID=3", "ItemName=" & HourlyParameterFunctions.AssembleItemName(1234, "1", BreezeHourlyParameterEnum.Unit_NOxControlStatus), "DataSource=1-407-2-00-01"))
        ' Each of the three mapped parameters also gets a row in the params table.
        mPlant.WriteTable("params",
            Row("PID=" & cOpTime, "Name=Unit 1 op time", "DBDataIO=True"),
            Row("PID=" & cLoad, "Name=Unit 1 load", "DBDataIO=True"),
            Row("PID=" & cNOxControls, "Name=Unit 1 NOx controls", "DBDataIO=True"))
        Dim di As DIWrapper = mPlant.OpenDI()
        ' Fills the whole quarter for each parameter with MC_Normal values: 100 for load and 1 for
        ' the other two. No hour is blank unless a test clears one afterwards.
        For Each pid As Integer In {cOpTime, cLoad, cNOxControls}
            Dim dpa As New DPANumeric(Of TermiteDecimalMC)("test", mQuarter, "test")
            dpa.SetAllValues(New TermiteDecimalMC(If(pid = cLoad, 100D, 1D), MCFunctions.MCEnum.MC_Normal))
            di.Param_WriteValues(pid, dpa)
        Next
        ' The caller owns the returned wrapper and disposes it with Using.
        Return di
    End Function

    ''' <summary>
    ''' Find with True searches nested controls. Single throws if the name is missing or repeated,
    ''' so a renamed grid fails at once.
    ''' </summary>
    Private Function Grid(ByVal name As String) As Xceed.Grid.GridControl
        Return DirectCast(mEditor.Controls.Find(name, True).Single(), Xceed.Grid.GridControl)
    End Function

    <Fact>
    Public Sub AnEditedValueIsSavedToTheHost()
        Using di As DIWrapper = OpenPlant()
            ' If the load fails, the assertion message lists every message the fixture collected,
            ' one per line.
            Assert.True(mEditor.LoadData(di, mQuarter, UnitPlan(), "1", mPlant.Root, New List(Of ILKAnalyzerUsagePeriod), New List(Of IDataImportOverridePeriod)),
                        String.Join(vbLf, mPlant.Messages.Select(Function(m) m.SourceLocation & " " & m.BasicText & " " & m.DetailText)))
            Dim hours As Xceed.Grid.GridControl = Grid("gcHours")
            ' The grid holds one row per hour of the quarter.
            Assert.Equal(CalendarRoutines.GetHoursInQuarter(mQuarter), hours.DataRows.Count)
            ' DataRows(10) is the eleventh hour, 10:00 on the quarter's first day; its column is
            ' named by the item name.
            Dim cell As Xceed.Grid.Cell = hours.DataRows(10).Cells("001234.1.UNIT.LOAD")
            Assert.Equal("100", cell.Value.ToString())
            Assert.False(mEditor.HasUnsavedEdits)

            ' The user types 87.5 into the load of the quarter's 11th hour.
            Assert.True(cell.EnterEdit())
            ' The grid's text box exists only while a cell is in edit mode, so Single finds the
            ' box for this cell.
            Dim editControl As Control = hours.Controls.OfType(Of Xceed.Editors.WinTextBox)().Single()
            editControl.Text = "87.5"
            ' LeaveEdit(True) commits the typed text into the cell. HasUnsavedEdits is then
            ' expected to be True.
            cell.LeaveEdit(True)
            Assert.True(mEditor.HasUnsavedEdits)

            mEditor.SaveAllEdits()
            Assert.False(mEditor.HasUnsavedEdits)
            ' Reads three hours from hour 9, so the edited hour 10 is checked between two
            ' untouched neighbours: 100, 87.5, 100.
            Dim saved As IDPA = di.Param_GetDPA_StringMC(cLoad, mQuarter.AddHours(9), 3, New TimeInterval(1, DateInterval.Hour))
            Assert.Equal({"100", "87.5", "100"}, saved.Values.Cast(Of Object)().Select(Function(v) v.ToString()).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub AnEditWhoseWriteFailsStaysUnsaved()
        Using di As DIWrapper = OpenPlant()
            Assert.True(mEditor.LoadData(di, mQuarter, UnitPlan(), "1", mPlant.Root, New List(Of ILKAnalyzerUsagePeriod), New List(Of IDataImportOverridePeriod)))
            Dim cell As Xceed.Grid.Cell = Grid("gcHours").DataRows(10).Cells("001234.1.UNIT.LOAD")
            Assert.True(cell.EnterEdit())
            Grid("gcHours").Controls.OfType(Of Xceed.Editors.WinTextBox)().Single().Text = "87.5"
            cell.LeaveEdit(True)

            ' The load's values file is held open for reading while the user saves, so the write fails.
            Using IO.File.Open(IO.Path.Combine(mPlant.DataFolder(1), "values", cLoad & ".txt"), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                mEditor.SaveAllEdits()
            End Using
            ' After the failed write, the edit must still be pending, not marked as saved.
            Assert.True(mEditor.HasUnsavedEdits)
            ' With the handle closed, the same pending edit is written on this second save.
            mEditor.SaveAllEdits()
            Assert.False(mEditor.HasUnsavedEdits)
            ' Hour 10 holds the edited value once the retry has written it.
            Assert.Equal("87.5", di.Param_GetDPA_StringMC(cLoad, mQuarter.AddHours(10), 1, New TimeInterval(1, DateInterval.Hour)).GetValue(0).Value)
        End Using
    End Sub

    <Fact>
    Public Sub AQuarterWithoutDailyCalsOpensWithTheIncompleteChecksWarning()
        ' Unit 1 monitors SO2, CO2 and flow (analyzers A01, A03, A04); none has a daily
        ' calibration in the quarter.
        Dim file As String = IO.Path.Combine(mPlant.Root, "cems.xml")
        ' Plan with CEM methods for SO2, CO2 and HI, SO2/CO2/flow spans, a 20 to 200 MW load range
        ' (normal level H), and three systems with one component each.
        IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
            "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
            "<UnitCapacityData><MaximumHourlyHeatInputCapacity>2500</MaximumHourlyHeatInputCapacity><BeginDate>2019-01-01</BeginDate></UnitCapacityData>" &
            String.Concat({"SO2", "CO2", "HI"}.Select(Function(p) "<MonitoringMethodData><ParameterCode>" & p & "</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>")) &
            "<MonitoringFormulaData><FormulaID>F01</FormulaID><ParameterCode>SO2</ParameterCode><FormulaCode>F-1</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
            "<MonitoringFormulaData><FormulaID>F04</FormulaID><FormulaCode>F-11</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
            "<MonitoringFormulaData><FormulaID>F05</FormulaID><ParameterCode>HI</ParameterCode><FormulaCode>F-15</FormulaCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringFormulaData>" &
            "<MonitoringSpanData><ComponentTypeCode>SO2</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPCValue>450</MPCValue><SpanValue>500</SpanValue><FullScaleRange>500</FullScaleRange><SpanUnitsOfMeasureCode>PPM</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
            "<MonitoringSpanData><ComponentTypeCode>CO2</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPCValue>14</MPCValue><SpanValue>20</SpanValue><FullScaleRange>20</FullScaleRange><SpanUnitsOfMeasureCode>PCT</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
            "<MonitoringSpanData><ComponentTypeCode>FLOW</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPFValue>30000000</MPFValue><FlowSpanValue>30000000</FlowSpanValue><FlowFullScaleRange>35000000</FlowFullScaleRange><SpanUnitsOfMeasureCode>SCFH</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
            "<MonitoringLoadData><MaximumLoadValue>200</MaximumLoadValue><MaximumLoadUnitsOfMeasureCode>MW</MaximumLoadUnitsOfMeasureCode><LowerOperationBoundary>20</LowerOperationBoundary><UpperOperationBoundary>200</UpperOperationBoundary><NormalLevelCode>H</NormalLevelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringLoadData>" &
            String.Concat({({"A01", "SO2", "100"}), ({"A03", "CO2", "300"}), ({"A04", "FLOW", "400"})}.Select(Function(c) "<ComponentData><ComponentID>" & c(0) & "</ComponentID><ComponentTypeCode>" & c(1) & "</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
                "<MonitoringSystemData><MonitoringSystemID>" & c(2) & "</MonitoringSystemID><SystemTypeCode>" & c(1) & "</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>NFS</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>" &
                "<MonitoringSystemComponentData><ComponentID>" & c(0) & "</ComponentID><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemComponentData></MonitoringSystemData>")) &
            "</UnitData></MonitoringLocationData></MonitoringPlan>")
        Dim wrapper As New MonPlanWrapper()
        wrapper.ReadFromFile(file)
        ' Pairs of item suffix and data source or constant value. Their order fixes the IDs given
        ' below.
        Dim items = {({"UNIT.TIME", "1-405-2-00-01"}), ({"UNIT.LOAD", "1-406-2-00-01"}), ({"UNIT.FCFACTOR", "1800"}),
                     ({"SO2PPM.VMC", "1-301-2-00-01"}), ({"SO2PPM.CID", "A01"}), ({"SO2PPM.MID", "100"}), ({"SO2PPM.BIAS", "1.000"}), ({"SO2PPM.MDPSTART", "2020-01-01"}),
                     ({"CO2.VMC", "1-303-2-00-01"}), ({"CO2.CID", "A03"}), ({"CO2.MID", "300"}), ({"CO2.MDPSTART", "2020-01-01"}),
                     ({"FLOW.VMC", "1-304-2-00-01"}), ({"FLOW.CID", "A04"}), ({"FLOW.MID", "400"}), ({"FLOW.BIAS", "1.000"}), ({"FLOW.MDPSTART", "2020-01-01"})}
        ' Select's index numbers the rows from ID=1 in the order of the items array.
        mPlant.WriteTable("breezeecmps", items.Select(Function(c, i) Row("ID=" & (i + 1), "ItemName=001234.1." & c(0), "DataSource=" & c(1))).ToArray())
        ' The op-time and load PIDs plus three more; each gets a params row here and a full
        ' quarter of values below.
        Dim pids As Integer() = {cOpTime, cLoad, 130120001, 130320001, 130420001}
        mPlant.WriteTable("params", pids.Select(Function(p) Row("PID=" & p, "DBDataIO=True")).ToArray())

        Using di As DIWrapper = mPlant.OpenDI(), dialogs As New DialogAnswers
            For Each pid As Integer In pids
                Dim dpa As New DPANumeric(Of TermiteDecimalMC)("test", mQuarter, "test")
                ' Op time is 1 for every hour and every other parameter is 10, so the unit runs
                ' the whole quarter.
                dpa.SetAllValues(New TermiteDecimalMC(If(pid = cOpTime, 1D, 10D), MCFunctions.MCEnum.MC_Normal))
                di.Param_WriteValues(pid, dpa)
            Next
            ' Queued before LoadData, because the warning box opens during the load. A leftover
            ' answer or an unanswered box fails the assertions below.
            dialogs.AnswerButton("OK")
            Assert.True(mEditor.LoadData(di, mQuarter, wrapper.RawMP, "1", mPlant.Root, New List(Of ILKAnalyzerUsagePeriod), New List(Of IDataImportOverridePeriod)),
                        String.Join(vbLf, mPlant.Messages.Select(Function(m) m.SourceLocation & " " & m.BasicText & " " & m.DetailText)))
            ' The hours are shown after the warning that some checks could not be completed.
            Assert.Empty(dialogs.Answers)
            Assert.Null(dialogs.Unexpected)
            ' The load records a message with source BDI-0456 and still shows every hour of the
            ' quarter.
            Assert.Contains(mPlant.Messages, Function(m) m.SourceLocation = "BDI-0456")
            Assert.Equal(CalendarRoutines.GetHoursInQuarter(mQuarter), Grid("gcHours").DataRows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub TheHourEditorEndsWithOKAndLeavesTheEditorUsable()
        Using di As DIWrapper = OpenPlant(), dialogs As New DialogAnswers
            Assert.True(mEditor.LoadData(di, mQuarter, UnitPlan(), "1", mPlant.Root, New List(Of ILKAnalyzerUsagePeriod), New List(Of IDataImportOverridePeriod)))
            ' Makes hour 10 the current row that ButtonEdit opens.
            Grid("gcHours").CurrentRow = Grid("gcHours").DataRows(10)
            ' Answers OK to the hour editor dialog that ButtonEdit opens.
            dialogs.AnswerButton("OK")
            DirectCast(mEditor.Controls.Find("HourlyDataToolStrip", True).Single(), ToolStrip).Items("ButtonEdit").PerformClick()
            Assert.Null(dialogs.Unexpected)
            ' After the modal hour editor closes, the form must be enabled again.
            Assert.True(mForm.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AConflictIsListedAndItsHoursCanBeShownAlone()
        Using di As DIWrapper = OpenPlant()
            ' Blanks the NOx control status at hour 20 of the first day; it is the only gap in an
            ' otherwise full quarter.
            di.Param_WriteVMC_Null(cNOxControls, mQuarter.AddHours(20), MCFunctions.MCEnum.MC_Normal)
            Assert.True(mEditor.LoadData(di, mQuarter, UnitPlan(), "1", mPlant.Root, New List(Of ILKAnalyzerUsagePeriod), New List(Of IDataImportOverridePeriod)))
        End Using

        ' Read after the wrapper is disposed, since the grids keep what LoadData put in them.
        Dim conflicts As Xceed.Grid.GridControl = Grid("gcConflicts")
        Dim listed As Xceed.Grid.DataRow = conflicts.DataRows.Single()
        ' The row's cells are category, hour and message text; the hour is 2020/01/01 20:00, the
        ' one blanked above.
        Assert.Equal({"Online warning", "2020/01/01 20:00", "1.UNIT.NOXCONTROLSTATUS is blank. Use 1 when the add-on controls operated properly, or 0 otherwise."}, listed.Cells.Select(Function(c) c.Value.ToString()).ToArray())

        ' Conflict hours with the 4 hours before and after them.
        Dim filter As ToolStripComboBox = DirectCast(DirectCast(mEditor.Controls.Find("HourlyDataToolStrip", True).Single(), ToolStrip).Items("cboSelectedRowFilter"), ToolStripComboBox)
        ' With the one conflict at hour 20, four hours on each side give hours 16 to 24, which is
        ' nine rows.
        filter.SelectedIndex = RowFilters.RowFilterTypeEnum.ConflictsPlus4Hours
        Dim hours As Xceed.Grid.GridControl = Grid("gcHours")
        ' Enumerable.Range(16, 9) yields 16 through 24.
        Assert.Equal(Enumerable.Range(16, 9), hours.DataRows.Where(Function(r) r.Visible).Select(Function(r) r.Index))
        ' Going back to AllHours must make every row visible again.
        filter.SelectedIndex = RowFilters.RowFilterTypeEnum.AllHours
        Assert.True(hours.DataRows.All(Function(r) r.Visible))
    End Sub

End Class
