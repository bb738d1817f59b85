' A user control that edits one electricity fuel details record in place: Setup stores the
' caller's record and copies its values into the controls, and Save writes the controls back into
' that same object. The Load handler fills the fuel type combo box with every value of the fuel
' list enumeration and shows the default warming potentials. Setup depends on that list already
' being filled, because restoring the stored fuel type searches the combo box items. Choosing a
' fuel type resets the emission factors and biogenic flag to defaults, and the link labels raise
' events so the host can show reference tables.
Imports System.Reflection

Public Class SubpartDFuelDetails
    Implements ISave

    ''' <summary>
    ''' Combo box entry pairing a fuel enumeration value, stored as an integer, with its display
    ''' text. Save, the selection handler and SelectFuelTypeInCombobox all cast items to this type,
    ''' so the fuel combo box must hold nothing else.
    ''' </summary>
    Public Class SimpleComboboxItem
        Public Property Value() As Integer
        Public Property Description() As String
    End Class

#Region "Members"
    ''' <summary>
    ''' Record being edited. Only Setup assigns it, and Save returns False while it is Nothing.
    ''' </summary>
    Private mFuelDetails As XmlEggrt.ElectricityFuelDetailsDataType
    ''' <summary>
    ''' When True, Save returns success without writing anything to the record.
    ''' </summary>
    Public Property LockoutSaveOperation As Boolean
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised by the link label handlers at the end of the class, with this control as sender. The
    ''' host decides what to display.
    ''' </summary>
    Public Event ClickedDisplayTableA1(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event ClickedDisplayTableC2(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

#Region "Properties"
    Public ReadOnly Property FuelDetails() As XmlEggrt.ElectricityFuelDetailsDataType
        Get
            Return mFuelDetails
        End Get
    End Property
#End Region

#Region "User Control Methods"
    Private Sub SubpartDFuelDetails_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' The labels should be visible as long as we're collecting GHG data reported in Part 98 for RY2012.
        Dim isRY2012RelatedLabelsVisible = DateTime.Now.Year <= 2013
        RY2012Asterisk.Visible = isRY2012RelatedLabelsVisible
        RY2012Note.Visible = isRY2012RelatedLabelsVisible
        ' Defaults only. LoadDataIntoControls later replaces both multipliers with the values
        ' stored in the record.
        CH4toCO2eMultiplerTextbox.Text = XmlEggrt.DefaultGlobalWarmingPotentials.CH4
        N2OtoCO2eMultiplerTextbox.Text = XmlEggrt.DefaultGlobalWarmingPotentials.N2O
        PopulateGHGFuelTypeCombobox()
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Setup this user control.
    ''' </summary>
    Public Function Setup(ByVal fuelDetails As XmlEggrt.ElectricityFuelDetailsDataType) As Boolean
        ' The reference is kept rather than copied, so a later Save writes straight into the
        ' caller's object.
        mFuelDetails = fuelDetails
        Return LoadDataIntoControls()
    End Function
#End Region

