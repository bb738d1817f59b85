' Edits one Subpart C unit that uses Part 75 methods, inside a Windows Forms user control. Setup
' stores the unit and LoadDataIntoControls copies its fields into text boxes; Save copies the
' editable ones back and hands the displayed fuel to the embedded fuel-details control. That
' single fuel control is moved between tab pages, and tab index i stands for TierFuelDetails(i).
' The import wizard takes the year, ORIS and USP ID, locates quarterly Part 75 XML emission files,
' fills unit and fuel values from their summaries and then reloads. mLockoutSaveOperation is the
' shared flag that makes Save write nothing while controls are reloaded or data is imported.
Imports Lantarel.Common

Public Class SubpartCType6
    Implements ISave

    ''' <summary>
    ''' The unit being edited. Only Setup assigns it. Save, Calculate and ImportData all write
    ''' through it, and the Unit property returns it.
    ''' </summary>
    Private mSubpartCUnit As Lantarel.BreezeGHG.XmlEggrt.UnitsCDetailsDataType
    ''' <summary>
    ''' When True, Save returns True without writing anything to the unit. It is set while
    ''' LoadDataIntoControls(True) runs and through most of ImportData, so text boxes that are
    ''' blanked or half-rebuilt are not written back over the unit.
    ''' </summary>
    Private mLockoutSaveOperation As Boolean

    ''' <summary>
    ''' These events are raised with this control as sender so the host can remove the unit or show
    ''' reference tables. The two table events are relayed from the fuel-details control.
    ''' </summary>
    Public Event ClickedRemoveUnit(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event ClickedDisplayTableA1(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event ClickedDisplayTableC2(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub SubpartCType6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Replaces the {ProductName} placeholder in the designer text with the application's
        ' product name, once, when the control loads.
        FindFilesLabel.Text = FindFilesLabel.Text.Replace("{ProductName}", My.Application.Info.ProductName)
    End Sub

    ''' <summary>
    ''' The unit to display in this control. 
    ''' </summary>
    ''' <param name="unit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Setup(ByVal unit As Lantarel.BreezeGHG.XmlEggrt.UnitsCDetailsDataType) As Boolean

        ' The unit has to be stored first, because every field that LoadDataIntoControls reads
        ' comes from it.
        mSubpartCUnit = unit
        ' This is False when loading threw. The error has already been reported by then.
        Setup = LoadDataIntoControls()

        ' The timer's tick turns itself off and then scrolls the unit info panel into view, so the
        ' scroll runs once per Setup, after the control has been laid out.
        FixLayoutPanelPositionTimer.Enabled = True

    End Function

    ''' <summary>
    ''' Copies the unit's fields into the controls and rebuilds the fuel tabs. With
    ''' lockoutSaveOperation True, the save paths of both this control and the fuel control are
    ''' blocked for the whole call, because rebuilding the tabs runs the tab-change handler, which
    ''' saves the fuel control. In that case the Finally sets both flags to False, whatever they
    ''' were before. When called without the flag, as Setup does, the flags are left as they are.
    ''' </summary>
    Private Function LoadDataIntoControls(Optional ByVal lockoutSaveOperation As Boolean = False) As Boolean
        If lockoutSaveOperation Then
            mLockoutSaveOperation = True
            SubpartCType6FuelDetails1.LockoutSaveOperation = True
        End If

        Try
            UspIDTextbox.Text = mSubpartCUnit.UnitIdentification.UnitName
            UnitDescriptionTextbox.Text = mSubpartCUnit.UnitIdentification.UnitDescription
            ' Unit type and both methodologies are shown as text built from their enum values.
            ' Save never writes these back, nor the unit name or the divisor, so they are
            ' display-only here.
            UnitTypeTextbox.Text = General.Conversion.GetXmlEnumValue(mSubpartCUnit.UnitIdentification.UnitType.Value, True)
            UnitOrisTextbox.Text = mSubpartCUnit.PlantCode

            CO2MethodologyTextbox.Text = General.Conversion.GetXmlEnumValue(mSubpartCUnit.Part75Details.PartCO2Method.Value, True)
            HIMethodologyTextbox.Text = General.Conversion.GetXmlEnumValue(mSubpartCUnit.Part75Details.Part75HeatInputMethod.Value, True)
            ' Save parses these two boxes with CDate, so whatever text appears here must stay
            ' parseable in the current culture.
            MethodologyStartDateTextbox.Text = mSubpartCUnit.Part75Details.TierMethodologyStartDate.Value
            MethodologyEndDateTextbox.Text = mSubpartCUnit.Part75Details.TierMethodologyEndDate.Value

            ' The import ORIS falls back in order: the stored import ORIS, then the ORIS that
            ' GetOrisFromUnitDescription_ returns, then PlantCode. For example, an empty stored
            ' value and an empty result from the description with PlantCode "1234" shows "1234".
            ' The fallback only fills the text box; the unit changes when Save writes the box
            ' back.
            Part75ImportOrisTextbox.Text = mSubpartCUnit.Part75Details.P75ImportORIS_
            If (String.IsNullOrEmpty(mSubpartCUnit.Part75Details.P75ImportORIS_)) Then
                Part75ImportOrisTextbox.Text = mSubpartCUnit.GetOrisFromUnitDescription_()
                If String.IsNullOrEmpty(Part75ImportOrisTextbox.Text) Then
                    Part75ImportOrisTextbox.Text = mSubpartCUnit.PlantCode
                End If
            End If
            ' With no stored import USP ID, the unit name is offered as the default.
            Part75ImportUspIDTextbox.Text = mSubpartCUnit.Part75Details.P75ImportUspID_
            If (String.IsNullOrEmpty(mSubpartCUnit.Part75Details.P75ImportUspID_)) Then
                Part75ImportUspIDTextbox.Text = mSubpartCUnit.UnitIdentification.UnitName
            End If
            Part75ImportFolderTextbox.Text = mSubpartCUnit.Part75Details.P75ImportFileFolder_
            Part75ImportQ1XmlFileTextbox.Text = mSubpartCUnit.Part75Details.P75ImportQ1File_
            Part75ImportQ2XmlFileTextbox.Text = mSubpartCUnit.Part75Details.P75ImportQ2File_
            Part75ImportQ3XmlFileTextbox.Text = mSubpartCUnit.Part75Details.P75ImportQ3File_
            Part75ImportQ4XmlFileTextbox.Text = mSubpartCUnit.Part75Details.P75ImportQ4File_

            ' These values are stored on the unit as strings and shown as they are. ImportData
            ' fills the short-ton and heat-input values, and the metric-ton results come from
            ' CalculateType6_.
            Part75TotalAnnualHeatInputTextbox.Text = mSubpartCUnit.Part75Details.UITotalAnnualHeatInput_
            TotalAnnualCO2ShortTonsTextbox.Text = mSubpartCUnit.Part75Details.UIAnnualCO2EmissionsMonitoredLocationShortTons_
            TotalAnnualBioCO2ShortTonsTextbox.Text = mSubpartCUnit.Part75Details.UIAnnualBiogenicCO2ShortTons_
            ShortTonsToMetricTonsDivisorTextbox.Text = mSubpartCUnit.Part75Details.UIShortToMetricTonsDivisor_
            ' CalculatedValue_ is nullable, so a value not yet calculated shows as 0.
            TotalAnnualCO2MetricTonsTextbox.Text = mSubpartCUnit.Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue_.GetValueOrDefault()

            TotalAnnualBioCO2MetricTonsTextbox.Text = mSubpartCUnit.CO2EmissionsAllBiomassFuelsCombined.CalculatedValue_.GetValueOrDefault()

            'Some Appendix D & G fields are hidden if we aren't using Appendix D or G methods.
            Dim showAppendixDG As Boolean = False
            ' An Appendix D heat-input method or an Appendix G CO2 method enables the missing-data
            ' hour fields. Save and ImportData repeat this same test, so a change to it must be
            ' made in all three places.
            With mSubpartCUnit.Part75Details
                If .Part75HeatInputMethod.Value = XmlEggrt.Part75HeatInputMethodList.AppendixD OrElse .PartCO2Method.Value = XmlEggrt.PartCO2MethodList.AppendixG Then
                    showAppendixDG = True
                End If
            End With
            ' When the fields are hidden they are blanked, not left holding an earlier unit's
            ' values. Save skips them under the same test, so blanking them does not erase stored
            ' values.
            If (showAppendixDG) Then
                G4MissingFuelFlowHours.Text = mSubpartCUnit.Part75Details.AppendixDGMethodDetails.OperatingHoursFuelFlowRate.Value
                G4MissingHHVHours.Text = mSubpartCUnit.Part75Details.AppendixDGMethodDetails.OperatingHoursHHVSubstituted.Value
            Else
                G4MissingFuelFlowHours.Text = Nothing
                G4MissingHHVHours.Text = Nothing
            End If
            ' Visibility, Enabled and ReadOnly all follow the one flag, so hidden fields cannot be
            ' edited through the keyboard either.
            AppendixG4Panel.Visible = showAppendixDG
            G4MissingFuelFlowHours.Enabled = showAppendixDG
            G4MissingFuelFlowHours.ReadOnly = Not showAppendixDG
            G4MissingHHVHours.Enabled = showAppendixDG
            G4MissingHHVHours.ReadOnly = Not showAppendixDG

            'Some CEMS & GEM fields are hidden if we aren't using a CEMS/GEM method.
            Dim showCemsData As Boolean = False
            ' Same pattern as the Appendix D/G block: a CEM heat-input method or a CEMS CO2 method
            ' shows the substituted-hours fields. Save and ImportData repeat this test.
            With mSubpartCUnit.Part75Details
                If .Part75HeatInputMethod.Value = XmlEggrt.Part75HeatInputMethodList.CEM OrElse .PartCO2Method.Value = XmlEggrt.PartCO2MethodList.CEMS_ Then
                    showCemsData = True
                End If
            End With
            If (showCemsData) Then
                CemsSubstCO2Hours.Text = mSubpartCUnit.Part75Details.CEMSDetails.OperatingHoursCO2ConcentrationSubstituted.Value
                CemsSubstStackFlowHours.Text = mSubpartCUnit.Part75Details.CEMSDetails.OperatingHoursStackGasFlowRateSubstituted.Value
                CemsSubstMoistureHours.Text = mSubpartCUnit.Part75Details.CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value
            Else
                CemsSubstCO2Hours.Text = Nothing
                CemsSubstStackFlowHours.Text = Nothing
                CemsSubstMoistureHours.Text = Nothing
            End If
            CemsPanel.Visible = showCemsData
            CemsSubstCO2Hours.Enabled = showCemsData
            CemsSubstCO2Hours.ReadOnly = Not showCemsData
            CemsSubstStackFlowHours.Enabled = showCemsData
            CemsSubstStackFlowHours.ReadOnly = Not showCemsData
            CemsSubstMoistureHours.Enabled = showCemsData
            CemsSubstMoistureHours.ReadOnly = Not showCemsData

            'Load the fuel information in a tab view.
            FuelDetailsTabControl.TabPages.Clear()
            ' The tab control stays hidden when the unit has no fuels. The add button and the
            ' import can still make it visible again.
            FuelDetailsTabControl.Visible = False 'Only show when there's fuel details
            ' Tabs are labelled by position, so three fuels give "Fuel 1", "Fuel 2" and "Fuel 3".
            ' The tab-change handler relies on the tab index matching the list index.
            If mSubpartCUnit.TierFuelDetails.Count <> 0 Then
                FuelDetailsTabControl.Visible = True
                For Each fuel As XmlEggrt.TierFuelDetailsDataType In mSubpartCUnit.TierFuelDetails
                    FuelDetailsTabControl.TabPages.Add(String.Format("Fuel {0}", FuelDetailsTabControl.TabPages.Count + 1))
                Next
                'Make sure the fuel displays correctly.
                FuelDetailsTabControl.SelectedIndex = 0
                ' The handler is called directly, so the fuel control is moved onto tab 0 and
                ' loaded with fuel 0 even if setting the index raised no event.
                FuelDetailsTabControl_SelectedIndexChanged(FuelDetailsTabControl, New System.EventArgs)
            End If

        Catch ex As Exception
            ' The failure is reported with its own code and False is returned. The Finally still
            ' clears any lockout this call set.
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, _
                     Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0099", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False

        Finally
            If lockoutSaveOperation Then
                mLockoutSaveOperation = False
                SubpartCType6FuelDetails1.LockoutSaveOperation = False
            End If
        End Try

        ' Reached only when the Try finished without an exception.
        Return True
    End Function

    ''' <summary>
    ''' Save the data entered in the controls to the selected unit. 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save() As Boolean Implements ISave.Save

        ' Returning True lets callers such as the Calculate button carry on as if the save
        ' succeeded while a reload or import is in progress.
        If mLockoutSaveOperation Then
            Return True
        End If

        ' With no unit there is nothing to write. This is the only False that comes without a
        ' reported message.
        If mSubpartCUnit Is Nothing Then
            Return False
        End If

        Dim result As Boolean = True
        Try
            ' Only editable fields are written. Unit name, unit type and the two methodology enums
            ' are left as the unit has them.
            mSubpartCUnit.UnitIdentification.UnitDescription = UnitDescriptionTextbox.Text
            mSubpartCUnit.PlantCode = UnitOrisTextbox.Text

            ' CDate throws on empty or unparseable text. The Catch then reports it and returns
            ' False, and the fields already assigned above stay assigned.
            mSubpartCUnit.Part75Details.TierMethodologyStartDate.Value = CDate(MethodologyStartDateTextbox.Text)
            mSubpartCUnit.Part75Details.TierMethodologyEndDate.Value = CDate(MethodologyEndDateTextbox.Text)

            mSubpartCUnit.Part75Details.P75ImportORIS_ = Part75ImportOrisTextbox.Text
            mSubpartCUnit.Part75Details.P75ImportUspID_ = Part75ImportUspIDTextbox.Text
            mSubpartCUnit.Part75Details.P75ImportFileFolder_ = Part75ImportFolderTextbox.Text
            mSubpartCUnit.Part75Details.P75ImportQ1File_ = Part75ImportQ1XmlFileTextbox.Text
            mSubpartCUnit.Part75Details.P75ImportQ2File_ = Part75ImportQ2XmlFileTextbox.Text
            mSubpartCUnit.Part75Details.P75ImportQ3File_ = Part75ImportQ3XmlFileTextbox.Text
            mSubpartCUnit.Part75Details.P75ImportQ4File_ = Part75ImportQ4XmlFileTextbox.Text

            mSubpartCUnit.Part75Details.UITotalAnnualHeatInput_ = Part75TotalAnnualHeatInputTextbox.Text
            mSubpartCUnit.Part75Details.UIAnnualCO2EmissionsMonitoredLocationShortTons_ = TotalAnnualCO2ShortTonsTextbox.Text
            mSubpartCUnit.Part75Details.UIAnnualBiogenicCO2ShortTons_ = TotalAnnualBioCO2ShortTonsTextbox.Text

            ' The metric-ton results are written back from their text, and their unit of measure
            ' is set to metric tons every time.
            mSubpartCUnit.Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue = TotalAnnualCO2MetricTonsTextbox.Text
            mSubpartCUnit.Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.massUOM = XmlEggrt.massUOM.MetricTons
            mSubpartCUnit.CO2EmissionsAllBiomassFuelsCombined.CalculatedValue = TotalAnnualBioCO2MetricTonsTextbox.Text
            mSubpartCUnit.CO2EmissionsAllBiomassFuelsCombined.massUOM = XmlEggrt.massUOM.MetricTons

            'Save the Appendix D & G fields only when that method is being used.
            With mSubpartCUnit.Part75Details
                ' The same method test as in LoadDataIntoControls. Fields hidden for other methods
                ' are not written, so their stored values survive.
                If .Part75HeatInputMethod.Value = XmlEggrt.Part75HeatInputMethodList.AppendixD OrElse .PartCO2Method.Value = XmlEggrt.PartCO2MethodList.AppendixG Then
                    .AppendixDGMethodDetails.OperatingHoursFuelFlowRate.Value = G4MissingFuelFlowHours.Text
                    .AppendixDGMethodDetails.OperatingHoursHHVSubstituted.Value = G4MissingHHVHours.Text
                End If
            End With
            'Save the CEMS fields only when that method is being used.
            With mSubpartCUnit.Part75Details
                ' The CEMS hours are written only under the CEM/CEMS test, matching when
                ' LoadDataIntoControls shows them.
                If .Part75HeatInputMethod.Value = XmlEggrt.Part75HeatInputMethodList.CEM OrElse .PartCO2Method.Value = XmlEggrt.PartCO2MethodList.CEMS_ Then
                    .CEMSDetails.OperatingHoursCO2ConcentrationSubstituted.Value = CemsSubstCO2Hours.Text
                    .CEMSDetails.OperatingHoursStackGasFlowRateSubstituted.Value = CemsSubstStackFlowHours.Text
                    .CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value = CemsSubstMoistureHours.Text
                End If
            End With

            'Save the details of the fuel that's currently displayed.
            result = result And SubpartCType6FuelDetails1.Save()

        Catch ex As Exception
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, _
                     Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0100", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        ' The result is False only when the fuel control's Save returned False. Exceptions return
        ' False earlier.
        Save = result

    End Function


