' A user control for editing one TierFuelDetailsDataType: a fuel type picked from the SPCFuelList
' enum, optional other and blend fuel names, and a set of Part75FuelDetails emission values. The
' Load handler fills the fuel-type combobox and puts default CH4 and N2O multipliers in place.
' Setup then keeps the object and copies its fields into the controls, and Save (ISave) copies the
' control values back into that same object. Setup must run after Load: Load clears the combobox
' and overwrites both multipliers, so anything Setup loaded earlier would be lost. Changing the
' fuel type refills the default emission factors and the biogenic flag, and the link labels raise
' events so the host can show the reference tables.
Imports Lantarel.BreezeGHG.XmlEggrt
Imports Lantarel.Common.General

Partial Public Class SubpartCType6FuelDetails
    Implements _
        ISave

#Region "Properties"
    ''' <summary>
    ''' Set only by Setup; Save returns False while this is still Nothing, and Save writes into this
    ''' same instance.
    ''' </summary>
    Private mFuelDetails As TierFuelDetailsDataType

    ''' <summary>
    ''' Raised by either of two A1 link labels; the control shows nothing itself and leaves the
    ''' display to whoever handles the event.
    ''' </summary>
    Public Event ClickedDisplayTableA1(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ClickedDisplayTableC2(ByVal sender As Object, ByVal e As EventArgs)


#End Region

#Region "Private Nested Classes"
    ''' <summary>
    ''' Combobox entry holding an SPCFuelList member as its Integer value, plus the XML enum text of
    ''' that member.
    ''' </summary>
    Public Class SimpleComboboxItem
        Public Property Value As Integer
        Public Property Description As String
    End Class
#End Region

#Region "Public Interface"

    ''' <summary>
    ''' When True, Save returns True at once without writing any control value into the fuel
    ''' details.
    ''' </summary>
    Private _LockoutSaveOperation As Boolean
    Public Property LockoutSaveOperation() As Boolean
        Get
            Return _LockoutSaveOperation
        End Get
        Set(ByVal value As Boolean)
            _LockoutSaveOperation = value
        End Set
    End Property

#End Region

#Region "Form Management"

    ''' <summary>
    ''' Called on form's Load event
    ''' </summary>
    ''' <param name="sender">Firing object</param>
    ''' <param name="e">Firing args</param>
    ''' <remarks></remarks>
    Private Sub SubpartCType6FuelDetails_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Certain controls and labels should only be visible for RY2012
        Dim isRY2012RelatedLabelsVisible As Boolean = (Date.Now.Year <= 2013)
        ' Whether these show depends on the current calendar year at load time, not on the data
        ' being edited.
        Me.RY2012Asterisk.Visible = isRY2012RelatedLabelsVisible
        Me.RY2012Note.Visible = isRY2012RelatedLabelsVisible

        ' Defaults only; LoadDataIntoControls later overwrites both multipliers with the stored
        ' values.
        Me.CH4toCO2eMultiplerTextbox.Text = DefaultGlobalWarmingPotentials.CH4
        Me.N2OtoCO2eMultiplerTextbox.Text = DefaultGlobalWarmingPotentials.N2O

        ' Must happen before Setup, because SelectFuelTypeInCombobox can only select a fuel type
        ' that is already in the list.
        PopulateGHGFuelTypeCombobox()
    End Sub

    Public ReadOnly Property FuelDetails() As TierFuelDetailsDataType
        Get
            Return Me.mFuelDetails
        End Get
    End Property

    ''' <summary>
    ''' Returns False if copying the data into the controls threw; the error has already been raised
    ''' as a message by then.
    ''' </summary>
    Public Function Setup(ByVal fuelDetails As TierFuelDetailsDataType) As Boolean
        mFuelDetails = fuelDetails
        Return LoadDataIntoControls()
    End Function

    Private Function LoadDataIntoControls() As Boolean
        Try
            ' The fuel type is selected first because doing so fires SelectedIndexChanged, which
            ' resets the emission factors and the biogenic flag; the stored values assigned below
            ' then replace those defaults.
            SelectFuelTypeInCombobox(mFuelDetails.FuelType_NotNothing_.Value)

            ' A missing or empty stored name blanks the textbox, so no text from an earlier Setup
            ' is left behind.
            If mFuelDetails.OtherFuelName IsNot Nothing AndAlso Not String.IsNullOrEmpty(mFuelDetails.OtherFuelName.Value) Then
                Me.OtherFuelNameTextbox.Text = mFuelDetails.OtherFuelName.Value
            Else
                Me.OtherFuelNameTextbox.Text = Nothing
            End If

            If mFuelDetails.BlendFuelName IsNot Nothing AndAlso Not String.IsNullOrEmpty(mFuelDetails.BlendFuelName.Value) Then
                Me.BlendFuelNameTextbox.Text = mFuelDetails.BlendFuelName.Value
            Else
                Me.BlendFuelNameTextbox.Text = Nothing
            End If

            ' Load Biogenic checkbox
            Me.IsBiogenicFuelCheckbox.Checked = mFuelDetails.Part75FuelDetails.IsBiogenicFuel_

            ' Cleared first, so a calculated value without HasValue shows as blank rather than as
            ' the previous value.
            Me.AnnualCH4CO2eTextbox.Text = Nothing
            If mFuelDetails.Part75FuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue_.HasValue Then
                Me.AnnualCH4CO2eTextbox.Text = mFuelDetails.Part75FuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue_
            End If
            Me.AnnualN2OCO2eTextbox.Text = Nothing
            If mFuelDetails.Part75FuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue_.HasValue Then
                Me.AnnualN2OCO2eTextbox.Text = mFuelDetails.Part75FuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue_.Value
            End If

            ' Load CEMS values
            Me.Part75FuelCodeTextbox.Text = mFuelDetails.Part75FuelDetails.P75FuelCode_
            Me.Part75AnnualHeatInputTextbox.Text = mFuelDetails.Part75FuelDetails.AnnualHeatCombustionInput
            Me.Part75AnnualCO2Textbox.Text = mFuelDetails.Part75FuelDetails.P75AnnualCO2Tons_
            Me.ShortTonsToMetricTonsDivisorTextbox.Text = mFuelDetails.Part75FuelDetails.UIShortToMetricTonsDivisor_
            Me.AnnualCO2MetricTonsTextbox.Text = mFuelDetails.Part75FuelDetails.UIAnnualCO2MetricTons_

            ' Exactly one of the two radio buttons ends up checked, and Save reads only the Yes
            ' button back.
            If (mFuelDetails.Part75FuelDetails.UICalculateCH4AndN2O_) Then
                Me.CalcCH4andN2OYesRadioButton.Checked = True
            Else
                Me.CalcCH4andN2ONoRadioButton.Checked = True
            End If

            Me.CH4EmissionFactorTextbox.Text = mFuelDetails.Part75FuelDetails.UICH4EmissionFactor_
            Me.CH4AnnualEmissionsTextbox.Text = mFuelDetails.Part75FuelDetails.UICH4AnnualTons_
            Me.CH4toCO2eMultiplerTextbox.Text = mFuelDetails.Part75FuelDetails.UICH4toCO2eMultiplier_
            Me.N2OEmissionFactorTextbox.Text = mFuelDetails.Part75FuelDetails.UIN2OEmissionFactor_
            Me.N2OAnnualEmissionsTextbox.Text = mFuelDetails.Part75FuelDetails.UIN2OAnnualTons_
            Me.N2OtoCO2eMultiplerTextbox.Text = mFuelDetails.Part75FuelDetails.UIN2OtoCO2eMultiplier_

        Catch ex As Exception
            ' The message code is the assembly name plus a fixed suffix; returning False lets
            ' Setup report the failure.
            MessageRaising.RaiseMessage(SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0115", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        Return True

    End Function

#End Region

#Region "Save"

    Public Function Save() As Boolean Implements ISave.Save
        ' Returns True so callers treat a locked-out save as a success.
        If Me.LockoutSaveOperation Then Return True


        If mFuelDetails Is Nothing Then Return False

        Try

            If Not FuelTypeCombobox.SelectedItem Is Nothing Then
                ' The item stores the enum as an Integer, so it is cast back to SPCFuelList before
                ' being stored.
                mFuelDetails.FuelType_NotNothing_.Value = CType(CType(Me.FuelTypeCombobox.SelectedItem, SimpleComboboxItem).Value, SPCFuelList)
            Else
                mFuelDetails.FuelType_NotNothing_.Value = SPCFuelList.blank
            End If

            ' Empty text leaves any existing OtherFuelName in place rather than clearing it; a
            ' non-empty value always gets a new wrapper object.
            If Not String.IsNullOrEmpty(Me.OtherFuelNameTextbox.Text) Then
                mFuelDetails.OtherFuelName = New TierFuelDetailsDataTypeOtherFuelName With {.Value = Me.OtherFuelNameTextbox.Text}
            End If

            If Not String.IsNullOrEmpty(Me.BlendFuelNameTextbox.Text) Then
                mFuelDetails.BlendFuelName = New TierFuelDetailsDataTypeBlendFuelName With {.Value = Me.BlendFuelNameTextbox.Text}
            End If


            ' Only raises a message; the save goes on with the fields below.
            If mFuelDetails.Item Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0121", "FuelDetails.Item is Nothing.")
            End If

            ' If one of these assignments throws, the catch returns False, but every field
            ' assigned before it stays changed on the object.
            mFuelDetails.Part75FuelDetails.IsBiogenicFuel_ = Me.IsBiogenicFuelCheckbox.Checked
            mFuelDetails.Part75FuelDetails.UICalculateCH4AndN2O_ = Me.CalcCH4andN2OYesRadioButton.Checked
            mFuelDetails.Part75FuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue = Me.AnnualCH4CO2eTextbox.Text
            ' The mass unit is set to mt on every save, whatever unit the object held before.
            mFuelDetails.Part75FuelDetails.CH4EmissionsCO2Equivalent.massUOM = Lantarel.BreezeGHG.XmlEggrt.massUOM.mt
            mFuelDetails.Part75FuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue = Me.AnnualN2OCO2eTextbox.Text
            mFuelDetails.Part75FuelDetails.N2OEmissionsCO2Equivalent.massUOM = Lantarel.BreezeGHG.XmlEggrt.massUOM.mt

            mFuelDetails.Part75FuelDetails.P75FuelCode_ = Me.Part75FuelCodeTextbox.Text
            mFuelDetails.Part75FuelDetails.AnnualHeatCombustionInput = Me.Part75AnnualHeatInputTextbox.Text
            mFuelDetails.Part75FuelDetails.P75AnnualCO2Tons_ = Me.Part75AnnualCO2Textbox.Text
            mFuelDetails.Part75FuelDetails.UIShortToMetricTonsDivisor_ = Me.ShortTonsToMetricTonsDivisorTextbox.Text
            mFuelDetails.Part75FuelDetails.UIAnnualCO2MetricTons_ = Me.AnnualCO2MetricTonsTextbox.Text

            mFuelDetails.Part75FuelDetails.UICH4EmissionFactor_ = Me.CH4EmissionFactorTextbox.Text
            mFuelDetails.Part75FuelDetails.UICH4AnnualTons_ = Me.CH4AnnualEmissionsTextbox.Text
            mFuelDetails.Part75FuelDetails.UICH4toCO2eMultiplier_ = Me.CH4toCO2eMultiplerTextbox.Text
            mFuelDetails.Part75FuelDetails.UIN2OEmissionFactor_ = Me.N2OEmissionFactorTextbox.Text
            mFuelDetails.Part75FuelDetails.UIN2OAnnualTons_ = Me.N2OAnnualEmissionsTextbox.Text
            mFuelDetails.Part75FuelDetails.UIN2OtoCO2eMultiplier_ = Me.N2OtoCO2eMultiplerTextbox.Text
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0116", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        Return True

    End Function

#End Region

#Region "GUI Cleanup"
    Private Sub PopulateGHGFuelTypeCombobox()
        Me.FuelTypeCombobox.Items.Clear()

        ' One entry per enum member, in the order Enum.GetValues returns them, which is by
        ' underlying value.
        For Each fuelType As SPCFuelList In [Enum].GetValues(GetType(SPCFuelList))
            Me.FuelTypeCombobox.Items.Add(New SimpleComboboxItem() With {.Value = CType(fuelType, Integer),
                                                                         .Description = Conversion.GetXmlEnumValue(fuelType, True)})
        Next fuelType
    End Sub

    ''' <summary>
    ''' Runs both for user selections and for the programmatic selection made while loading.
    ''' </summary>
    Private Sub FuelTypeCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FuelTypeCombobox.SelectedIndexChanged
        Me.CH4EmissionFactorTextbox.Text = Nothing
        Me.N2OEmissionFactorTextbox.Text = Nothing
        ' Cleared first so a fuel type with no table match does not keep the previous fuel's flag.
        Me.IsBiogenicFuelCheckbox.Checked = False ' Automatically set, not directly editable by user

        If Not Me.FuelTypeCombobox.SelectedItem Is Nothing Then
            Dim fuelType As SPCFuelList = CType(CType(Me.FuelTypeCombobox.SelectedItem, SimpleComboboxItem).Value, SPCFuelList)

            ' Set default range emission factors
            Dim CH4EmissionFactor As Decimal? = DefaultEmissionFactors.GetDefaultCH4EmissionFactor(fuelType, True)
            If CH4EmissionFactor.HasValue Then
                ' The factor is filled in only when a default exists; otherwise the textbox stays
                ' blank after being cleared above.
                Me.CH4EmissionFactorTextbox.Text = CH4EmissionFactor.ToString
            End If

            Dim N2OEmissionFactor As Decimal? = DefaultEmissionFactors.GetDefaultN2OEmissionFactor(fuelType)
            If N2OEmissionFactor.HasValue Then
                Me.N2OEmissionFactorTextbox.Text = N2OEmissionFactor.ToString
            End If

            ' Set Biogenic status
            Me.IsBiogenicFuelCheckbox.Checked = BiofuelDeterminations.IsBiogenicFuel(fuelType)
        End If
    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' A linear search over the combobox items; if no item matches, the current selection is left
    ''' unchanged and no change event fires.
    ''' </summary>
    Private Sub SelectFuelTypeInCombobox(ByVal fuelType As SPCFuelList)
        For x As Integer = 0 To Me.FuelTypeCombobox.Items.Count - 1
            If CType(Me.FuelTypeCombobox.Items(x), SimpleComboboxItem).Value = fuelType Then
                Me.FuelTypeCombobox.SelectedIndex = x
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Both A1 link labels share this handler, so they behave identically.
    ''' </summary>
    Private Sub ShowA1LinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ShowA1LinkLabel1.LinkClicked, ShowA1LinkLabel2.LinkClicked
        RaiseEvent ClickedDisplayTableA1(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Both C2 link labels share this handler and raise ClickedDisplayTableC2 with Me as sender.
    ''' </summary>
    Private Sub ShowC2LinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ShowC2LinkLabel1.LinkClicked, ShowC2LinkLabel2.LinkClicked
        RaiseEvent ClickedDisplayTableC2(Me, New System.EventArgs)
    End Sub

#End Region

End Class
