Imports System.IO
Imports System.Reflection
Imports Lantarel.BreezeGHG.UI
Imports Lantarel.BreezeGHG.XmlEggrt
Imports Lantarel.Breeze.XmlEmissions

''' <summary>
''' Drives the main window as a user does: task panel actions, with the modal dialogs they open
''' (message boxes, file dialogs, Add Unit) answered in turn by a timer.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' Created before the form, so its timer is already running when the first task panel action
    ''' opens a modal dialog; the timer ticks only while this thread pumps messages, which a modal
    ''' dialog's loop does.
    ''' </summary>
    Private ReadOnly mDialogs As New DialogAnswers
    Private ReadOnly mForm As New MainForm
    ''' <summary>
    ''' Depends on the current date; the import and quarter files below are built relative to it.
    ''' </summary>
    Private ReadOnly mLastYear As Integer = DateTime.Now.Year - 1

    Public Sub New()
        ' Shown so that Visible checks on editors and the dialogs' owner form behave as for a
        ' user.
        mForm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the answering timer before the form goes away, so no later tick looks for dialogs.
        mDialogs.Dispose()
        mForm.Dispose()
    End Sub

    Private Sub TaskPanelClick(ByVal action As MainTaskPanel.MainTaskPanelAction)
        ' Calls the form's private click handler through reflection with the action, its name and
        ' Nothing; the call blocks while any modal dialog it opens is up, and an exception inside
        ' it arrives wrapped in TargetInvocationException.
        GetType(MainForm).GetMethod("ProcessMainTaskPanelClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(mForm, New Object() {action, action.ToString(), Nothing})
    End Sub

    ''' <summary>Add Unit with the given unit type button, for ORIS 3, unit/stack/pipe 1.</summary>
    Private Sub AddPart75Unit(ByVal unitTypeButton As String)
        ' Queued before the click, because the click blocks until the Add Unit dialog closes; the
        ' dialog's controls are found by name.
        mDialogs.Answers.Enqueue(Sub(d)
                                     Find(Of RadioButton)(d, unitTypeButton).Checked = True
                                     Find(Of TextBox)(d, "Part75OrisTextbox").Text = "3"
                                     Find(Of TextBox)(d, "Part75UspIDTextbox").Text = "1"
                                     Click(d, "OK")
                                 End Sub)
        ' Consumes exactly this one queued answer if Add Unit opens no further dialog.
        TaskPanelClick(MainTaskPanel.MainTaskPanelAction.AddUnit)
    End Sub

    <Fact>
    Public Sub ImportAddSubpartDUnitCalculateAndSave()
        Dim inFile = Path.GetTempFileName()
        Dim outFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        ' A basic report whose year is set two years before mLastYear, so the import asks whether
        ' to change the year.
        Dim w = GHGWrapper.GetNewGhgWrapperWithBasicFieldsCompleted()
        w.GHG.FacilitySiteInformation(0).FacilitySiteDetails.FacilitySite.FacilitySiteName = "River Plant"
        w.ChangeReportYear(mLastYear - 2)
        Assert.True(w.WriteToFile(inFile))

        ' Import: discard changes? Yes; the file; change the report year? Yes.
        mDialogs.AnswerButton("Yes")
        ' Answers are taken strictly in queue order, so they must match the order in which the
        ' import opens its dialogs.
        mDialogs.AnswerFileDialog(inFile, "Open")
        mDialogs.AnswerButton("Yes")
        TaskPanelClick(MainTaskPanel.MainTaskPanelAction.ImportGHGXmlFile)
        ' The facility editor shows only after a completed import.
        Assert.True(Find(Of Control)(mForm, "SubpartAFacilityInfo1").Visible)

        AddPart75Unit("radPart75CO2TonsG4")
        Dim editor = Find(Of SubpartD)(mForm, "SubpartDInfo")
        Assert.True(editor.Visible)
        ' The unit ID typed into Add Unit reaches the Subpart D editor.
        Assert.Equal("1", Find(Of TextBox)(editor, "UspIDTextbox").Text)

        ' One natural gas fuel: 50,000 mmBtu and 1102.3 short tons CO2; the fuel type fills in
        ' the default CH4 and N2O factors.
        Dim fuelType = Find(Of ComboBox)(editor, "FuelTypeCombobox")
        ' Chooses the list item by its underlying fuel value rather than by display text.
        fuelType.SelectedItem = fuelType.Items.Cast(Of SubpartDFuelDetails.SimpleComboboxItem)().Single(Function(i) i.Value = SPCFuelList.NaturalGasWeightedUSAverage)
        ' Selecting the fuel fills the default CH4 factor 0.001 before any calculation.
        Assert.Equal("0.001", Find(Of TextBox)(editor, "CH4EmissionFactorTextbox").Text)
        Find(Of TextBox)(editor, "Part75AnnualHeatInputTextbox").Text = "50000"
        Find(Of TextBox)(editor, "Part75AnnualCO2Textbox").Text = "1102.3"
        Find(Of Button)(editor, "CalculateButton").PerformClick()
        ' 1102.3 short tons of CO2 come out as 1000 metric tons.
        Assert.Equal("1000", Find(Of TextBox)(editor, "TotalAnnualCO2MetricTonsTextbox").Text)

        TaskPanelClick(MainTaskPanel.MainTaskPanelAction.EmissionRollup)
        Dim rollup = Find(Of EmissionsRollup)(mForm, "EmissionsRollup1")
        Assert.True(rollup.Visible)
        ' The rollup's second column holds the row label and the third the total, 1002.7 as traced
        ' at the end of this test.
        Assert.Contains(AllControls(rollup).OfType(Of ListView)().Single().Items.Cast(Of ListViewItem)(),
                        Function(i) i.SubItems(1).Text.StartsWith("Total non-biogenic") AndAlso i.SubItems(2).Text = "1002.7")

        mDialogs.AnswerFileDialog(outFile, "Save")
        TaskPanelClick(MainTaskPanel.MainTaskPanelAction.SaveGHGXmlToFile)
        ' Nothing means no dialog appeared without a queued answer.
        Assert.Null(mDialogs.Unexpected)
        ' Zero means every queued answer was used, so no expected dialog was skipped.
        Assert.Equal(0, mDialogs.Answers.Count)

        Dim r As New GHGWrapper
        Assert.True(r.ReadFromFile(outFile))
        Dim site = r.GHG.FacilitySiteInformation(0)
        Assert.Equal("River Plant", site.FacilitySiteDetails.FacilitySite.FacilitySiteName)
        ' The imported year was mLastYear - 2; answering Yes moved the report to mLastYear.
        Assert.Equal(New Date(mLastYear, 1, 1), site.StartDate)
        Dim unit = r.FindSubpartDUnit("1")
        Assert.Equal("ORIS 3, 1", unit.UnitIdentification.UnitDescription)
        ' The ORIS code 3 becomes a six-digit plant code with leading zeros.
        Assert.Equal("000003", unit.PlantCode)
        Assert.Equal(Part75MethodologyList.AppendixGEquationG4, unit.Part75Methodology.Value)
        Assert.Equal(1000D, unit.AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue_)
        Dim fuel = unit.ElectricityFuelDetails.Single()
        Assert.Equal(SPCFuelList.NaturalGasWeightedUSAverage, fuel.FuelType.Value)
        Assert.Equal(1.2D, fuel.CH4EmissionsCO2Equivalent.CalculatedValue_)  ' 0.05 t x 25 = 1.25, half to even
        Assert.Equal(1.5D, fuel.N2OEmissionsCO2Equivalent.CalculatedValue_)  ' 0.005 t x 298 = 1.49
        Assert.Equal(1002.7D, site.FacilitySiteDetails.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_)  ' 1000 + 1.25 + 1.49
        ' Reached only when every assert passes; a failing test leaves both temp files.
        File.Delete(inFile)
        File.Delete(outFile)
    End Sub

    <Fact>
    Public Sub Type6UnitImportsPart75FuelAndSummaryValues()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
        ' A fourth quarter file for ORIS 3, unit 1: one hour burning oil at 100 mmBtu, and the
        ' year's heat input and biogenic CO2 summaries.
        Dim q4 As New Emissions With {.ORISCode = "3", .Year = mLastYear.ToString(), .Quarter = QuarterType.Quarter4}
        ' One operating hour, 05:00 on October 1 of mLastYear, matching the quarter-4 file.
        Dim hour As New HourlyOperatingData With {.UnitStackPipeID_ = "1", .DateHour_ = New Date(mLastYear, 10, 1, 5, 0, 0), .OperatingTime_ = 1D}
        Dim flow As New HourlyFuelFlowData With {.FuelCode = HourlyFuelFlowFuelCodeType.OIL, .FuelUsageTime_ = 1D}
        flow.HourlyParameterFuelFlowData.Add(New HourlyParameterFuelFlowData With {.ParameterCode = HourlyParameterFuelFlowParameterCodeType.HI, .ParameterValueForFuel = 100D})
        hour.HourlyFuelFlowData.Add(flow)
        q4.HourlyOperatingData.Add(hour)
        ' Year-to-date heat input of 100 mmBtu and biogenic CO2 of 10.5 short tons, which the
        ' import copies into the unit's Part 75 details.
        q4.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = "1", .ParameterCode = SummaryValueParameterCodeType.HIT, .YearToDateTotal_ = 100D})
        q4.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = "1", .ParameterCode = SummaryValueParameterCodeType.CO2MS, .YearToDateTotal_ = 10.5D})
        Assert.True(New EmissionsWrapper(q4).WriteToFile(Path.Combine(folder, "q4.xml")))

        Try
            ' The gas/oil-only unit type opens the Subpart C Type 6 editor instead of the Subpart
            ' D one.
            AddPart75Unit("radPart75GasOilOnly")
            Dim editor = Find(Of SubpartCType6)(mForm, "SubpartCType6Info")
            Assert.True(editor.Visible)

            Find(Of TextBox)(editor, "Part75ImportFolderTextbox").Text = folder
            Find(Of Button)(editor, "FindFilesButton").PerformClick()
            ' Finding files fills the quarter-4 box with the file found in the folder.
            Assert.Equal(Path.Combine(folder, "q4.xml"), Find(Of TextBox)(editor, "Part75ImportQ4XmlFileTextbox").Text)
            ' Queued before the click, because the import shows this message box while the click
            ' is running.
            mDialogs.AnswerButton("Yes")  ' delete the unit's empty fuel
            Find(Of Button)(editor, "ImportDataButton").PerformClick()
            Assert.Null(mDialogs.Unexpected)

            Dim p75 = editor.Unit.Part75Details
            Assert.Equal("100", p75.UITotalAnnualHeatInput_)
            Assert.Equal("10.5", p75.UIAnnualBiogenicCO2ShortTons_)
            Dim fuel = editor.Unit.TierFuelDetails.Single().Part75FuelDetails
            Assert.Equal("OIL", fuel.P75FuelCode_)
            Assert.Equal("100", fuel.AnnualHeatCombustionInput)
            Assert.Equal("6.8", fuel.P75AnnualCO2Tons_)  ' Fc 1190 x 100 mmBtu x 44 / 385 / 2000
            ' The oil fuel gets a default CH4 factor of 0.003.
            Assert.Equal("0.003", fuel.UICH4EmissionFactor_)
        Finally
            ' In Finally, so the temp folder is removed even when an assert fails.
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub Type6UnitSavesItsCO2TotalsInMetricTons()
        AddPart75Unit("radPart75GasOilOnly")
        Dim editor = Find(Of SubpartCType6)(mForm, "SubpartCType6Info")
        Find(Of TextBox)(editor, "TotalAnnualCO2MetricTonsTextbox").Text = "1000"
        Find(Of TextBox)(editor, "TotalAnnualBioCO2MetricTonsTextbox").Text = "10"
        ' Save returns True and sets both CO2 totals' units to metric tons.
        Assert.True(editor.Save())
        Assert.Equal(massUOM.MetricTons, editor.Unit.Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.massUOM)
        Assert.Equal(massUOM.MetricTons, editor.Unit.CO2EmissionsAllBiomassFuelsCombined.massUOM)
    End Sub

    <Fact>
    Public Sub AddUnitAsksForTheOrisOfAPart75Unit()
        ' The ORIS box is left empty on purpose, so OK brings up the prompt answered next.
        mDialogs.Answers.Enqueue(Sub(d)
                                     Find(Of RadioButton)(d, "radPart75CO2TonsG4").Checked = True
                                     Find(Of TextBox)(d, "Part75UspIDTextbox").Text = "1"
                                     Click(d, "OK")
                                 End Sub)
        mDialogs.AnswerButton("OK")      ' Enter Part 75 ORIS and unit ID.
        ' The third answer goes to the next dialog after the prompt; the editor then stays hidden.
        mDialogs.AnswerButton("Cancel")
        TaskPanelClick(MainTaskPanel.MainTaskPanelAction.AddUnit)
        Assert.Null(mDialogs.Unexpected)
        Assert.Equal(0, mDialogs.Answers.Count)
        Assert.False(Find(Of SubpartD)(mForm, "SubpartDInfo").Visible)
    End Sub

    <Fact>
    Public Sub CalculateWithAnUnparsableDateKeepsTheEntries()
        AddPart75Unit("radPart75CO2TonsG4")
        Dim editor = Find(Of SubpartD)(mForm, "SubpartDInfo")
        Find(Of TextBox)(editor, "Part75AnnualHeatInputTextbox").Text = "50000"
        Find(Of TextBox)(editor, "MethodologyStartDateTextbox").Text = "next spring"
        ' With an unparsable start date the calculation raises no unanswered dialog and keeps both
        ' typed entries.
        Find(Of Button)(editor, "CalculateButton").PerformClick()
        Assert.Null(mDialogs.Unexpected)
        Assert.Equal("50000", Find(Of TextBox)(editor, "Part75AnnualHeatInputTextbox").Text)
        Assert.Equal("next spring", Find(Of TextBox)(editor, "MethodologyStartDateTextbox").Text)
    End Sub

    <Fact>
    Public Sub SelectingAnotherUnitReportsOnlyThatUnit()
        Using panel As New MainTaskPanel
            Dim clicked As New List(Of String)
            ' Only ClickedUnit events are recorded, with the unit ID they carry.
            AddHandler panel.ItemClick, Sub(s, e) If e.Action = MainTaskPanel.MainTaskPanelAction.ClickedUnit Then clicked.Add(e.UnitID)
            panel.AddUnit("Subpart D", "1", "ORIS 3, 1", True)
            panel.AddUnit("Subpart D", "2", "ORIS 3, 2", True)
            ' Each AddUnit call with True raised one ClickedUnit for its own ID, in the order the
            ' units were added.
            Assert.Equal({"1", "2"}, clicked)
        End Using
    End Sub

    <Fact>
    Public Sub CopyingAnEmptyMessageListDoesNotThrow()
        Using window As New MessageWindow
            ' The menu's text includes the & mnemonic; Single fails the test if no Copy item, or
            ' more than one, exists.
            Dim copy = window.Menu.MenuItems.Cast(Of MenuItem)().SelectMany(Function(m) m.MenuItems.Cast(Of MenuItem)()).Single(Function(m) m.Text = "&Copy")
            ' Passes when the click on an empty list raises no exception.
            copy.PerformClick()
        End Using
    End Sub

End Class