#Region "User actions"

    ''' <summary>
    ''' User selects the fuel tab. 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FuelDetailsTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FuelDetailsTabControl.SelectedIndexChanged
        ' At design time no unit is set, so the handler does nothing.
        If Me.DesignMode Then Return

        Try
            ' The fuel control is saved first, while it is still bound to the fuel that was on
            ' screen, so those edits are kept before it is moved. It is then reparented onto the
            ' selected tab and set up with the fuel at the same index. Callers set the fuel
            ' control's LockoutSaveOperation around this path when its text boxes should not be
            ' written back.
            SubpartCType6FuelDetails1.Save()

            'Make the fuel control a child of this tab. This is required because tab controls can also display scroll right/left buttons 
            'when too small. By having the fuel controls be a child of the tab, the buttons don't overlap anything. 
            If FuelDetailsTabControl.SelectedTab IsNot Nothing Then
                'Adding the control as a child will remove it and add it to the tab control.
                SubpartCType6FuelDetails1.Parent = FuelDetailsTabControl.SelectedTab
                'Sets the new TierFuelDetails.
                SubpartCType6FuelDetails1.Setup(mSubpartCUnit.TierFuelDetails(FuelDetailsTabControl.SelectedIndex))
            End If
        Catch ex As Exception
            ' Errors are reported and not rethrown, so LoadDataIntoControls and AddFuel go on
            ' after a failed rebind.
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, _
                             Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0101", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try

    End Sub


    Private Sub AddFuelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddFuelButton.Click
        AddFuel()
    End Sub

    ''' <summary>
    ''' Saves the current fuel, appends a new one, adds a tab labelled with the new count and
    ''' selects it. The direct handler call then moves the fuel control onto that tab. For example,
    ''' with 2 fuels the new fuel is index 2 on tab "Fuel 3".
    ''' </summary>
    Private Sub AddFuel()
        Try
            'Save current fuel details before adding a new one.
            SubpartCType6FuelDetails1.Save()

            'Add a new fuel to the unit.
            Dim newFuel As New XmlEggrt.TierFuelDetailsDataType()
            ' The Part 75 detail node is created here because ImportData writes into
            ' fuel.Part75FuelDetails straight after calling AddFuel.
            newFuel.Part75FuelDetails = New XmlEggrt.Part75EmissionsDetailsNodeDataType()
            ' The fuel goes into the list before its tab is added, so the handler's index lookup
            ' finds it.
            mSubpartCUnit.TierFuelDetails.Add(newFuel)

            FuelDetailsTabControl.Visible = True
            FuelDetailsTabControl.TabPages.Add(String.Format("Fuel {0}", FuelDetailsTabControl.TabPages.Count + 1))
            'Set the selected index and display the new fuel details.
            FuelDetailsTabControl.SelectedIndex = FuelDetailsTabControl.TabPages.Count - 1
            ' Called directly so that the rebind does not depend on whether setting SelectedIndex
            ' raised the event.
            FuelDetailsTabControl_SelectedIndexChanged(FuelDetailsTabControl, New System.EventArgs)
        Catch ex As Exception
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, _
                     Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0102", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try
    End Sub


    ''' <summary>
    ''' Removes the fuel currently bound to the fuel control, matched by reference rather than by
    ''' index, together with the selected tab. The remaining tabs keep their labels: removing "Fuel
    ''' 2" of three leaves "Fuel 1" and "Fuel 3" until the next reload.
    ''' </summary>
    Private Sub RemoveFuelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveFuelButton.Click
        Try
            SubpartCType6FuelDetails1.Save()

            If FuelDetailsTabControl.SelectedTab IsNot Nothing Then
                ' If the fuel control is bound to no fuel, only the tab is removed.
                If SubpartCType6FuelDetails1.FuelDetails IsNot Nothing Then
                    mSubpartCUnit.TierFuelDetails.Remove(SubpartCType6FuelDetails1.FuelDetails)
                End If
                FuelDetailsTabControl.TabPages.Remove(FuelDetailsTabControl.SelectedTab)

                ' The tab control is hidden when the last fuel goes, matching what
                ' LoadDataIntoControls does for an empty list.
                If FuelDetailsTabControl.TabPages.Count = 0 Then
                    FuelDetailsTabControl.Visible = False
                End If
            End If
        Catch ex As Exception
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, _
                     Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0103", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try
    End Sub

    Private Sub FixLayoutPanelPositionTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FixLayoutPanelPositionTimer.Tick
        ' The timer is turned off first so the scroll happens once per Setup.
        FixLayoutPanelPositionTimer.Enabled = False

        FlowLayoutPanel1.ScrollControlIntoView(UnitInfoPanel)
    End Sub

    ''' <summary>
    ''' Saves the text boxes into the unit, runs CalculateType6_, and then reloads the controls
    ''' under lockout so the calculated values appear.
    ''' </summary>
    Private Sub CalculateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CalculateButton.Click

        'Make sure the method has the most recent info.
        If Not Save() Then
            Exit Sub
        End If

        ' A failed calculation only shows a message. The reload after it still runs, so any values
        ' the calculation did set are shown.
        If mSubpartCUnit Is Nothing OrElse Not mSubpartCUnit.CalculateType6_() Then
            MsgBox("Can't calculate emission values. Make sure all the inputs have been filled in.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End If

        'Reload the controls with the new contents.
        LoadDataIntoControls(True)
    End Sub

#End Region


#Region "Import wizard"

    ''' <summary>
    ''' Open a file picker to allow the user to find the selected file. 
    ''' </summary>
    ''' <param name="filenameTextbox"></param>
    ''' <remarks></remarks>
    Private Sub BrowseForPart75XmlEmissionFile(ByVal filenameTextbox As TextBox, ByVal quarter As Integer)

        ' A missing or invalid start date cancels the browse; GetSelectedYear has already shown
        ' its message. The year is used only in the dialog title.
        Dim year As String = GetSelectedYear()
        If year = 0 Then
            Exit Sub
        End If
        OpenFileDialog1.Title = String.Format("Select {0} Q{1} Part 75 XML emission file", year, quarter)

        ' The path replaces the text box only on OK. Cancel keeps the old path.
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            filenameTextbox.Text = OpenFileDialog1.FileName
        End If

    End Sub

    ''' <summary>
    ''' Each quarter button passes its own text box and quarter number; the four handlers differ
    ''' only in those two arguments.
    ''' </summary>
    Private Sub Q1BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Q1BrowseButton.Click
        BrowseForPart75XmlEmissionFile(Part75ImportQ1XmlFileTextbox, 1)
    End Sub

    Private Sub Q2BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Q2BrowseButton.Click
        BrowseForPart75XmlEmissionFile(Part75ImportQ2XmlFileTextbox, 2)
    End Sub

    Private Sub Q3BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Q3BrowseButton.Click
        BrowseForPart75XmlEmissionFile(Part75ImportQ3XmlFileTextbox, 3)
    End Sub

    Private Sub Q4BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Q4BrowseButton.Click
        BrowseForPart75XmlEmissionFile(Part75ImportQ4XmlFileTextbox, 4)
    End Sub

    Private Sub FindFilesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindFilesButton.Click
        FindPart75XmlEmissionFiles()
    End Sub

    ''' <summary>
    ''' Return the year parsed from the text box, or 0 if the year selection has not completed. 
    ''' </summary>
    ''' <param name="popupMsgBoxIfInvalidDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSelectedYear(Optional ByVal popupMsgBoxIfInvalidDate As Boolean = True) As Integer
        ' Only the start date is checked, and the year comes from it. Callers treat a returned 0
        ' as "not ready" and stop.
        If Not IsDate(MethodologyStartDateTextbox.Text) Then
            MsgBox("Enter the methodology start/end dates.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Return 0
        End If

        ' Converted with the same culture-dependent rules that IsDate just checked, so this
        ' conversion does not fail here.
        GetSelectedYear = CType(MethodologyStartDateTextbox.Text, Date).Year
    End Function

    ''' <summary>
    ''' Find the files in the folder path.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FindPart75XmlEmissionFiles()

        ' The order is year, then ORIS and USP ID, then clearing the four quarter boxes, then the
        ' search. Any failed check stops before the boxes are cleared.
        Try
            Dim year As Integer = GetSelectedYear()
            If year = 0 Then
                Exit Sub
            End If
            Dim oris As String = Nothing, uspid As String = Nothing
            If Not GetOrisAndUspID(oris, uspid) Then
                Exit Sub
            End If
            ' The folder text is passed as it is. The quarter boxes are then cleared, so a failed
            ' or partial search leaves no stale path from another year or unit.
            Dim folder As String = Part75ImportFolderTextbox.Text

            'Clear the existing names so we don't mismatch what's in Q1-Q4 FileTextBox controls
            Part75ImportQ1XmlFileTextbox.Text = Nothing
            Part75ImportQ2XmlFileTextbox.Text = Nothing
            Part75ImportQ3XmlFileTextbox.Text = Nothing
            Part75ImportQ4XmlFileTextbox.Text = Nothing

            ' The wait cursor is restored in the Finally, including on the early exits below,
            ' because they sit inside the Try.
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            'Find the files for the specified ORIS, unit/stack/pipe ID, and year.
            Dim filelist As IDictionary(Of Integer, String) = Part75XmlImportFunctions.FindEmissionFileNamesForYear(oris, uspid, year, folder)

            ' Nothing means the search itself failed. That is a different case from an empty
            ' result, which gets its own message.
            If filelist Is Nothing Then
                MsgBox("Can't find Part 75 XML emission files.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Exit Sub
            End If

            If filelist.Count = 0 Then
                MsgBox(String.Format("No files were found for ORIS {0}, unit/stack/pipe {1}, year {2}.", oris, uspid, year), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Exit Sub
            End If

            'Set the path in the text box.
            For Each qtr As Integer In filelist.Keys
                ' The keys are quarter numbers. Only keys 1 to 4 fill a box and other keys are
                ' ignored. For example, keys {1, 3} fill Q1 and Q3 and leave Q2 and Q4 blank.
                Select Case qtr
                    Case 1
                        Part75ImportQ1XmlFileTextbox.Text = filelist(qtr)
                    Case 2
                        Part75ImportQ2XmlFileTextbox.Text = filelist(qtr)
                    Case 3
                        Part75ImportQ3XmlFileTextbox.Text = filelist(qtr)
                    Case 4
                        Part75ImportQ4XmlFileTextbox.Text = filelist(qtr)
                End Select
            Next

        Catch ex As Exception
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, _
                     Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0105", String.Format("An error occurred. {0}", ex.Message), ex)
        Finally
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try

    End Sub

    Private Sub ImportDataButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportDataButton.Click
        ImportData()
    End Sub


    ''' <summary>
    ''' The import validates the year and IDs and picks one quarter file for the annual totals. It
    ''' then saves, clears the controls and locks out Save. Next it reads the annual summary values
    ''' and the quarterly CEMS or per-fuel summaries. It adds one fuel per Part 75 fuel code and
    ''' sets the missing-data hour counts. Last, it reloads the controls from the unit.
    ''' </summary>
    Private Sub ImportData()

        Try

            Dim year As Integer = GetSelectedYear()
            If year = 0 Then
                Exit Sub
            End If

            Dim oris As String = Nothing, uspid As String = Nothing
            If Not GetOrisAndUspID(oris, uspid) Then
                Exit Sub
            End If

            ' The annual summary comes from the latest quarter that has a file: Q4, else Q3, else
            ' Q2, else Q1. For example, an empty Q4 and a filled Q3 use the Q3 file.
            Dim xmlEmissionsFile As String = Part75ImportQ4XmlFileTextbox.Text
            If String.IsNullOrEmpty(xmlEmissionsFile) Then
                xmlEmissionsFile = Part75ImportQ3XmlFileTextbox.Text
                If String.IsNullOrEmpty(xmlEmissionsFile) Then
                    xmlEmissionsFile = Part75ImportQ2XmlFileTextbox.Text
                    If String.IsNullOrEmpty(xmlEmissionsFile) Then
                        xmlEmissionsFile = Part75ImportQ1XmlFileTextbox.Text
                        If String.IsNullOrEmpty(xmlEmissionsFile) Then
                            MsgBox("Locate the Part 75 XML emission files before importing data.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            Exit Sub
                        End If
                    End If
                End If
            End If

            'Save the control contents so all changes are present.
            Save()

            ' Save runs before the lockout so pending edits reach the unit first.
            ' ClearDataBeforeImport may then delete fuels and blanks the imported-value boxes.
            ClearDataBeforeImport()

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            ' From here until the Finally, Save on this control writes nothing, so the boxes
            ' blanked by ClearDataBeforeImport cannot overwrite the unit.
            mLockoutSaveOperation = True

            Dim ecmpsSummaryValues As IDictionary(Of Breeze.XmlEmissions.SummaryValueParameterCodeType, Decimal?) = Part75XmlImportFunctions.GetECMPSSummaryValues(oris, uspid, xmlEmissionsFile)

            Dim foundCO2ParameterCode As Boolean = False 'CO2 annual parameter codes exist only in files that include SO2. 
            Dim foundBiogenicCO2ParameterCode As Boolean = False
            Dim foundHeatInputParameterCode As Boolean = False
            ' Only the CO2, CO2MS and HIT codes are read. Each value is rounded to one decimal and
            ' stored on the unit as a string, so 1234.56 becomes "1234.6" and a missing value
            ' becomes "0".
            For Each code As Breeze.XmlEmissions.SummaryValueParameterCodeType In ecmpsSummaryValues.Keys
                Select Case code
                    Case Breeze.XmlEmissions.SummaryValueParameterCodeType.CO2
                        foundCO2ParameterCode = True
                        mSubpartCUnit.Part75Details.UIAnnualCO2EmissionsMonitoredLocationShortTons_ = CStr(System.Decimal.Round(ecmpsSummaryValues(code).GetValueOrDefault(), 1))
                    Case Breeze.XmlEmissions.SummaryValueParameterCodeType.CO2MS
                        foundBiogenicCO2ParameterCode = True
                        mSubpartCUnit.Part75Details.UIAnnualBiogenicCO2ShortTons_ = CStr(System.Decimal.Round(ecmpsSummaryValues(code).GetValueOrDefault(), 1))
                    Case Breeze.XmlEmissions.SummaryValueParameterCodeType.HIT
                        foundHeatInputParameterCode = True
                        mSubpartCUnit.Part75Details.UITotalAnnualHeatInput_ = CStr(System.Decimal.Round(ecmpsSummaryValues(code).GetValueOrDefault(), 1))
                End Select
            Next

            ' Finding CO2 gives a warning and an error message, but the import continues. Without
            ' CO2, a missing HIT value stops the import.
            If foundCO2ParameterCode Then
                MsgBox("Found CO2 SummaryValueData in the XML emissions file. If this unit is in the Acid Rain Program or RGGI, then you must report GHG emissions using 98 Subpart D (not Subpart C).", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, _
                         Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0107", String.Format("Found CO2 SummaryValueData for ORIS {0}, unit/stack/pipe ID {1} in '{2}'", oris, uspid, xmlEmissionsFile))
            Else
                ' Stopping here reloads the controls from the unit. The Finally still clears the
                ' lockout.
                If Not foundHeatInputParameterCode Then 'Part75 allowed subpart C facilities NOT to report annual heat imput in their emission file, but does require it in their monthly GHG report
                    MsgBox("Could not find annual heat input SummaryValueData in the XML emissions file. You cannot use Part 98.33(a) to calculate and report GHG emissions for this unit.", MsgBoxStyle.Critical, My.Application.Info.ProductName)
                    General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, _
                             Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0108", String.Format("Did not find HIT SummaryValueData for ORIS {0}, unit/stack/pipe ID {1} in '{2}'", oris, uspid, xmlEmissionsFile))
                    LoadDataIntoControls(True)
                    Exit Sub
                End If
            End If

            Dim cemsSummary As Part75XmlImportFunctions.GHGCEMSSummary = Nothing
            Dim ghgFuelSummaries As Part75XmlImportFunctions.GHGFuelSummaryDictionary = Nothing

            ' CEM/CEMS units take their totals and per-fuel summaries from the quarterly CEMS
            ' summary; other methods read per-fuel summaries directly. All four quarter paths are
            ' passed, blank ones included.
            If mSubpartCUnit.Part75Details.Part75HeatInputMethod.Value = XmlEggrt.Part75HeatInputMethodList.CEM _
              Or mSubpartCUnit.Part75Details.PartCO2Method.Value = XmlEggrt.PartCO2MethodList.CEMS_ Then
                'Get the summary values (CO2, CO2M, HIT) for the specified ORIS, unit/stack/pipe ID, year, and quarter.
                cemsSummary = Part75XmlImportFunctions.GetGHGCEMSSummary(oris, uspid, _
                    Part75ImportQ1XmlFileTextbox.Text, Part75ImportQ2XmlFileTextbox.Text, Part75ImportQ3XmlFileTextbox.Text, Part75ImportQ4XmlFileTextbox.Text)

                ' This exit skips the final reload. The Finally still clears the lockout, and the
                ' unit keeps the annual values already set above.
                If cemsSummary Is Nothing Then
                    General.MessageRaising.RaiseMessage(General.SeverityLevel.Impact, _
                         Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0119", String.Format("Did not find CEMS data for ORIS {0}, unit/stack/pipe ID {1}", oris, uspid))
                    Exit Sub
                End If

                'Get the fuel summary values from the GHG summary (so it's the same as other methods)
                ghgFuelSummaries = cemsSummary.UnitFuelSummary

                ' The CEMS totals, rounded to one decimal, replace the CO2 and heat-input values
                ' taken from the annual summary file.
                mSubpartCUnit.Part75Details.UIAnnualCO2EmissionsMonitoredLocationShortTons_ = CStr(System.Decimal.Round(cemsSummary.CO2Total, 1))
                mSubpartCUnit.Part75Details.UITotalAnnualHeatInput_ = CStr(System.Decimal.Round(cemsSummary.HITotal, 1))
            Else
                'Get the fuel-by-fuel summary values (HITOP, CO2OP and CO2MULTIOP) for the specified ORIS, unit/stack/pipe ID, year, and quarter.
                ghgFuelSummaries = Part75XmlImportFunctions.GetGHGFuelSummaries(oris, uspid, _
                                                                       Part75ImportQ1XmlFileTextbox.Text, Part75ImportQ2XmlFileTextbox.Text, Part75ImportQ3XmlFileTextbox.Text, Part75ImportQ4XmlFileTextbox.Text)
            End If

            ' With no fuel data nothing is added, but the reload at the end still runs.
            If ghgFuelSummaries Is Nothing Then
                General.MessageRaising.RaiseMessage(General.SeverityLevel.Impact, _
                     Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0109", String.Format("Did not find any fuel data for ORIS {0}, unit/stack/pipe ID {1}", oris, uspid))
            Else
                ' One new fuel is added per Part 75 fuel code. The fuel control's lockout around
                ' AddFuel stops it writing its text boxes into the fuel it is leaving.
                For Each p75FuelCode As String In ghgFuelSummaries.Keys
                    'Add a new fuel to be configured.
                    SubpartCType6FuelDetails1.LockoutSaveOperation = True
                    AddFuel()
                    SubpartCType6FuelDetails1.LockoutSaveOperation = False

                    Dim fuel As New XmlEggrt.TierFuelDetailsDataType()
                    ' AddFuel appends, so the last list entry is the fuel just added, and its
                    ' detail node already exists.
                    fuel = mSubpartCUnit.TierFuelDetails(mSubpartCUnit.TierFuelDetails.Count - 1)

                    Dim ghgData As Part75XmlImportFunctions.GHGFuelSummaryDictionary.GHGFuelData = ghgFuelSummaries(p75FuelCode)

                    fuel.Part75FuelDetails.P75FuelCode_ = p75FuelCode
                    ' The GHG fuel type comes from the Part 75 code and also keys the default
                    ' emission factor lookups below.
                    Dim ghgFuelType = XmlEggrt.Part75FuelCodeTranslator.GetGhgFuelTypeForP75FuelCode(p75FuelCode)
                    fuel.FuelType.Value = ghgFuelType

                    fuel.Part75FuelDetails.AnnualHeatCombustionInput = CStr(ghgData.HITotal)
                    ' CO2 tons default to the recalculation total. For a CEMS CO2 method, a
                    ' recalculation total of 0 with a nonzero CO2 total uses the CO2 total
                    ' instead; for example, 0 and 812.4 store "812.4".
                    fuel.Part75FuelDetails.P75AnnualCO2Tons_ = CStr(ghgData.CO2RecalculationTotal)
                    If (ghgData.CO2RecalculationTotal = 0 AndAlso ghgData.CO2Total <> 0 AndAlso mSubpartCUnit.Part75Details.PartCO2Method.Value = XmlEggrt.PartCO2MethodList.CEMS_) Then
                        fuel.Part75FuelDetails.P75AnnualCO2Tons_ = CStr(ghgData.CO2Total)
                    End If

                    'Look up the default emission factors.
                    fuel.Part75FuelDetails.UICH4EmissionFactor_ = CStr(XmlEggrt.DefaultEmissionFactors.GetDefaultCH4EmissionFactor(ghgFuelType, True).GetValueOrDefault())
                    fuel.Part75FuelDetails.UIN2OEmissionFactor_ = CStr(XmlEggrt.DefaultEmissionFactors.GetDefaultN2OEmissionFactor(ghgFuelType).GetValueOrDefault())

                Next

                ' Appendix D/G units get the invalid fuel-flow and GCV hour counts, and the node
                ' is created if it is missing. Other methods set the node to Nothing.
                If mSubpartCUnit.Part75Details.Part75HeatInputMethod.Value = XmlEggrt.Part75HeatInputMethodList.AppendixD OrElse mSubpartCUnit.Part75Details.PartCO2Method.Value = XmlEggrt.PartCO2MethodList.AppendixG Then
                    If mSubpartCUnit.Part75Details.AppendixDGMethodDetails Is Nothing Then
                        mSubpartCUnit.Part75Details.AppendixDGMethodDetails = New XmlEggrt.AppendixDGMethodDetailsDataType()
                    End If
                    mSubpartCUnit.Part75Details.AppendixDGMethodDetails.OperatingHoursFuelFlowRate.Value = ghgFuelSummaries.InvalidFuelHourCount
                    mSubpartCUnit.Part75Details.AppendixDGMethodDetails.OperatingHoursHHVSubstituted.Value = ghgFuelSummaries.InvalidGCVHourCount
                Else
                    mSubpartCUnit.Part75Details.AppendixDGMethodDetails = Nothing
                End If

                If mSubpartCUnit.Part75Details.Part75HeatInputMethod.Value = XmlEggrt.Part75HeatInputMethodList.CEM OrElse mSubpartCUnit.Part75Details.PartCO2Method.Value = XmlEggrt.PartCO2MethodList.CEMS_ Then
                    If mSubpartCUnit.Part75Details.CEMSDetails Is Nothing Then
                        mSubpartCUnit.Part75Details.CEMSDetails = New XmlEggrt.OperatingHoursDetailsDataType()
                    End If
                    ' cemsSummary is set here, because the same method test at the CEMS
                    ' branch above exits when it is Nothing.
                    mSubpartCUnit.Part75Details.CEMSDetails.OperatingHoursCO2ConcentrationSubstituted.Value = cemsSummary.InvalidCO2Count
                    mSubpartCUnit.Part75Details.CEMSDetails.OperatingHoursStackGasFlowRateSubstituted.Value = cemsSummary.InvalidStackFlowCount
                    ' The moisture count is stored only when H2O data was found; otherwise it is
                    ' set to Nothing.
                    If cemsSummary.FoundH2OData Then
                        mSubpartCUnit.Part75Details.CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value = cemsSummary.InvalidH2OCount
                    Else
                        mSubpartCUnit.Part75Details.CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value = Nothing
                    End If
                Else
                    mSubpartCUnit.Part75Details.CEMSDetails = Nothing
                End If
            End If

            ' The lockout is cleared before the reload. LoadDataIntoControls(True) then sets and
            ' clears it again around the reload.
            mLockoutSaveOperation = False
            'Reload the controls with the new contents.
            LoadDataIntoControls(True)

        Catch ex As Exception
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, _
                     Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0110", String.Format("An error occurred. {0}", ex.Message), ex)
        Finally
            ' This runs on every exit path, including the early Exit Subs, so Save is never left
            ' locked out.
            mLockoutSaveOperation = False
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try

    End Sub


#End Region

    ''' <summary>
    ''' Read the ORIS code and USP ID values from the text fields.
    ''' </summary>
    ''' <param name="oris"></param>
    ''' <param name="uspid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetOrisAndUspID(ByRef oris As String, ByRef uspid As String) As Boolean
        ' ORIS must be non-empty and pass IsNumeric, and USP ID must be non-empty. Both are
        ' trimmed only after they are checked. They are returned ByRef, and on failure a message
        ' is shown and False is returned.
        oris = Part75ImportOrisTextbox.Text
        If String.IsNullOrEmpty(oris) OrElse Not (IsNumeric(oris)) Then
            MsgBox("Enter the ORIS code.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            GetOrisAndUspID = False
            Exit Function
        End If
        oris = oris.Trim
        uspid = Part75ImportUspIDTextbox.Text
        If (String.IsNullOrEmpty(uspid)) Then
            MsgBox("Enter the unit/stack/pipe ID.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            GetOrisAndUspID = False
            Exit Function
        End If
        uspid = uspid.Trim()

        Return True
    End Function


    ''' <summary>
    ''' Asks whether to delete the existing fuels. Yes removes them one at a time through the remove
    ''' handler, so the list and the tabs stay in step. No keeps them, and the import then adds its
    ''' fuels after them. The clearing below changes only text boxes, not the unit.
    ''' </summary>
    Private Sub ClearDataBeforeImport()

        Dim DeleteOldFuels As Boolean
        Dim DeleteOldFuelsMessage As String = "Do you want to delete and reload the fuel definitions?" & vbNewLine & vbNewLine & _
          "Click Yes to delete the existing definitions." & vbNewLine & _
          "Click No to create new fuel definitions."
        DeleteOldFuels = False
        If (MsgBox(DeleteOldFuelsMessage, MsgBoxStyle.Question Or MsgBoxStyle.ApplicationModal Or MsgBoxStyle.YesNo, My.Application.Info.ProductName) = MsgBoxResult.Yes) Then
            DeleteOldFuels = True
        End If

        If DeleteOldFuels Then
            ' Count is used as the loop condition, so the loop runs while it is nonzero. Each
            ' handler call removes the fuel bound to the selected tab.
            While mSubpartCUnit.TierFuelDetails.Count
                RemoveFuelButton_Click(RemoveFuelButton, New System.EventArgs())
            End While
        End If

        'Clear the fields that can be imported, so they're visibly changed when we import.
        TotalAnnualCO2ShortTonsTextbox.Text = Nothing
        TotalAnnualBioCO2ShortTonsTextbox.Text = Nothing
        TotalAnnualCO2MetricTonsTextbox.Text = Nothing
        TotalAnnualBioCO2MetricTonsTextbox.Text = Nothing
        G4MissingFuelFlowHours.Text = Nothing
        G4MissingHHVHours.Text = Nothing
        CemsSubstCO2Hours.Text = Nothing
        CemsSubstStackFlowHours.Text = Nothing
        CemsSubstMoistureHours.Text = Nothing
    End Sub

    ''' <summary>
    ''' Cancelling the dialog leaves the folder text unchanged.
    ''' </summary>
    Private Sub FolderBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderBrowseButton.Click
        Dim SelectedFolder As String = Nothing

        FolderBrowserDialog1.Description = "Select folder with Part 75 XML emission files"
        If FolderBrowserDialog1.ShowDialog <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        Part75ImportFolderTextbox.Text = FolderBrowserDialog1.SelectedPath
    End Sub

    ''' <summary>
    ''' Relays the fuel control's request with this control as sender, so the host handles one
    ''' source.
    ''' </summary>
    Private Sub SubpartCType6FuelDetails1_ClickedDisplayTableA1(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubpartCType6FuelDetails1.ClickedDisplayTableA1
        RaiseEvent ClickedDisplayTableA1(Me, e)
    End Sub

    Private Sub SubpartCType6FuelDetails1_ClickedDisplayTableC2(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubpartCType6FuelDetails1.ClickedDisplayTableC2
        RaiseEvent ClickedDisplayTableC2(Me, e)
    End Sub

    ''' <summary>
    ''' The host decides what removal does; this control only raises the event.
    ''' </summary>
    Private Sub RemoveUnitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveUnitButton.Click
        RaiseEvent ClickedRemoveUnit(Me, e)
    End Sub

    ''' <summary>
    ''' Returns the unit currently being displayed. 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Unit() As XmlEggrt.UnitsCDetailsDataType
        Get
            ' Returns the unit stored by Setup, including whatever Save, Calculate and the import
            ' have written into it.
            Return mSubpartCUnit
        End Get
    End Property


End Class