#Region "Private Methods"
    Private Function LoadDataIntoControls() As Boolean
        Try
            ' This must run first. Changing SelectedIndex fires
            ' FuelTypeCombobox_SelectedIndexChanged, which overwrites the emission factors and the
            ' biogenic flag with defaults. The lines below then restore the record's own values.
            ' If the stored type has no matching item, the current selection is left as it is.
            SelectFuelTypeInCombobox(mFuelDetails.FuelType.Value)
            If Not IsNothing(mFuelDetails.OtherFuelName) AndAlso Not String.IsNullOrEmpty(mFuelDetails.OtherFuelName.Value) Then
                OtherFuelNameTextbox.Text = mFuelDetails.OtherFuelName.Value
            Else
                OtherFuelNameTextbox.Text = Nothing
            End If
            If Not IsNothing(mFuelDetails.BlendFuelName) AndAlso Not String.IsNullOrEmpty(mFuelDetails.BlendFuelName.Value) Then
                BlendFuelNameTextbox.Text = mFuelDetails.BlendFuelName.Value
            Else
                BlendFuelNameTextbox.Text = Nothing
            End If
            IsBiogenicFuelCheckbox.Checked = mFuelDetails.IsBiogenicFuel_
            ' Cleared first, so a record without a calculated value shows an empty box instead of
            ' the previous record's number.
            AnnualCH4CO2eTextbox.Text = Nothing
            Dim annualCH4CO2e = mFuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue_
            If annualCH4CO2e.HasValue() Then AnnualCH4CO2eTextbox.Text = annualCH4CO2e
            AnnualN2OCO2eTextbox.Text = Nothing
            Dim annualN2OCO2e = mFuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue_
            If annualN2OCO2e.HasValue() Then AnnualN2OCO2eTextbox.Text = annualN2OCO2e


            Part75FuelCodeTextbox.Text = mFuelDetails.P75FuelCode_
            Part75AnnualHeatInputTextbox.Text = mFuelDetails.TotalHeatCombustionInput
            Part75AnnualCO2Textbox.Text = mFuelDetails.P75AnnualCO2Tons_
            ShortTonsToMetricTonsDivisorTextbox.Text = mFuelDetails.UIShortToMetricTonsDivisor_
            AnnualCO2MetricTonsTextbox.Text = mFuelDetails.UIAnnualCO2MetricTons_
            ' One of the two radio buttons is always checked here. Save reads only the Yes button
            ' back.
            If mFuelDetails.UICalculateCH4AndN2O_ Then
                CalcCH4andN2OYesRadioButton.Checked = True
            Else
                CalcCH4andN2ONoRadioButton.Checked = True
            End If
            CH4EmissionFactorTextbox.Text = mFuelDetails.UICH4EmissionFactor_
            CH4AnnualEmissionsTextbox.Text = mFuelDetails.UICH4AnnualTons_
            CH4toCO2eMultiplerTextbox.Text = mFuelDetails.UICH4toCO2eMultiplier_
            N2OEmissionFactorTextbox.Text = mFuelDetails.UIN2OEmissionFactor_
            N2OAnnualEmissionsTextbox.Text = mFuelDetails.UIN2OAnnualTons_
            N2OtoCO2eMultiplerTextbox.Text = mFuelDetails.UIN2OtoCO2eMultiplier_
        Catch ex As Exception
            ' The error is reported with code 0027 and the method returns False. Controls set
            ' before the failure keep their new values.
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, [Assembly].GetExecutingAssembly.GetName.Name & "-" & "0027", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Public Methods"
    Public Function Save() As Boolean Implements ISave.Save
        ' A locked save counts as success, so callers continue as if the data had been written.
        If Me.LockoutSaveOperation Then Return True
        ' Nothing was set up to receive the values, so this is reported as a failure.
        If IsNothing(mFuelDetails) Then Return False

        Try
            If FuelTypeCombobox.SelectedItem IsNot Nothing Then
                mFuelDetails.FuelType.Value = CType(CType(FuelTypeCombobox.SelectedItem, SimpleComboboxItem).Value, XmlEggrt.SPCFuelList)
            Else
                ' With no selection, the record stores the blank fuel value instead of keeping its
                ' previous fuel.
                mFuelDetails.FuelType.Value = XmlEggrt.SPCFuelList.blank
            End If
            ' Empty text removes the element rather than storing an empty name. This matches
            ' LoadDataIntoControls, which treats an empty value as absent.
            If String.IsNullOrEmpty(OtherFuelNameTextbox.Text) Then mFuelDetails.OtherFuelName = Nothing Else mFuelDetails.OtherFuelName = New XmlEggrt.ElectricityFuelDetailsDataTypeOtherFuelName With {.Value = OtherFuelNameTextbox.Text}
            If String.IsNullOrEmpty(BlendFuelNameTextbox.Text) Then mFuelDetails.BlendFuelName = Nothing Else mFuelDetails.BlendFuelName = New XmlEggrt.ElectricityFuelDetailsDataTypeBlendFuelName With {.Value = BlendFuelNameTextbox.Text}
            mFuelDetails.IsBiogenicFuel_ = IsBiogenicFuelCheckbox.Checked
            mFuelDetails.UICalculateCH4AndN2O_ = CalcCH4andN2OYesRadioButton.Checked
            mFuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue = AnnualCH4CO2eTextbox.Text
            ' The unit is set to short tons on every save, whatever unit the record held before.
            mFuelDetails.CH4EmissionsCO2Equivalent.massUOM = XmlEggrt.massUOM.Item_short_ton
            mFuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue = AnnualN2OCO2eTextbox.Text
            mFuelDetails.N2OEmissionsCO2Equivalent.massUOM = XmlEggrt.massUOM.Item_short_ton


            ' Fields are written one by one into the live record. If an exception occurs partway,
            ' the earlier fields stay changed even though Save returns False.
            mFuelDetails.P75FuelCode_ = Part75FuelCodeTextbox.Text
            mFuelDetails.TotalHeatCombustionInput = Part75AnnualHeatInputTextbox.Text
            mFuelDetails.P75AnnualCO2Tons_ = Part75AnnualCO2Textbox.Text
            mFuelDetails.UIShortToMetricTonsDivisor_ = ShortTonsToMetricTonsDivisorTextbox.Text
            mFuelDetails.UIAnnualCO2MetricTons_ = AnnualCO2MetricTonsTextbox.Text
            mFuelDetails.UICH4EmissionFactor_ = CH4EmissionFactorTextbox.Text
            mFuelDetails.UICH4AnnualTons_ = CH4AnnualEmissionsTextbox.Text
            mFuelDetails.UICH4toCO2eMultiplier_ = CH4toCO2eMultiplerTextbox.Text
            mFuelDetails.UIN2OEmissionFactor_ = N2OEmissionFactorTextbox.Text
            mFuelDetails.UIN2OAnnualTons_ = N2OAnnualEmissionsTextbox.Text
            mFuelDetails.UIN2OtoCO2eMultiplier_ = N2OtoCO2eMultiplerTextbox.Text
        Catch ex As Exception
            ' Same reporting as on load, but with code 0028.
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, [Assembly].GetExecutingAssembly.GetName.Name & "-" & "0028", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "Private Methods"
    Private Sub PopulateGHGFuelTypeCombobox()
        ' Clearing first means a repeated Load would not duplicate entries. Each enumeration value
        ' gets one item, with its XML name as the text.
        FuelTypeCombobox.Items.Clear()
        For Each fuelType As XmlEggrt.SPCFuelList In [Enum].GetValues(GetType(XmlEggrt.SPCFuelList))
            FuelTypeCombobox.Items.Add(New SimpleComboboxItem With {.Value = CInt(fuelType), .Description = Common.General.Conversion.GetXmlEnumValue(fuelType, True)})
        Next
    End Sub

    ''' <summary>
    ''' When the user selects the GHG Fuel Type, set the CH4 and N2O emission factor based on the defaults.
    ''' </summary>
    Private Sub FuelTypeCombobox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles FuelTypeCombobox.SelectedIndexChanged
        ' Cleared before the lookup, so a fuel with no default factor leaves the box empty.
        ' Likewise, the biogenic flag is unchecked unless the lookup marks the fuel as biogenic.
        CH4EmissionFactorTextbox.Text = Nothing
        N2OEmissionFactorTextbox.Text = Nothing
        IsBiogenicFuelCheckbox.Checked = False
        ' With no selection, the fields just stay cleared.
        If FuelTypeCombobox.SelectedItem IsNot Nothing Then
            Dim selectedFuel = CType(CType(FuelTypeCombobox.SelectedItem, SimpleComboboxItem).Value, XmlEggrt.SPCFuelList)

            Dim ch4EmissionFactor = XmlEggrt.DefaultEmissionFactors.GetDefaultCH4EmissionFactor(selectedFuel, True)
            If ch4EmissionFactor.HasValue Then CH4EmissionFactorTextbox.Text = ch4EmissionFactor.ToString

            Dim n2oEmissionFactor = XmlEggrt.DefaultEmissionFactors.GetDefaultN2OEmissionFactor(selectedFuel)
            If n2oEmissionFactor.HasValue Then N2OEmissionFactorTextbox.Text = n2oEmissionFactor.ToString

            IsBiogenicFuelCheckbox.Checked = XmlEggrt.BiofuelDeterminations.IsBiogenicFuel(selectedFuel)
        End If
    End Sub

    Private Sub SelectFuelTypeInCombobox(ByVal fuelType As XmlEggrt.SPCFuelList)
        ' Linear search by integer value. The first match wins, and finding no match changes
        ' nothing.
        For i = 0 To FuelTypeCombobox.Items.Count - 1
            Dim item = CType(FuelTypeCombobox.Items(i), SimpleComboboxItem)
            If item.Value = CType(fuelType, Integer) Then
                ' Setting the index can raise SelectedIndexChanged, which replaces the emission
                ' factors and biogenic flag with defaults.
                FuelTypeCombobox.SelectedIndex = i
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Both A1 link labels share this handler, so the event reports this control as sender instead
    ''' of the label that was clicked.
    ''' </summary>
    Private Sub ShowA1LinkLabel_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ShowA1LinkLabel1.LinkClicked, ShowA1LinkLabel2.LinkClicked
        RaiseEvent ClickedDisplayTableA1(Me, New EventArgs)
    End Sub

    Private Sub ShowC2LinkLabel_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ShowC2LinkLabel1.LinkClicked, ShowC2LinkLabel2.LinkClicked
        ' Same pattern for the two C2 link labels.
        RaiseEvent ClickedDisplayTableC2(Me, New EventArgs)
    End Sub
#End Region

End Class
