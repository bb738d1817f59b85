Imports System.IO
Imports System.Threading
Imports Lantarel.Breeze.UI.Editors.QA
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.EmissionsMain
Imports Xceed.Grid
Imports DIWrapper = Lantarel.Common.CedarAxBridge.DIWrapper

''' <summary>
''' The QA editors as the main form shows them, on a shown form (under Xvfb): their background
''' workers report back through the form's message loop, which the tests pump, and a timer answers
''' the dialogs they open. One collection, since the host folder is named by an environment variable.
''' </summary>
<Collection("Host")>
Public Class QAEditorTests
    Implements IDisposable

    ''' <summary>
    ''' Parameter ID that WriteLinearity stores the linearity under; its params row gives it the
    ''' list 75Linearity.
    ''' </summary>
    Private Const cSO2Lin As Integer = 130120001    ' CeDAR unit 1, group 301
    ''' <summary>
    ''' A fresh fixture for each test instance, disposed last in Dispose.
    ''' </summary>
    Private ReadOnly mPlant As New PlantFixture()
    ''' <summary>
    ''' Parsed once per test in the constructor. Tests that rewrite plan.xml parse it again instead
    ''' of using this field.
    ''' </summary>
    Private ReadOnly mPlan As MonitoringPlan
    ''' <summary>
    ''' One form is shared by every control a test shows; Show adds each of them to it.
    ''' </summary>
    Private ReadOnly mForm As New Form With {.Width = 1000, .Height = 700}
    ''' <summary>
    ''' Captured before the constructor replaces the context, and put back in Dispose, so later code
    ''' on this thread does not inherit the Windows Forms context.
    ''' </summary>
    Private ReadOnly mOldContext As SynchronizationContext = SynchronizationContext.Current
    ''' <summary>
    ''' Answers the dialogs the editors open; it is disposed first, before the form closes.
    ''' </summary>
    Private ReadOnly mDialogs As New DialogAnswers

    Public Sub New()
        ' Background workers started on this thread post their results through the current
        ' SynchronizationContext. With the Windows Forms context, those callbacks run when WaitFor
        ' pumps messages.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim wrapper As New MonPlanWrapper()
        wrapper.ReadFromFile(Path.Combine(mPlant.Root, "plan.xml"))
        ' Plan object used by most tests.
        mPlan = wrapper.RawMP
    End Sub

    ''' <summary>
    ''' Teardown runs in reverse of setup: answers stop, the form goes, the old context returns, and
    ''' then the fixture is disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mDialogs.Dispose()
        mForm.Dispose()
        SynchronizationContext.SetSynchronizationContext(mOldContext)
        mPlant.Dispose()
    End Sub

    ''' <summary>
    ''' Docks the control into the shared form and shows it. A second call adds another control
    ''' beside the first.
    ''' </summary>
    Private Sub Show(ByVal editor As Control)
        editor.Dock = DockStyle.Fill
        mForm.Controls.Add(editor)
        mForm.Show()
    End Sub

    Private Shared Function Item(ByVal parent As Control, ByVal name As String) As ToolStripItem
        ' Searches every tool strip under parent. Single fails if no item, or more than one, has
        ' the name.
        Return AllControls(parent).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).Single(Function(i) i.Name = name)
    End Function

    ''' <summary>Runs the message loop until the condition holds (the editors' workers report back through it).</summary>
    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        ' A 60-second deadline turns a worker that never reports back into a TimeoutException
        ' instead of a hung test.
        Dim deadline As Date = Date.Now.AddSeconds(60)
        Do Until condition()
            If Date.Now > deadline Then Throw New TimeoutException()
            ' DoEvents runs posted worker callbacks and dialog-answering timer ticks; the Sleep
            ' keeps the loop from spinning.
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    Private Function OpenDI() As DIWrapper
        ' Each call opens a new wrapper, and callers dispose it with Using.
        Return New DIWrapper("PLANT1", "", "config", "data", "", "", "Breeze")
    End Function

    ''' <summary>
    ''' A linearity of SO2 analyzer A01 on 15 Feb 2020 in the host's data: three injections at each
    ''' of the low (reference 50, measured 53), mid (250/252) and high (400/402) levels.
    ''' </summary>
    Private Sub WriteLinearity()
        ' The params row ties cSO2Lin to the 75Linearity list, and the cgalin row holds the
        ' linearity itself.
        mPlant.WriteTable("params", Row("PID=" & cSO2Lin, "Name=SO2 Lin", "Lists=75Linearity"))
        mPlant.WriteTable("cgalin", LinearityRow(cSO2Lin))
    End Sub

    <Fact>
    Public Sub ALinearityOfTheQuarterIsEditedAndSavedToTheHost()
        ' Must be written before Reload runs, so the reload finds the row.
        WriteLinearity()
        Dim editor As New EditorLinearity
        Show(editor)
        Using di As DIWrapper = OpenDI()
            editor.Setup(di, mPlan, mPlant.Options())
            Dim grid = Find(Of GridControl)(editor, "xgcLinearities")
            ' Reload runs on a worker and disables its button meanwhile. The button being enabled
            ' again means the grid has been filled.
            Item(editor, "tsbReload").PerformClick()
            WaitFor(Function() Item(editor, "tsbReload").Enabled)
            Dim test As Xceed.Grid.DataRow = Assert.Single(grid.DataRows.Cast(Of Xceed.Grid.DataRow)())
            Assert.Equal("A01", test.Cells("CID").Value)
            ' Selecting the row fills LinearityCheckDisplay with that test.
            test.IsSelected = True

            ' The first low-level response was 51, not 53: typed in and saved.
            Dim display As LinearityCheck = Find(Of LinearityCheck)(editor, "LinearityCheckDisplay")
            Dim measured As TextBox = Find(Of TextBox)(display, "txtLowMeasured1")
            ' 53 is the measured value WriteLinearity gave the low injections.
            Assert.Equal(53D, Decimal.Parse(measured.Text))
            measured.Text = "51"
            Item(editor, "tsbSaveEdits").PerformClick()
            ' Save also runs on a worker, and its button being enabled again marks the end.
            WaitFor(Function() Item(editor, "tsbSaveEdits").Enabled)
        End Using
        ' Checked after the Using block, so a dialog raised while saving is also caught.
        Assert.Null(mDialogs.Unexpected)

        ' A fresh wrapper reads what the save wrote, not the editor's state.
        Using di As DIWrapper = OpenDI()
            Dim saved As TestSummaryData = Assert.Single(LinearityData.GetLinearitiesForQuarter(mPlan, di, PlantFixture.Quarter))
            Dim low As LinearitySummaryData = saved.GetLinearityGasSummary_(GasLevelCodeType.CAL_L)
            ' Sorted because injection order is not asserted: one low value became 51, and the
            ' other two stay 53.
            Assert.Equal({51D, 53D, 53D}, low.LinearityInjectionData.Select(Function(i) i.MeasuredValue_.Value).OrderBy(Function(v) v).ToArray())
            ' The mid references stay 250, so editing a low response changed nothing else.
            Assert.Equal({250D, 250D, 250D}, saved.GetLinearityGasSummary_(GasLevelCodeType.CAL_M).LinearityInjectionData.Select(Function(i) i.ReferenceValue_.Value).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ANewRataIsInTheHostDataAfterOneSave()
        Dim editor As New EditorRATA
        Show(editor)
        ' The host's unit parameter (type 25) of CeDAR unit 1, whose ORIS the save looks up.
        File.AppendAllLines(Path.Combine(mPlant.DataFolder(1), "params.txt"), {Row("PID=100020001", "Type=25", "Name=Unit 1")})
        ' The lambda rereads qatests.txt on each call, so each save's result is seen; only rows
        ' containing TestType=ECMPSRATA count.
        Dim stored As Func(Of String()) = Function() File.ReadAllLines(Path.Combine(mPlant.DataFolder(1), "qatests.txt")).Where(Function(r) r.Contains("TestType=ECMPSRATA")).ToArray()
        Using di As DIWrapper = OpenDI()
            editor.SetUp(di, mPlan, mPlant.Options())
            ' Select System: the flow system, then a second load level.
            mDialogs.Answers.Enqueue(Sub(d)
                                         Dim systems As ComboBox = AllControls(d).OfType(Of ComboBox)().Single()
                                         systems.SelectedIndex = systems.Items.Cast(Of Object)().ToList().FindIndex(Function(i) i.ToString() = "400 (FLOW)")
                                         Click(d, "OK")
                                     End Sub)
            Item(editor, "tsbCreate").PerformClick()
            ' Adds a second load level to the new test before the saves.
            Item(editor, "tsbAddNode").PerformClick()
            ' Each of the two saves must leave exactly one stored row naming FLOW, so the second
            ' save updates the row rather than adding one.
            For save As Integer = 1 To 2
                Item(editor, "tsbSave").PerformClick()
                WaitFor(Function() Item(editor, "tsbSave").Enabled)
                ' The first save stores the test; the second updates it.
                Assert.Contains("Parameter=FLOW", Assert.Single(stored()))
            Next
        End Using
        Assert.Null(mDialogs.Unexpected)
    End Sub

    <Fact>
    Public Sub AWindowHoldingTheHiddenFuelFlowToLoadEditorCloses()
        ' As the main window holds it: added, hidden, never set up.
        Dim editor As New EditorFFTLBase
        Show(editor)
        ' The control is hidden and never set up; closing the form must raise no dialog.
        editor.Visible = False
        mForm.Close()
        Assert.Null(mDialogs.Unexpected)
        ' IsDisposed proves the close went through and was not cancelled.
        Assert.True(mForm.IsDisposed)
    End Sub

    ''' <summary>
    ''' The emissions file of the first quarter of 2020 for unit 1 (load bounds 20 to 200 MW, normal
    ''' level high): 2 operating hours at 50 MW (low), 5 at 100 (mid), 3 at 190 (high) and 1 at 250,
    ''' above the upper bound.
    ''' </summary>
    Private Function WriteLoadHistory() As String
        ' History goes under unit\official, and the evaluator's output goes under unit\edr.
        Dim folder As String = Path.Combine(mPlant.Root, "unit", "official")
        Directory.CreateDirectory(folder)
        ' First quarter of 2020, schema V18.
        Dim data As New Emissions With {.ORISCode = "1234", .Year = "2020", .Quarter = Lantarel.Breeze.XmlEmissions.QuarterType.Quarter1, .Version_ = Emissions.EmissionsSchemaVersionType_.V18}
        ' The OPTIME total of 11 matches the 11 hourly records added below.
        data.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = "1", .ParameterCode = SummaryValueParameterCodeType.OPTIME,
                                  .CurrentReportingPeriodTotal_ = 11D, .YearToDateTotal_ = 11D})
        ' Within bounds 20 to 200 there are 10 hours: 2 low, 5 mid and 3 high, giving 20%, 50% and
        ' 30%. The hour at 250 lies above the upper bound and is reported apart.
        Dim loads As Decimal() = {50D, 50D, 100D, 100D, 100D, 100D, 100D, 190D, 190D, 190D, 250D}
        For h As Integer = 0 To loads.Length - 1
            ' Hours run from midnight on 2 March 2020, one per load value, each with op time 1.
            data.HourlyOperatingData.Add(New HourlyOperatingData With {.UnitStackPipeID_ = "1", .DateHour_ = New Date(2020, 3, 2).AddHours(h),
                                         .OperatingTime_ = 1D, .HourLoad_ = loads(h)})
        Next
        ' WriteToFile returns False on failure, so a write problem stops the test here.
        Assert.True(New EmissionsWrapper(data).WriteToFile(Path.Combine(folder, "2020Q1.xml")))
        Return folder
    End Function

    Private Function RunLoadEvaluation() As EvaluatorLoad
        Dim evaluator As New EvaluatorLoad
        Show(evaluator)
        ' The evaluation date is 1 April 2020, the day after the history quarter.
        evaluator.Setup(mPlan, "1", New Date(2020, 4, 1), WriteLoadHistory(), Path.Combine(mPlant.Root, "unit", "edr"))
        Item(evaluator, "tsbLoad").PerformClick()
        ' Load runs on a worker, and tsbLoad is enabled again when it has finished.
        WaitFor(Function() Item(evaluator, "tsbLoad").Enabled)
        ' The evaluation must yield exactly one row, for location "1".
        Assert.Equal("1", Assert.Single(Find(Of GridControl)(evaluator, "xcgLoadEvaluations").DataRows.Cast(Of Xceed.Grid.DataRow)()).Cells("USPID").Value)
        Return evaluator
    End Function

    <Fact>
    Public Sub TheLoadEvaluationOfThePastQuartersIsSavedAsAPdf()
        Dim evaluator As EvaluatorLoad = RunLoadEvaluation()
        Dim pdfFile As String = Path.Combine(mPlant.Root, "unit", "load.pdf")
        ' Answers are queued in the order the dialogs open: first the save-file dialog gets
        ' pdfFile, then No to viewing the file.
        mDialogs.AnswerFileDialog(pdfFile, "Save")
        mDialogs.AnswerButton("No")    ' View load evaluation file?
        Item(evaluator, "tsbSaveEval").PerformClick()
        ' Finished when both answers have been used and the button is enabled again.
        WaitFor(Function() mDialogs.Answers.Count = 0 AndAlso Item(evaluator, "tsbSaveEval").Enabled)
        Assert.Null(mDialogs.Unexpected)

        ' "-layout" keeps columns, and "-" sends the text to standard output. The output is read
        ' to the end before WaitForExit, so a full pipe cannot block the child process.
        Dim psi As New ProcessStartInfo("pdftotext", "-layout """ & pdfFile & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim text As String
        Using p As Process = Process.Start(psi)
            text = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
        Assert.Contains("ORIS: 1234 - Location ID: 1", text)
        ' These are the 2, 5 and 3 in-range hours out of 10.
        Assert.Contains("20.0% Low", text)
        Assert.Contains("50.0% Mid", text)
        Assert.Contains("30.0% High", text)
        ' The single hour at 250 is counted outside the percentages.
        Assert.Contains("1 hours above upper bound, maximum value 250", text)
    End Sub

    <Fact>
    Public Sub AChangedNormalLoadLevelIsSavedIntoACandidatePlan()
        Dim evaluator As EvaluatorLoad = RunLoadEvaluation()
        ' Mid loads were the most frequent: the plan's normal level (high) is to change.
        Dim saveMP As ToolStripItem = Item(evaluator, "tsbSaveMP")
        ' The button is visible only because the most frequent level (mid) differs from the plan's
        ' normal level (high).
        Assert.True(saveMP.Visible)
        mDialogs.AnswerButton("No")    ' View load evaluations' file?
        saveMP.PerformClick()
        ' Finished when the view-file answer has been used and the button is enabled again.
        WaitFor(Function() mDialogs.Answers.Count = 0 AndAlso saveMP.Enabled)
        Assert.Null(mDialogs.Unexpected)

        Dim saved As New MonPlanWrapper()
        ' The generated file name has a variable ending, matched by the wildcard; Single requires
        ' exactly one such file.
        Assert.True(saved.ReadFromFile(Assert.Single(Directory.GetFiles(Path.Combine(mPlant.Root, "unit", "edr"), "2020Q2_1234_1 MP Load Eval gen*.xml"))))
        Dim loads = saved.RawMP.FindUnitStackPipe_("1").MonitoringLoadData
        ' The old record (H) ends on 2020-03-31, and a new record with level M takes analysis date
        ' 2020-04-01.
        Assert.Equal(2, loads.Count)
        Assert.Equal(LevelCodeType.H, loads(0).NormalLevelCode)
        Assert.Equal("2020-03-31", loads(0).EndDate)
        Assert.Equal(LevelCodeType.M, loads(1).NormalLevelCode)
        Assert.Equal("2020-04-01", loads(1).LoadAnalysisDate)
    End Sub

    ''' <summary>Creates a RATA of flow system 400 and calculates its single-load claim's usage of the given dates.</summary>
    Private Function CalcOpLevelUsage(ByVal beginDate As String, ByVal endDate As String) As TestQualificationData
        Dim editor As New EditorRATA
        Show(editor)
        Using di As DIWrapper = OpenDI()
            editor.SetUp(di, mPlan, mPlant.Options())
            mDialogs.Answers.Enqueue(Sub(d)
                                         Dim systems As ComboBox = AllControls(d).OfType(Of ComboBox)().Single()
                                         ' Takes the last entry of the Select System list.
                                         systems.SelectedIndex = systems.Items.Count - 1
                                         Click(d, "OK")
                                     End Sub)
            Item(editor, "tsbCreate").PerformClick()
            Item(editor, "tsbAddTestQual").PerformClick()
            ' The Qualification button is found by its text, since no name is used here.
            AllControls(editor).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).Single(Function(i) i.Text = "Qualification").PerformClick()
            Find(Of TextBox)(editor, "txtBeginHistoryDate").Text = beginDate
            Find(Of TextBox)(editor, "txtEndHistoryDate").Text = endDate
            ' Computes the load percentages from the history between the two dates typed above;
            ' this runs on a worker.
            Item(editor, "tsbCalcLoadPercentages").PerformClick()
            WaitFor(Function() Item(editor, "tsbCalcLoadPercentages").Enabled)
        End Using
        Assert.Null(mDialogs.Unexpected)
        ' The editor must hold exactly one test with exactly one qualification record.
        Return Assert.Single(Assert.Single(editor.QATests).TestQualificationData)
    End Function

    <Fact>
    Public Sub CalcOpLevelUsageCountsTheUnitsLoadsOfTheChosenDates()
        ' A single-load claim covering 1 and 2 January.
        Dim qual As TestQualificationData = CalcOpLevelUsage("2020-01-01", "2020-01-02")

        ' The unit ran those 48 hours at 100 MW (mid) and 150 MW (high) in turn, between
        ' boundaries of 20 and 200.
        Assert.Equal({50D, 50D, 0D}, {qual.HighLoadPercentage_.Value, qual.MidLoadPercentage_.Value, qual.LowLoadPercentage_.Value})
    End Sub

    <Fact>
    Public Sub CalcOpLevelUsageLeavesOutTheHoursBeforeTheBeginDate()
        ' 1 January at 100 MW (mid), 2 and 3 January at 150 MW (high); the claim starts on 2 January.
        mPlant.WriteValues(PlantFixture.PidLoad, PlantFixture.OpHours, Function(h) If(h < 24, 100D, 150D), Function(h) 0)
        ' The claim covers 2 and 3 January, so only the 150 MW hours count, which gives 100% high.
        Dim qual As TestQualificationData = CalcOpLevelUsage("2020-01-02", "2020-01-03")

        Assert.Equal({100D, 0D, 0D}, {qual.HighLoadPercentage_.Value, qual.MidLoadPercentage_.Value, qual.LowLoadPercentage_.Value})
    End Sub

    <Fact>
    Public Sub MethodD2HDefaultsTheWallEffectsFactorOfABrickStackTo0_99()
        ' Unit 1's stack is of brick and mortar; a RATA of flow system 400 by method 2F, whose load
        ' summary is then set to D2H.
        mPlan.FindUnit_("1").MonitoringLocationAttribData = New List(Of MonitoringLocationAttribData) From {
            New MonitoringLocationAttribData With {.MaterialCode = MaterialCodeType.BRICK, .BeginDate = New Date(2019, 1, 1)}}
        ' The summary starts at method 2F, level H.
        Dim summary As New RATASummaryData With {.OperatingLevelCode = OperatingLevelCodeType.H, .ReferenceMethodCode = RefMethodCodeType.Item2F}
        Dim test As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.RATA, .MonitoringSystemID = "400", .TestNumber = "R-1"}
        test.Items.Add(New RATAData())
        DirectCast(test.Items(0), RATAData).RATASummaryData.Add(summary)
        Dim control As New RATA
        Show(control)
        control.Setup(test, mPlan)
        ' The tool strip item for this summary is found by its Tag, which holds the summary object
        ' itself.
        AllControls(control).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).Single(Function(i) i.Tag Is summary).PerformClick()
        Find(Of ComboBox)(control, "cmbLoadRefMethod").Text = "D2H"
        ' ValidateChildren pushes the combo text "D2H" into the summary.
        control.ValidateChildren()

        Assert.Equal(RefMethodCodeType.D2H, summary.ReferenceMethodCode)
        ' The default is stored as a string with four decimals.
        Assert.Equal("0.9900", summary.DefaultWAF)
    End Sub

    <Fact>
    Public Sub AFuelFlowToLoadCheckWithoutABaselineIsNotCreated()
        ' The plant's plan with a pipeline gas system; the official data folder holds no baseline.
        Dim planFile As String = Path.Combine(mPlant.Root, "plan.xml")
        ' Inserted just before </UnitData>, so system 500 joins the unit; each test has its own
        ' fixture, so the rewrite stays local.
        File.WriteAllText(planFile, File.ReadAllText(planFile).Replace("</UnitData>",
            "<MonitoringSystemData><MonitoringSystemID>500</MonitoringSystemID><SystemTypeCode>GAS</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>PNG</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemData></UnitData>"))
        Dim wrapper As New MonPlanWrapper()
        Assert.True(wrapper.ReadFromFile(planFile))
        Dim editor As New EditorFFTLCheck
        Show(editor)
        ' Nothing is passed as the baseline list, and the official folder holds none either.
        editor.Setup(wrapper.RawMP, mPlant.Options(), Nothing)
        Dim told As String = Nothing
        mDialogs.Answers.Enqueue(Sub(d)
                                     ' The box's text is read from its private msgbox_text field
                                     ' before it is dismissed.
                                     told = CStr(d.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(d))
                                     Click(d, "OK")
                                 End Sub)
        Item(editor, "tsbCreate").PerformClick()
        ' Create runs on a worker, and tsbCreate is enabled again when it ends.
        WaitFor(Function() Item(editor, "tsbCreate").Enabled)

        Assert.Null(mDialogs.Unexpected)
        Assert.Equal("No baseline data found in official data folder.", told)
        ' No check was created.
        Assert.Empty(editor.QATests)
    End Sub

    <Fact>
    Public Sub ARataCanBeCreatedForTheNOxSystem()
        Dim editor As New EditorRATA
        Show(editor)
        Using di As DIWrapper = OpenDI()
            editor.SetUp(di, mPlan, mPlant.Options())
            ' Select System: the NOx system 200.
            mDialogs.Answers.Enqueue(Sub(d)
                                         Dim systems As ComboBox = AllControls(d).OfType(Of ComboBox)().Single()
                                         systems.SelectedIndex = systems.Items.Cast(Of Object)().ToList().FindIndex(Function(i) i.ToString() = "200 (NOX)")
                                         Click(d, "OK")
                                     End Sub)
            Item(editor, "tsbCreate").PerformClick()
        End Using
        Assert.Null(mDialogs.Unexpected)
        Assert.Equal("200", Assert.Single(editor.QATests).MonitoringSystemID)
    End Sub

    ''' <summary>The plan with gas system 500 on meter G01 and the given further systems, its load units replaced.</summary>
    Private Function GasPlan(ByVal loadUnits As String, ByVal moreSystems As String) As MonitoringPlan
        ' EditPlan replaces text in plan.xml; here it swaps the load units.
        mPlant.EditPlan("<MaximumLoadUnitsOfMeasureCode>MW<", "<MaximumLoadUnitsOfMeasureCode>" & loadUnits & "<")
        ' Adds gas system 500 on meter G01, plus any extra systems, inside the unit.
        mPlant.EditPlan("</UnitData>", GasSystem("500", "G01") & moreSystems & "</UnitData>")
        Dim wrapper As New MonPlanWrapper()
        Assert.True(wrapper.ReadFromFile(Path.Combine(mPlant.Root, "plan.xml")))
        Return wrapper.RawMP
    End Function

    Private Shared Function GasSystem(ByVal mid As String, ByVal cid As String) As String
        Return "<MonitoringSystemData><MonitoringSystemID>" & mid & "</MonitoringSystemID><SystemTypeCode>GAS</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>PNG</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>" &
            "<MonitoringSystemComponentData><ComponentID>" & cid & "</ComponentID><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemComponentData></MonitoringSystemData>"
    End Function

    <Fact>
    Public Sub ACheckDroppedForWantOfAnErrorLimitStaysDroppedWhenAnExclusionIsToggledAgain()
        ' A steam load (mmBtu/hr) has no error limit. The quarter's first 200 hours burn gas at
        ' the low load of 50, so the check made with the exclusions uses no hour and needs none.
        Dim options As InputOptions = mPlant.Options()
        ' The official folder must exist, though it stays empty.
        Directory.CreateDirectory(options.BreezeOfficialDataFolder)
        ' The baseline ends one hour before the quarter starts, with a ratio of 30.
        Dim baseline As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.FuelFlowmeterBaseline, .MonitoringSystemID = "500",
                                                  .TestNumber = "500-FFB", .EndDateHour_ = PlantFixture.Quarter.AddHours(-1)}
        baseline.Items.Add(New FuelFlowToLoadBaselineData With {.BaselineFuelFlowToLoadRatio_ = 30D})
        Dim editor As New EditorFFTLCheck
        Show(editor)
        editor.Setup(GasPlan("MMBTUHR", ""), options, New List(Of TestSummaryData) From {baseline})
        Dim report As New DPADictionary
        ' Five reported parameters, each nonzero only in the first 200 hours: load 50, gas time 1,
        ' flow 1500, flow-rate code 0 and HI rate 153.
        For Each p In {(ReportedHourlyDataParameterEnum.Unit_Load, CStr(Nothing), 50D), (ReportedHourlyDataParameterEnum.Gas_Time, "PNG", 1D),
                       (ReportedHourlyDataParameterEnum.Gas_FlowRate, "PNG", 1500D), (ReportedHourlyDataParameterEnum.Gas_FlowRateCode, "PNG", 0D),
                       (ReportedHourlyDataParameterEnum.Gas_HIRate, "PNG", 153D)}
            Dim key As String = ReportedHourlyData.AssembleKey(1234, "1", p.Item1, p.Item2)
            Dim dpa As New DPANumeric(Of TermiteDecimal)(key, PlantFixture.Quarter, PlantFixture.QuarterHours, TimeInterval.OneHour, key)
            ' The whole quarter is set to 0 first; then the span from the quarter start to hour
            ' 199 gets the parameter's value.
            dpa.SetAllValues(New TermiteDecimal(0D), True)
            dpa.SetValues(PlantFixture.Quarter, PlantFixture.Quarter.AddHours(199), New TermiteDecimal(p.Item3), True)
            report.Add(key, dpa)
        Next
        ' The report data an earlier create would have left.
        GetType(EditorFFTLCheck).GetField("mdpaReportData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(editor, report)
        Item(editor, "tsbCreate").PerformClick()
        WaitFor(Function() Item(editor, "tsbCreate").Enabled)
        ' Create makes exactly one check.
        Assert.Single(editor.QATests)

        ' Counting the low-load hours finds no limit for them: the check is dropped.
        Item(editor, "tsbLowLoad").PerformClick()
        ' Counting the low-load hours drops the check.
        Assert.Empty(editor.QATests)
        ' Excluding them again recounts no check.
        Item(editor, "tsbLowLoad").PerformClick()
        ' Toggling again must not bring the dropped check back.
        Assert.Empty(editor.QATests)
    End Sub

    <Fact>
    Public Sub ThePEITestOfAnotherSystemsMeterIsNotTakenForTheBaseline()
        ' Meter G02 of gas system 501 had its PEI test after G01's, both within 30 days of the
        ' accuracy test on 5 Dec 2019.
        Dim plan As MonitoringPlan = GasPlan("MW", GasSystem("501", "G02"))
        Dim options As InputOptions = mPlant.Options()
        Directory.CreateDirectory(options.BreezeOfficialDataFolder)
        Dim qa As New QualityAssuranceAndCert With {.ORISCode = "1234", .Version_ = QualityAssuranceAndCert.QASchemaVersionType_.V13}
        ' PEI tests of G01 on 1 December and G02 on 10 December 2019, each from 08:00 to 10:00.
        For Each t In {("G01", 1), ("G02", 10)}
            qa.TestSummaryData.Add(New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.PEI, .ComponentID = t.Item1, .TestNumber = "PEI-" & t.Item1,
                                                            .BeginDateTime_ = New Date(2019, 12, t.Item2, 8, 0, 0), .EndDateTime_ = New Date(2019, 12, t.Item2, 10, 0, 0)})
        Next
        ' Written into the official folder so HistoryFolder.ParseFiles picks it up.
        Assert.True(New QACertWrapper(qa).WriteToFile(Path.Combine(options.BreezeOfficialDataFolder, "pei.xml")))
        Dim folder As New Lantarel.Breeze.OfficialData.HistoryFolder(options.BreezeOfficialDataFolder)
        Assert.True(folder.ParseFiles())

        Using editor As New EditorFFTLBase
            ' Calls the private FindHistoryMeterPEITest by reflection for system 500, with an
            ' accuracy test date of 5 December 2019 and the parsed folder.
            Dim pei As TestSummaryData = DirectCast(GetType(EditorFFTLBase).GetMethod("FindHistoryMeterPEITest", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(
                editor, {plan, plan.FindUnitStackPipe_("1"), "500", options, New Date?(New Date(2019, 12, 5)), folder}), TestSummaryData)
            ' G01's test is chosen even though G02's is later, because G02 belongs to system 501.
            Assert.Equal("PEI-G01", pei.TestNumber)
        End Using
    End Sub

End Class
