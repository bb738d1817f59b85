' A user control that edits one Subpart D unit record, held in mSubpartDUnit. Setup stores the
' record and calls LoadDataIntoControls, which fills the text boxes and radio buttons and builds
' one tab per fuel. A single SubpartDFuelDetails1 control is moved onto whichever tab is selected
' and bound to the fuel at the same list index. Save copies the editable boxes back into the
' record and then saves that fuel control. While mLockoutSaveOperation is set, Save returns True
' without writing anything; reloads and imports set it. The import path takes the year from the
' start date and the ORIS and unit/stack/pipe ID from text boxes, finds or browses for quarterly
' XML files, adds fuels from them and then reloads every control.
Imports Lantarel.BreezeGHG.XmlEggrt
Imports Lantarel.Breeze.XmlEmissions

Public Class SubpartD
    Implements ISave

#Region "Data-level declarations"

    ''' <summary>
    ''' The record being edited. It is Nothing until Setup runs, and Save returns False in that
    ''' state.
    ''' </summary>
    Private mSubpartDUnit As UnitDDetailsDataType
    ''' <summary>
    ''' While True, Save returns True at once and copies nothing into the record.
    ''' LoadDataIntoControls(True) and ImportData set it, and their Finally blocks set it back to
    ''' False.
    ''' </summary>
    Private mLockoutSaveOperation As Boolean

#End Region

#Region "Events"

    ''' <summary>
    ''' These events are only raised here for the host to handle; this control neither removes the
    ''' unit nor displays the tables itself.
    ''' </summary>
    Public Event ClickedRemoveUnit(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ClickedDisplayTableA1(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ClickedDisplayTableC2(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "Public Sub-routines and Functions"


    Private Sub SubpartD_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Replaces the {ProductName} token in the label's designer text once, when the control
        ' loads.
        FindFilesLabel.Text = FindFilesLabel.Text.Replace("{ProductName}", My.Application.Info.ProductName)
    End Sub

    ''' <summary>
    ''' Loads with lockout off, so the tab rebuild inside LoadDataIntoControls lets the fuel control
    ''' save into whatever fuel it held before. Returns LoadDataIntoControls' result: False when an
    ''' exception was reported.
    ''' </summary>
    Public Function Setup(ByVal unit As UnitDDetailsDataType) As Boolean
        mSubpartDUnit = unit
        Dim result As Boolean
        result = LoadDataIntoControls(False)
        ' The scroll does not happen here; it runs on the timer's next tick, which turns the timer
        ' off, so it happens once per Setup.
        FixLayoutPanelPositionTimer.Enabled = True
        Return result
    End Function

    ''' <summary>
    ''' Copies the record into the controls and returns False after raising message -0025 if any
    ''' step throws. When lockoutSaveOperation is True, both this control and the fuel control
    ''' refuse to save during the refill. The Finally block resets both flags to False, not to the
    ''' values they had before.
    ''' </summary>
    Private Function LoadDataIntoControls(ByVal lockoutSaveOperation As Boolean) As Boolean
        If lockoutSaveOperation Then
            mLockoutSaveOperation = True
            SubpartDFuelDetails1.LockoutSaveOperation = True
        End If
        Try
            ' Unit name, unit type and CO2 methodology are displayed but never written back by
            ' Save.
            UspIDTextbox.Text = mSubpartDUnit.UnitIdentification.UnitName
            UnitDescriptionTextbox.Text = mSubpartDUnit.UnitIdentification.UnitDescription
            UnitTypeTextbox.Text = Lantarel.Common.General.Conversion.GetXmlEnumValue(mSubpartDUnit.UnitIdentification.UnitType.Value, True)
            UnitOrisTextbox.Text = mSubpartDUnit.PlantCode
            CO2MethodologyTextbox.Text = Lantarel.Common.General.Conversion.GetXmlEnumValue(mSubpartDUnit.Part75Methodology.Value, True)
            MethodologyStartDateTextbox.Text = mSubpartDUnit.TierMethodologyStartDate.Value
            MethodologyEndDateTextbox.Text = mSubpartDUnit.TierMethodologyEndDate.Value
            ' Any indicator value other than N shows Yes. Save likewise writes Y when neither
            ' button is checked, so Y is the default in both directions.
            Select Case mSubpartDUnit.isAcidRainProgramIndicator.Value
                Case IndicatorDataType.Y
                    ARPYesRadioButton.Checked = True
                Case IndicatorDataType.N
                    ARPNoRadioButton.Checked = True
                Case Else
                    ARPYesRadioButton.Checked = True
            End Select
            ' Fallback chain for the import ORIS: the saved import value, then the value
            ' GetOrisFromUnitDescription_ returns, then PlantCode. For example, with both of the
            ' first two empty, the plant code is shown.
            Part75ImportOrisTextbox.Text = mSubpartDUnit.P75ImportORIS_
            If String.IsNullOrEmpty(mSubpartDUnit.P75ImportORIS_) Then
                Part75ImportOrisTextbox.Text = mSubpartDUnit.GetOrisFromUnitDescription_()
                If String.IsNullOrEmpty(Part75ImportOrisTextbox.Text) Then
                    Part75ImportOrisTextbox.Text = mSubpartDUnit.PlantCode
                End If
            End If
            ' An empty saved import ID falls back to the unit name.
            Part75ImportUspIDTextbox.Text = mSubpartDUnit.P75ImportUspID_
            If String.IsNullOrEmpty(mSubpartDUnit.P75ImportUspID_) Then
                Part75ImportUspIDTextbox.Text = mSubpartDUnit.UnitIdentification.UnitName
            End If
            Part75ImportFolderTextbox.Text = mSubpartDUnit.P75ImportFileFolder_
            Part75ImportQ1XmlFileTextbox.Text = mSubpartDUnit.P75ImportQ1File_
            Part75ImportQ2XmlFileTextbox.Text = mSubpartDUnit.P75ImportQ2File_
            Part75ImportQ3XmlFileTextbox.Text = mSubpartDUnit.P75ImportQ3File_
            Part75ImportQ4XmlFileTextbox.Text = mSubpartDUnit.P75ImportQ4File_
            Part75TotalAnnualHeatInputTextbox.Text = mSubpartDUnit.UITotalAnnualHeatInput_
            ' GetValueOrDefault turns a missing calculated value into 0, so an uncalculated total
            ' shows as 0 rather than blank.
            TotalAnnualCO2ShortTonsTextbox.Text = mSubpartDUnit.AnnualCO2EmissionsMonitoredLocationShortTons.CalculatedValue_.GetValueOrDefault
            TotalAnnualBioCO2ShortTonsTextbox.Text = mSubpartDUnit.UIAnnualBiogenicCO2ShortTons_
            ShortTonsToMetricTonsDivisorTextbox.Text = mSubpartDUnit.UIShortToMetricTonsDivisor_
            TotalAnnualCO2MetricTonsTextbox.Text = mSubpartDUnit.AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue_.GetValueOrDefault
            TotalAnnualBioCO2MetricTonsTextbox.Text = mSubpartDUnit.AnnualCO2EmissionsAllBiomassFuelsCombined.CalculatedValue_.GetValueOrDefault

            ' Creates the G4 block when the methodology needs it. Save writes into this block
            ' whenever the methodology is APPENDIXGEQUATIONG4 and does not create it itself.
            If mSubpartDUnit.Part75Methodology.Value = Part75MethodologyList.APPENDIXGEQUATIONG4 AndAlso mSubpartDUnit.AppendixGEquationG4 Is Nothing Then
                mSubpartDUnit.AppendixGEquationG4 = New AppendixGEquationG4DataType
            End If

            ' Visibility follows whether the block exists, not the methodology, so a block present
            ' under another methodology is still shown. Save only writes it back under G4.
            Dim showG4Details As Boolean = (mSubpartDUnit.AppendixGEquationG4 IsNot Nothing)
            If showG4Details Then
                G4MissingFuelFlowHoursTextbox.Text = mSubpartDUnit.AppendixGEquationG4.OperatingHoursFuelFlowRate.Value
                G4MissingHHVHoursTextbox.Text = mSubpartDUnit.AppendixGEquationG4.OperatingHoursHHVSubstituted.Value
            Else
                G4MissingFuelFlowHoursTextbox.Text = Nothing
                G4MissingHHVHoursTextbox.Text = Nothing
            End If
            G4DetailsPanel.Visible = showG4Details
            G4MissingFuelFlowHoursTextbox.Enabled = showG4Details
            G4MissingFuelFlowHoursTextbox.ReadOnly = Not showG4Details
            G4MissingHHVHoursTextbox.Enabled = showG4Details
            G4MissingHHVHoursTextbox.ReadOnly = Not showG4Details

            ' Same rule as the G4 block: the CEMS block is created here for the CEM methodology,
            ' because Save writes into it without a null check.
            If mSubpartDUnit.Part75Methodology.Value = Part75MethodologyList.CEM AndAlso mSubpartDUnit.CEMSDetails Is Nothing Then
                mSubpartDUnit.CEMSDetails = New OperatingHoursDetailsDataType
            End If

            ' As with G4, the panel shows whenever the block exists, but Save writes these hours
            ' only under CEM.
            Dim showCEMSDetails As Boolean = (mSubpartDUnit.CEMSDetails IsNot Nothing)
            If showCEMSDetails Then
                CemsMissingCO2HoursTextbox.Text = mSubpartDUnit.CEMSDetails.OperatingHoursCO2ConcentrationSubstituted.Value
                CemsMissingFlowHoursTextbox.Text = mSubpartDUnit.CEMSDetails.OperatingHoursStackGasFlowRateSubstituted.Value
                CemsMissingMoistureHoursTextbox.Text = mSubpartDUnit.CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value
            Else
                CemsMissingCO2HoursTextbox.Text = Nothing
                CemsMissingFlowHoursTextbox.Text = Nothing
                CemsMissingMoistureHoursTextbox.Text = Nothing
            End If
            CemsDetailsPanel.Visible = showCEMSDetails
            CemsMissingCO2HoursTextbox.Enabled = showCEMSDetails
            CemsMissingCO2HoursTextbox.ReadOnly = Not showCEMSDetails
            CemsMissingFlowHoursTextbox.Enabled = showCEMSDetails
            CemsMissingFlowHoursTextbox.ReadOnly = Not showCEMSDetails
            CemsMissingMoistureHoursTextbox.Enabled = showCEMSDetails
            CemsMissingMoistureHoursTextbox.ReadOnly = Not showCEMSDetails

            ' Tabs are rebuilt from scratch as empty pages titled Fuel 1, Fuel 2 and so on. Tab
            ' index i always stands for ElectricityFuelDetails(i); the shared fuel control is the
            ' only content and is moved between pages.
            FuelDetailsTabControl.TabPages.Clear()
            FuelDetailsTabControl.Visible = False
            ' With no fuels, the tab control stays hidden and the handler is not called, so the
            ' fuel control is not rebound.
            If mSubpartDUnit.ElectricityFuelDetails.Count <> 0 Then
                FuelDetailsTabControl.Visible = True
                For Each fd As ElectricityFuelDetailsDataType In mSubpartDUnit.ElectricityFuelDetails
                    FuelDetailsTabControl.TabPages.Add(String.Format("Fuel {0}", FuelDetailsTabControl.TabPages.Count + 1))
                Next

                ' The handler is also called directly because the first added tab can already be
                ' selected. In that case setting the index to 0 changes nothing and raises no
                ' event, yet the fuel control still has to be bound.
                FuelDetailsTabControl.SelectedIndex = 0
                FuelDetailsTabControl_SelectedIndexChanged(FuelDetailsTabControl, New System.EventArgs())
            End If

        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0025", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        Finally
            If lockoutSaveOperation Then
                mLockoutSaveOperation = False
                SubpartDFuelDetails1.LockoutSaveOperation = False
            End If
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns True without writing while the lockout is set, and False when no record is loaded.
    ''' Otherwise it returns the fuel control's result, or False after raising message -0026 on an
    ''' exception.
    ''' </summary>
    Public Function Save() As Boolean Implements ISave.Save
        If mLockoutSaveOperation = True Then
            Return True
        End If
        If mSubpartDUnit Is Nothing Then
            Return False
        End If
        Dim result As Boolean = True
        Try
            mSubpartDUnit.UnitIdentification.UnitDescription = UnitDescriptionTextbox.Text
            mSubpartDUnit.PlantCode = UnitOrisTextbox.Text
            ' CType throws on text that is not a date. The exception goes to the Catch block, and
            ' fields assigned before this line stay written in the record.
            mSubpartDUnit.TierMethodologyStartDate.Value = CType(MethodologyStartDateTextbox.Text, DateTime)
            mSubpartDUnit.TierMethodologyEndDate.Value = CType(MethodologyEndDateTextbox.Text, DateTime)
            If ARPYesRadioButton.Checked Then
                mSubpartDUnit.isAcidRainProgramIndicator.Value = IndicatorDataType.Y
            ElseIf ARPNoRadioButton.Checked Then
                mSubpartDUnit.isAcidRainProgramIndicator.Value = IndicatorDataType.N
            Else
                mSubpartDUnit.isAcidRainProgramIndicator.Value = IndicatorDataType.Y
            End If
            mSubpartDUnit.P75ImportORIS_ = Part75ImportOrisTextbox.Text
            mSubpartDUnit.P75ImportUspID_ = Part75ImportUspIDTextbox.Text
            mSubpartDUnit.P75ImportFileFolder_ = Part75ImportFolderTextbox.Text
            mSubpartDUnit.P75ImportQ1File_ = Part75ImportQ1XmlFileTextbox.Text
            mSubpartDUnit.P75ImportQ2File_ = Part75ImportQ2XmlFileTextbox.Text
            mSubpartDUnit.P75ImportQ3File_ = Part75ImportQ3XmlFileTextbox.Text
            mSubpartDUnit.P75ImportQ4File_ = Part75ImportQ4XmlFileTextbox.Text
            mSubpartDUnit.UITotalAnnualHeatInput_ = Part75TotalAnnualHeatInputTextbox.Text
            ' Each save stamps the unit of measure: short tons for the first total, metric tons
            ' for the other two.
            mSubpartDUnit.AnnualCO2EmissionsMonitoredLocationShortTons.CalculatedValue = TotalAnnualCO2ShortTonsTextbox.Text
            mSubpartDUnit.AnnualCO2EmissionsMonitoredLocationShortTons.massUOM = massUOM.ST
            mSubpartDUnit.UIAnnualBiogenicCO2ShortTons_ = TotalAnnualBioCO2ShortTonsTextbox.Text
            mSubpartDUnit.AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue = TotalAnnualCO2MetricTonsTextbox.Text
            mSubpartDUnit.AnnualCO2EmissionsMonitoredLocationMetricTons.massUOM = massUOM.MT
            mSubpartDUnit.AnnualCO2EmissionsAllBiomassFuelsCombined.CalculatedValue = TotalAnnualBioCO2MetricTonsTextbox.Text
            mSubpartDUnit.AnnualCO2EmissionsAllBiomassFuelsCombined.massUOM = massUOM.MT

            ' Relies on LoadDataIntoControls having created AppendixGEquationG4 for this
            ' methodology.
            If mSubpartDUnit.Part75Methodology.Value = Part75MethodologyList.APPENDIXGEQUATIONG4 Then
                mSubpartDUnit.AppendixGEquationG4.OperatingHoursFuelFlowRate.Value = G4MissingFuelFlowHoursTextbox.Text
                mSubpartDUnit.AppendixGEquationG4.OperatingHoursHHVSubstituted.Value = G4MissingHHVHoursTextbox.Text
            End If
            ' Relies on LoadDataIntoControls having created CEMSDetails for this methodology.
            If mSubpartDUnit.Part75Methodology.Value = Part75MethodologyList.CEM Then
                mSubpartDUnit.CEMSDetails.OperatingHoursCO2ConcentrationSubstituted.Value = CemsMissingCO2HoursTextbox.Text
                mSubpartDUnit.CEMSDetails.OperatingHoursStackGasFlowRateSubstituted.Value = CemsMissingFlowHoursTextbox.Text
                mSubpartDUnit.CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value = CemsMissingMoistureHoursTextbox.Text
            End If

            ' The fuel control saves the fuel it is currently bound to, and its result decides the
            ' overall result.
            result = result And Me.SubpartDFuelDetails1.Save()

        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0026", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Saves the fuel control into the fuel it currently holds, then moves it onto the selected tab
    ''' and binds it to the fuel at the same index. The save has to come first, or edits to the
    ''' previous fuel are lost. It does nothing in the designer; errors are reported as -0029 and
    ''' swallowed.
    ''' </summary>
    Private Sub FuelDetailsTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FuelDetailsTabControl.SelectedIndexChanged
        If Me.DesignMode Then Return
        Try
            Me.SubpartDFuelDetails1.Save()
            If Me.FuelDetailsTabControl.SelectedTab IsNot Nothing Then
                SubpartDFuelDetails1.Parent = FuelDetailsTabControl.SelectedTab
                ' The index match holds because tabs and list entries are only ever added and
                ' removed together, by AddFuel and the remove handler.
                Me.SubpartDFuelDetails1.Setup(Me.mSubpartDUnit.ElectricityFuelDetails(Me.FuelDetailsTabControl.SelectedIndex))
            End If
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0029", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try
    End Sub

    ''' <summary>
    ''' The button goes through AddFuel, which ImportData also calls.
    ''' </summary>
    Private Sub AddFuelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddFuelButton.Click
        AddFuel()

    End Sub

    ''' <summary>
    ''' Saves the current fuel, appends a new empty fuel record and adds a matching tab titled with
    ''' the new tab count, then selects it. For example, with two tabs the new tab is Fuel 3 at
    ''' index 2 and is bound to list entry 2. Errors are reported as -0030.
    ''' </summary>
    Private Sub AddFuel()
        Try
            Me.SubpartDFuelDetails1.Save()
            Dim fd As New ElectricityFuelDetailsDataType
            Me.mSubpartDUnit.ElectricityFuelDetails.Add(fd)
            FuelDetailsTabControl.Visible = True
            FuelDetailsTabControl.TabPages.Add(String.Format("Fuel {0}", FuelDetailsTabControl.TabPages.Count + 1))
            FuelDetailsTabControl.SelectedIndex = FuelDetailsTabControl.TabPages.Count - 1
            ' Called directly for the case where the new first tab is already selected and setting
            ' SelectedIndex raised no event.
            FuelDetailsTabControl_SelectedIndexChanged(FuelDetailsTabControl, New System.EventArgs())
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0030", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Removes, by reference, the fuel the fuel control is bound to, which is the one shown on the
    ''' selected tab, and then that tab. The list and the tabs stay the same length. The tab control
    ''' is hidden when no tabs remain; errors are reported as -0031.
    ''' </summary>
    Private Sub RemoveFuelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveFuelButton.Click
        Try
            Me.SubpartDFuelDetails1.Save()
            If Me.FuelDetailsTabControl.SelectedTab IsNot Nothing Then
                If Me.SubpartDFuelDetails1.FuelDetails IsNot Nothing Then
                    Me.mSubpartDUnit.ElectricityFuelDetails.Remove(Me.SubpartDFuelDetails1.FuelDetails)
                End If
                Me.FuelDetailsTabControl.TabPages.Remove(Me.FuelDetailsTabControl.SelectedTab)
                If Me.FuelDetailsTabControl.TabPages.Count = 0 Then
                    Me.FuelDetailsTabControl.Visible = False
                End If
            End If
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0031", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try
    End Sub


    ''' <summary>
    ''' Turns itself off first so the scroll into view runs only once per Setup.
    ''' </summary>
    Private Sub FixLayoutPanelPositionTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FixLayoutPanelPositionTimer.Tick
        FixLayoutPanelPositionTimer.Enabled = False
        Me.FlowLayoutPanel1.ScrollControlIntoView(UnitInfoPanel)
    End Sub

    ''' <summary>
    ''' Saves first and stops if Save fails. If the record cannot calculate, a message is shown, but
    ''' the reload still runs. The reload uses lockout so the refill cannot write the refreshed
    ''' boxes back.
    ''' </summary>
    Private Sub CalculateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CalculateButton.Click
        If Not Save() Then
            Return
        End If

        If mSubpartDUnit Is Nothing OrElse Not mSubpartDUnit.Calculate_() Then
            MsgBox("Can't calculate emission values. Make sure all the inputs have been filled in.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End If
        LoadDataIntoControls(True)
    End Sub

#End Region

#Region "Part 75 XML Emission File Importing"

    ''' <summary>
    ''' Browsing requires a valid methodology start date; GetSelectedYear shows its own message and
    ''' returns 0 otherwise. The year and quarter only go into the dialog title, and Cancel leaves
    ''' the text box unchanged.
    ''' </summary>
    Private Sub BrowseForPart75XmlEmissionFile(ByVal filenameTextbox As TextBox, ByVal quarter As Integer)
        Dim year As String = GetSelectedYear()
        If year = 0 Then
            Return
        End If
        OpenFileDialog1.Title = String.Format("Select {0} Q{1} Part 75 XML emission file", year, quarter)
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            filenameTextbox.Text = OpenFileDialog1.FileName
        End If
    End Sub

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
    ''' The year comes from the start date alone; the end date is not checked. Callers treat 0 as
    ''' "stop", and the message box is shown whenever the text is not a date.
    ''' </summary>
    Private Function GetSelectedYear(Optional ByVal popupMsgBoxIfInvalidDate As Boolean = True) As Integer
        If Not IsDate(MethodologyStartDateTextbox.Text) Then
            MsgBox("Enter the methodology start/end dates.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Return 0
        End If
        Return CDate(MethodologyStartDateTextbox.Text).Year
    End Function

    ''' <summary>
    ''' Checks run in order (year, then ORIS and unit/stack/pipe ID), and each failure shows a
    ''' message and stops. The search itself runs in the folder from the folder text box. The wait
    ''' cursor is restored in Finally, including on an exception, which is reported as -0059.
    ''' </summary>
    Private Sub FindPart75XmlEmissionFiles()
        Dim year As Integer
        Dim oris As String
        Dim uspid As String
        Dim xmlFolder As String

        Try
            year = GetSelectedYear()
            If year = 0 Then
                Return
            End If


            oris = Nothing
            uspid = Nothing
            If Not GetOrisAndUspID(oris, uspid) Then
                Return
            End If

            xmlFolder = Part75ImportFolderTextbox.Text

            ' The four boxes are cleared before the search, so after an error or an empty result
            ' they stay blank rather than keeping earlier names.
            Part75ImportQ1XmlFileTextbox.Text = Nothing
            Part75ImportQ2XmlFileTextbox.Text = Nothing
            Part75ImportQ3XmlFileTextbox.Text = Nothing
            Part75ImportQ4XmlFileTextbox.Text = Nothing
            Cursor.Current = Cursors.WaitCursor
            Dim result As IDictionary(Of Integer, String)
            result = Part75XmlImportFunctions.FindEmissionFileNamesForYear(oris, uspid, year, xmlFolder)
            ' Nothing and an empty dictionary show different messages: a failed search versus no
            ' matching files.
            If result Is Nothing Then
                MsgBox("Can't find Part 75 XML emission files.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Return
            End If
            If result.Count = 0 Then
                MsgBox(String.Format("No files were found for ORIS {0}, unit/stack/pipe {1}, year {2}.", oris, uspid, year), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Return
            End If
            ' Keys are quarter numbers; any key outside 1 to 4 is ignored, and quarters with no
            ' file keep a blank box.
            For Each qtr As Integer In result.Keys
                Select Case qtr
                    Case 1
                        Part75ImportQ1XmlFileTextbox.Text = result.Item(qtr)
                    Case 2
                        Part75ImportQ2XmlFileTextbox.Text = result.Item(qtr)
                    Case 3
                        Part75ImportQ3XmlFileTextbox.Text = result.Item(qtr)
                    Case 4
                        Part75ImportQ4XmlFileTextbox.Text = result.Item(qtr)
                End Select
            Next
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0059", String.Format("An error occurred. {0}", ex.Message), ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub


    Private Sub ImportDataButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportDataButton.Click
        ImportData()
    End Sub

    ''' <summary>
    ''' Validates the inputs, saves, optionally deletes the existing fuels, then reads totals from
    ''' one quarterly file and per-fuel data from all four. It fills the record directly and finally
    ''' reloads every control from it. Errors are reported as -0057.
    ''' </summary>
    Private Sub ImportData()
        Dim year As Integer
        Dim oris As String
        Dim uspid As String
        Dim xmlFile As String
        Try
            year = GetSelectedYear()
            If year = 0 Then
                Return
            End If

            oris = Nothing
            uspid = Nothing
            If Not GetOrisAndUspID(oris, uspid) Then
                Return
            End If


            ' Picks the latest quarter that has a file: Q4, else Q3, else Q2, else Q1. For
            ' example, with Q4 blank and Q3 set, the Q3 file supplies the summary values.
            xmlFile = Part75ImportQ4XmlFileTextbox.Text
            If String.IsNullOrEmpty(xmlFile) Then
                xmlFile = Part75ImportQ3XmlFileTextbox.Text
                If String.IsNullOrEmpty(xmlFile) Then
                    xmlFile = Part75ImportQ2XmlFileTextbox.Text
                    If String.IsNullOrEmpty(xmlFile) Then
                        xmlFile = Part75ImportQ1XmlFileTextbox.Text
                        If String.IsNullOrEmpty(xmlFile) Then
                            MsgBox("Locate the Part 75 XML emission files before importing data.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            Return
                        End If
                    End If
                End If
            End If


            ' Captures the user's current edits before the import overwrites the record; Save's
            ' result is not checked. ClearDataBeforeImport must follow it, because Save reads the
            ' boxes that ClearDataBeforeImport empties.
            Save()
            ClearDataBeforeImport()

            Cursor.Current = Cursors.WaitCursor
            ' From here until the Finally block, any Save call on this control returns without
            ' copying the now-stale text boxes over the imported values.
            mLockoutSaveOperation = True

            Dim summaryValue As IDictionary(Of SummaryValueParameterCodeType, System.Nullable(Of Decimal))
            ' Each value found is rounded to one decimal with Decimal.Round's default
            ' midpoint-to-even rule, and a missing value becomes 0. For example, 1234.25 is stored
            ' as 1234.2 and 1234.35 as 1234.4.
            summaryValue = Part75XmlImportFunctions.GetECMPSSummaryValues(oris, uspid, xmlFile)
            Dim foundCO2 As Boolean = False
            Dim foundCO2Bio As Boolean = False
            Dim foundHeatInput As Boolean = False
            For Each code As SummaryValueParameterCodeType In summaryValue.Keys
                Select Case code
                    Case SummaryValueParameterCodeType.co2
                        foundCO2 = True
                        mSubpartDUnit.AnnualCO2EmissionsMonitoredLocationShortTons.CalculatedValue = Decimal.Round(summaryValue.Item(code).GetValueOrDefault(), 1)
                    Case SummaryValueParameterCodeType.co2bio
                        foundCO2Bio = True
                        mSubpartDUnit.AnnualCO2EmissionsAllBiomassFuelsCombined.CalculatedValue = Decimal.Round(summaryValue.Item(code).GetValueOrDefault(), 1)
                    Case SummaryValueParameterCodeType.hi
                        foundHeatInput = True
                        mSubpartDUnit.UITotalAnnualHeatInput_ = Decimal.Round(summaryValue.Item(code).GetValueOrDefault(), 1)
                End Select
            Next
            ' Without a CO2 value the import stops after a message box and log entry -0061. Fuels
            ' already deleted by ClearDataBeforeImport stay deleted, and the reload shows the
            ' record as it now stands.
            If Not foundCO2 Then
                MsgBox("Could not find CO2 SummaryValueData in the XML emissions file. This unit does not report CO2 mass for Part 75, so you cannot use 98 Subpart D to determine GHG emissions.", MsgBoxStyle.Critical, My.Application.Info.ProductName)
                Lantarel.Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0061", String.Format("Did not find CO2 SummaryValueData for ORIS {0}, unit/stack/pipe ID {1} in '{2}'", oris, uspid, xmlFile))
                LoadDataIntoControls(True)
                Return
            End If

            Dim summaryFuels As Part75XmlImportFunctions.GHGFuelSummaryDictionary
            ' Unlike the summary values, fuel data is gathered from all four quarter boxes, blank
            ' ones included.
            summaryFuels = Part75XmlImportFunctions.GetGHGFuelSummaries(oris, uspid,
                                Part75ImportQ1XmlFileTextbox.Text,
                                Part75ImportQ2XmlFileTextbox.Text,
                                Part75ImportQ3XmlFileTextbox.Text,
                                Part75ImportQ4XmlFileTextbox.Text
                                )
            If summaryFuels Is Nothing Then
                Lantarel.Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Warning, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0062", String.Format("Did not find any fuel data for ORIS {0}, unit/stack/pipe ID {1}", oris, uspid))
            Else
                For Each fuelCode As String In summaryFuels.Keys
                    ' Locking the fuel control makes AddFuel's saves write nothing into the
                    ' previously bound fuel while the new tab is added and bound.
                    SubpartDFuelDetails1.LockoutSaveOperation = True
                    AddFuel()
                    SubpartDFuelDetails1.LockoutSaveOperation = False
                    Dim fd As New ElectricityFuelDetailsDataType
                    ' AddFuel appended the new fuel, so the last list entry is the one just bound
                    ' to the new tab. Its fields are filled after binding, and the final reload
                    ' shows them.
                    fd = mSubpartDUnit.ElectricityFuelDetails(mSubpartDUnit.ElectricityFuelDetails.Count - 1)
                    Dim gfd As Part75XmlImportFunctions.GHGFuelSummaryDictionary.GHGFuelData = summaryFuels(fuelCode)
                    fd.P75FuelCode_ = fuelCode
                    Dim ghgFuelType As SPCFuelList = Part75FuelCodeTranslator.GetGhgFuelTypeForP75FuelCode(fuelCode)
                    fd.FuelType.Value = ghgFuelType
                    fd.TotalHeatCombustionInput = gfd.HITotal
                    fd.P75AnnualCO2Tons_ = gfd.CO2Total
                    ' Default CH4 and N2O factors come from the mapped GHG fuel type.
                    ' GetValueOrDefault stores 0 when there is no default for that type.
                    fd.UICH4EmissionFactor_ = DefaultEmissionFactors.GetDefaultCH4EmissionFactor(ghgFuelType, True).GetValueOrDefault()
                    fd.UIN2OEmissionFactor_ = DefaultEmissionFactors.GetDefaultN2OEmissionFactor(ghgFuelType).GetValueOrDefault()
                Next
                ' The G4 hour counts are filled only when fuel summaries were found; the block is
                ' created here if it is missing.
                If mSubpartDUnit.Part75Methodology.Value = Part75MethodologyList.APPENDIXGEQUATIONG4 Then
                    If mSubpartDUnit.AppendixGEquationG4 Is Nothing Then
                        mSubpartDUnit.AppendixGEquationG4 = New AppendixGEquationG4DataType
                    End If
                    mSubpartDUnit.AppendixGEquationG4.OperatingHoursFuelFlowRate.Value = summaryFuels.InvalidFuelHourCount
                    mSubpartDUnit.AppendixGEquationG4.OperatingHoursHHVSubstituted.Value = summaryFuels.InvalidGCVHourCount
                End If
            End If

            ' CEMS hour counts are taken from the quarterly files whether or not fuel data was
            ' found.
            If mSubpartDUnit.Part75Methodology.Value = Part75MethodologyList.CEM Then
                If mSubpartDUnit.CEMSDetails Is Nothing Then
                    mSubpartDUnit.CEMSDetails = New OperatingHoursDetailsDataType
                End If
                Dim cemsSummary As Part75XmlImportFunctions.GHGCEMSSummary
                cemsSummary = Part75XmlImportFunctions.GetGHGCEMSSummary(oris, uspid,
                                    Part75ImportQ1XmlFileTextbox.Text,
                                    Part75ImportQ2XmlFileTextbox.Text,
                                    Part75ImportQ3XmlFileTextbox.Text,
                                    Part75ImportQ4XmlFileTextbox.Text
                                    )
                mSubpartDUnit.CEMSDetails.OperatingHoursCO2ConcentrationSubstituted.Value = cemsSummary.InvalidCO2Count
                mSubpartDUnit.CEMSDetails.OperatingHoursStackGasFlowRateSubstituted.Value = cemsSummary.InvalidStackFlowCount
                ' Without moisture data, the moisture hours are set to Nothing instead of a count.
                If cemsSummary.FoundH2OData Then
                    mSubpartDUnit.CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value = cemsSummary.InvalidH2OCount
                Else
                    mSubpartDUnit.CEMSDetails.OperatingHoursStackGasMoistureContentSubstituted.Value = Nothing
                End If

                ' With no fuel summaries, a single placeholder fuel is added with code "??". Its
                ' fuel type comes from the average Fc factor, and its heat input and CO2 come from
                ' the CEMS totals. It has no CH4 or N2O factors.
                If summaryFuels Is Nothing OrElse summaryFuels.Count = 0 Then

                    SubpartDFuelDetails1.LockoutSaveOperation = True
                    AddFuel()
                    SubpartDFuelDetails1.LockoutSaveOperation = False
                    Dim fd As New ElectricityFuelDetailsDataType
                    fd = mSubpartDUnit.ElectricityFuelDetails(mSubpartDUnit.ElectricityFuelDetails.Count - 1)
                    fd.P75FuelCode_ = "??"
                    fd.FuelType.Value = Part75FcFactorTranslator.GetGhgFuelTypeForP75FcFactor(cemsSummary.AverageFcFactor)
                    fd.TotalHeatCombustionInput = cemsSummary.HITotal
                    fd.P75AnnualCO2Tons_ = cemsSummary.CO2Total
                    fd.UICH4EmissionFactor_ = Nothing
                    fd.UIN2OEmissionFactor_ = Nothing

                End If

            End If


            ' The flag is cleared before the reload, which sets it again for the refill and clears
            ' it in its own Finally block.
            mLockoutSaveOperation = False
            LoadDataIntoControls(True)

        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0057", String.Format("An error occurred. {0}", ex.Message), ex)
        Finally
            mLockoutSaveOperation = False
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Returns False after a message when the ORIS box is empty or not numeric, or the
    ''' unit/stack/pipe box is empty. The values are trimmed only after the checks, so an ID of
    ''' spaces alone passes and comes back empty.
    ''' </summary>
    Private Function GetOrisAndUspID(ByRef oris As String, ByRef uspid As String) As Boolean

        oris = Part75ImportOrisTextbox.Text
        If String.IsNullOrEmpty(oris) OrElse Not IsNumeric(oris) Then
            MsgBox("Enter the ORIS code.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Return False
        End If
        oris = oris.Trim

        uspid = Part75ImportUspIDTextbox.Text
        If String.IsNullOrEmpty(uspid) Then
            MsgBox("Enter the unit/stack/pipe ID.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Return False
        End If
        uspid = uspid.Trim

        Return True
    End Function

    ''' <summary>
    ''' A Yes answer deletes every fuel; No keeps them, and the imported fuels are added after them.
    ''' In both cases only the total and hour boxes are emptied, not the record fields behind them.
    ''' </summary>
    Private Sub ClearDataBeforeImport()
        Dim deleteExistingFuels As Boolean
        Dim msg = "Do you want to delete and reload the fuel definitions?" & vbNewLine & vbNewLine &
                  "Click Yes to delete the existing definitions." & vbNewLine &
                  "Click No to create new fuel definitions."
        deleteExistingFuels = False
        If MsgBox(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Application.Info.ProductName) = MsgBoxResult.Yes Then
            deleteExistingFuels = True
        End If

        If deleteExistingFuels Then
            ' Each pass removes the fuel bound to the fuel control together with the selected tab,
            ' so the count drops by one per pass until the list is empty.
            While mSubpartDUnit.ElectricityFuelDetails.Count <> 0
                RemoveFuelButton_Click(RemoveFuelButton, New System.EventArgs)
            End While
        End If

        TotalAnnualCO2ShortTonsTextbox.Text = Nothing
        TotalAnnualBioCO2ShortTonsTextbox.Text = Nothing
        TotalAnnualCO2MetricTonsTextbox.Text = Nothing
        TotalAnnualBioCO2MetricTonsTextbox.Text = Nothing
        G4MissingFuelFlowHoursTextbox.Text = Nothing
        G4MissingHHVHoursTextbox.Text = Nothing
        CemsMissingCO2HoursTextbox.Text = Nothing
        CemsMissingFlowHoursTextbox.Text = Nothing
        CemsMissingMoistureHoursTextbox.Text = Nothing
    End Sub

    ''' <summary>
    ''' Cancelling the dialog leaves the folder box unchanged.
    ''' </summary>
    Private Sub FolderBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderBrowseButton.Click
        Dim path As String = Nothing
        FolderBrowserDialog1.Description = "Select folder with Part 75 XML emission files"
        If FolderBrowserDialog1.ShowDialog <> Windows.Forms.DialogResult.OK Then Return
        Part75ImportFolderTextbox.Text = FolderBrowserDialog1.SelectedPath
    End Sub

#End Region

#Region "Delegated event function for contained controls"

    ''' <summary>
    ''' Forwards the fuel control's requests with this control as the sender and the original event
    ''' arguments.
    ''' </summary>
    Private Sub SubpartDFuelDetails1_ClickedDisplayTableA1(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubpartDFuelDetails1.ClickedDisplayTableA1
        RaiseEvent ClickedDisplayTableA1(Me, e)
    End Sub

    Private Sub SubpartDFuelDetails1_ClickedDisplayTableC2(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubpartDFuelDetails1.ClickedDisplayTableC2
        RaiseEvent ClickedDisplayTableC2(Me, e)
    End Sub

    Private Sub RemoveUnitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveUnitButton.Click
        RaiseEvent ClickedRemoveUnit(Me, e)
    End Sub

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Returns Nothing until Setup has been called.
    ''' </summary>
    Public ReadOnly Property Unit() As UnitDDetailsDataType
        Get
            Return mSubpartDUnit
        End Get
    End Property


#End Region

End Class
