Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Lantarel.Breeze.UI.Editors.QA
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.EmissionsMain

''' <summary>
''' The fuel flow-to-load editors on the plant's plan with pipeline gas system 500 (fuel
''' flowmeter G01), on a shown form whose message loop the tests pump.
''' </summary>
<Collection("Host")>
Public Class FuelFlowToLoadFaultTests
    Implements IDisposable

    Private ReadOnly mPlant As New PlantFixture()
    Private ReadOnly mForm As New Form With {.Width = 1000, .Height = 700}
    Private ReadOnly mOldContext As SynchronizationContext = SynchronizationContext.Current
    Private ReadOnly mDialogs As New DialogAnswers

    Public Sub New()
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mDialogs.Dispose()
        mForm.Dispose()
        SynchronizationContext.SetSynchronizationContext(mOldContext)
        mPlant.Dispose()
    End Sub

    ''' <summary>The plan with gas system 500 on meter G01 and the given further systems, its load units replaced.</summary>
    Private Function GasPlan(ByVal loadUnits As String, ByVal moreSystems As String) As MonitoringPlan
        mPlant.EditPlan("<MaximumLoadUnitsOfMeasureCode>MW<", "<MaximumLoadUnitsOfMeasureCode>" & loadUnits & "<")
        mPlant.EditPlan("</UnitData>", GasSystem("500", "G01") & moreSystems & "</UnitData>")
        Dim wrapper As New MonPlanWrapper()
        Assert.True(wrapper.ReadFromFile(Path.Combine(mPlant.Root, "plan.xml")))
        Return wrapper.RawMP
    End Function

    Private Shared Function GasSystem(ByVal mid As String, ByVal cid As String) As String
        Return "<MonitoringSystemData><MonitoringSystemID>" & mid & "</MonitoringSystemID><SystemTypeCode>GAS</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>PNG</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>" &
            "<MonitoringSystemComponentData><ComponentID>" & cid & "</ComponentID><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemComponentData></MonitoringSystemData>"
    End Function

    Private Shared Function Item(ByVal parent As Control, ByVal name As String) As ToolStripItem
        Return AllControls(parent).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).Single(Function(i) i.Name = name)
    End Function

    <Fact>
    Public Sub ACheckDroppedForWantOfAnErrorLimitStaysDroppedWhenAnExclusionIsToggledAgain()
        ' A steam load (mmBtu/hr) has no error limit. The quarter's first 200 hours burn gas at
        ' the low load of 50, so the check made with the exclusions uses no hour and needs none.
        Dim options As InputOptions = mPlant.Options()
        Directory.CreateDirectory(options.BreezeOfficialDataFolder)
        Dim baseline As New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.FuelFlowmeterBaseline, .MonitoringSystemID = "500",
                                                  .TestNumber = "500-FFB", .EndDateHour_ = PlantFixture.Quarter.AddHours(-1)}
        baseline.Items.Add(New FuelFlowToLoadBaselineData With {.BaselineFuelFlowToLoadRatio_ = 30D})
        Dim editor As New EditorFFTLCheck
        editor.Dock = DockStyle.Fill
        mForm.Controls.Add(editor)
        mForm.Show()
        editor.Setup(GasPlan("MMBTUHR", ""), options, New List(Of TestSummaryData) From {baseline})
        Dim report As New DPADictionary
        For Each p In {(ReportedHourlyDataParameterEnum.Unit_Load, CStr(Nothing), 50D), (ReportedHourlyDataParameterEnum.Gas_Time, "PNG", 1D),
                       (ReportedHourlyDataParameterEnum.Gas_FlowRate, "PNG", 1500D), (ReportedHourlyDataParameterEnum.Gas_FlowRateCode, "PNG", 0D),
                       (ReportedHourlyDataParameterEnum.Gas_HIRate, "PNG", 153D)}
            Dim key As String = ReportedHourlyData.AssembleKey(1234, "1", p.Item1, p.Item2)
            Dim dpa As New DPANumeric(Of TermiteDecimal)(key, PlantFixture.Quarter, PlantFixture.QuarterHours, TimeInterval.OneHour, key)
            dpa.SetAllValues(New TermiteDecimal(0D), True)
            dpa.SetValues(PlantFixture.Quarter, PlantFixture.Quarter.AddHours(199), New TermiteDecimal(p.Item3), True)
            report.Add(key, dpa)
        Next
        ' The report data an earlier create would have left.
        GetType(EditorFFTLCheck).GetField("mdpaReportData", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(editor, report)
        Item(editor, "tsbCreate").PerformClick()
        Dim deadline As Date = Date.Now.AddSeconds(60)
        Do Until Item(editor, "tsbCreate").Enabled OrElse Date.Now > deadline
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Assert.Single(editor.QATests)

        ' Counting the low-load hours finds no limit for them: the check is dropped.
        Item(editor, "tsbLowLoad").PerformClick()
        Assert.Empty(editor.QATests)
        ' Excluding them again recounts no check.
        Item(editor, "tsbLowLoad").PerformClick()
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
        For Each t In {("G01", 1), ("G02", 10)}
            qa.TestSummaryData.Add(New TestSummaryData With {.USPID = "1", .TestTypeCode = TestTypeCodeType.PEI, .ComponentID = t.Item1, .TestNumber = "PEI-" & t.Item1,
                                                            .BeginDateTime_ = New Date(2019, 12, t.Item2, 8, 0, 0), .EndDateTime_ = New Date(2019, 12, t.Item2, 10, 0, 0)})
        Next
        Assert.True(New QACertWrapper(qa).WriteToFile(Path.Combine(options.BreezeOfficialDataFolder, "pei.xml")))
        Dim folder As New Lantarel.Breeze.OfficialData.HistoryFolder(options.BreezeOfficialDataFolder)
        Assert.True(folder.ParseFiles())

        Using editor As New EditorFFTLBase
            Dim pei As TestSummaryData = DirectCast(GetType(EditorFFTLBase).GetMethod("FindHistoryMeterPEITest", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(
                editor, {plan, plan.FindUnitStackPipe_("1"), "500", options, New Date?(New Date(2019, 12, 5)), folder}), TestSummaryData)
            Assert.Equal("PEI-G01", pei.TestNumber)
        End Using
    End Sub

End Class
