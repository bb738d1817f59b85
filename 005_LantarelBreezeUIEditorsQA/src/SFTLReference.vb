Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.UI.Editors.QA
''' <summary>
''' Data view for the flow-to-load reference test. It shows one TestSummaryData and its first
''' FlowToLoadReferenceData item, and writes each accepted change straight into those objects before
''' raising DataEdited.
''' </summary>
Public Class SFTLReference
    Implements IQATestDataView

#Region "Variables"
    Private mtsdTestData As TestSummaryData = Nothing
    Private mtsdOriginalData As TestSummaryData = Nothing
    Private mmpMonPlan As MonitoringPlan
    Private msysSystem As MonitoringSystemData
    ''' <summary>
    ''' Set by every committed change and cleared only by Setup or the QATestSummaryData setter.
    ''' </summary>
    Private mblnEdited As Boolean = False
    Private mblnReadOnly As Boolean = False
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised when any data is changed inside of the data view.
    ''' </summary>
    ''' <remarks>
    ''' This Test Cert control implements the Interface IQATestDataView. This should
    ''' be used by the Test Cert Container to monitor if the data in the underlying Xml data
    ''' stream has been edited/changed. This will inform the container and it can raise 
    ''' If the underlying data change, only the data view should monitor it, the
    ''' container will get the updated xml through the DataEditedEvent event.
    ''' </remarks>
    Public Event DataEdited(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQATestDataView.DataEdited
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Checks and confirms if the test summary data is for the correct 
    ''' test type this layout uses.
    ''' </summary>
    ''' <returns>True - indicates the test summary data type is correct 
    ''' and the control can load it.
    ''' False - The test summary data can NOT be loaded by this control
    ''' since it is not the right test type.</returns>
    ''' <remarks>
    ''' User should reset the value to TestTypeCodeType.SFTL to make
    ''' the data view valid.
    ''' </remarks>
    Public Function CheckQATestType() As Boolean Implements IQATestDataView.CheckQATestType
        ' TypeOf is False for Nothing, so an empty view reports the wrong test type.
        Return TypeOf mtsdTestData Is TestSummaryData AndAlso _
               mtsdTestData.TestTypeCode = TestTypeCodeType.SFTL
    End Function
#End Region

#Region "Interface Properties"

    ''' <summary>
    ''' Has the test summary xml object been edited by the control?
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property HasBeenEdited() As Boolean Implements IQATestDataView.HasBeenEdited
        Get
            Return mblnEdited
        End Get
    End Property

    ''' <summary>
    ''' Monitoring Plan Xml Data Stream for the currently loading location.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property MonitorPlan() As Lantarel.Breeze.XmlMonPlan.MonitoringPlan Implements IQATestDataView.MonitorPlan
        Get
            Return mmpMonPlan
        End Get
        Set(ByVal value As Lantarel.Breeze.XmlMonPlan.MonitoringPlan)
            mmpMonPlan = value
            ' Unlike the QATestSummaryData setter, the edited flag is left as the display leaves
            ' it.
            DisplayTestData()
        End Set
    End Property

    ''' <summary>
    ''' Raised by the interface to allow test cert container to access
    ''' the test data for re-saving. The test cert container does not 
    ''' have access to the underlying data set series and items for another
    ''' test type.
    ''' </summary>
    ''' <remarks>
    ''' This should be set to nothing when the value changes if the value is not of the 
    ''' type defined by the test layout. If the value is not of the type defined
    ''' by the test layout the data view will not display or save it.
    ''' </remarks>
    <System.ComponentModel.Browsable(False)> _
    Public Property QATestSummaryData() As TestSummaryData Implements IQATestDataView.QATestSummaryData
        Get
            Return mtsdTestData
        End Get
        Set(ByVal value As TestSummaryData)
            ' Validate that we are getting the right type of Test Summary Data
            If TypeOf value Is TestSummaryData AndAlso _
               value.TestTypeCode <> TestTypeCodeType.SFTL Then
                MessageRaising.RaiseMessage( _
                SeverityLevel.Warning, _
                "BUIQA-0148", _
                String.Format( _
                       "Attempting to use a Flow-to-Load Reference control for a non SFTL Reference test type '{0}'.", value.TestTypeCode) _
                       )
                ' Data of another test type is dropped rather than shown, so the view cannot write
                ' SFTL fields into it.
                mtsdTestData = Nothing
            Else
                mtsdTestData = value
            End If
            ' Covers both Nothing and rejected data, so no field can be edited without a summary
            ' to write to.
            fraSFTL.Enabled = (mtsdTestData IsNot Nothing)

            ' Make sure to set no data changed after setting new data,
            ' display test data will flag it as changed if not first set
            ' the value back to false.
            DisplayTestData()
            ' DisplayTestData runs the checkbox handler, which flags only an indicator that
            ' differs from the stored one. Clearing the flag afterwards makes freshly loaded
            ' data read as unedited.
            mblnEdited = False
        End Set
    End Property

    ''' <summary>
    ''' The test type that this specific layout handles.
    ''' </summary>
    Public ReadOnly Property QATestType() As TestTypeCodeType Implements IQATestDataView.QATestType
        Get
            Return TestTypeCodeType.SFTL
        End Get
    End Property

    ''' <summary>
    ''' Sets the data view as read only or not.
    ''' </summary>
    ''' <value>True - sets the control to read only mode.
    ''' False - sets the control to editable mode.</value>
    Public Property [ReadOnly]() As Boolean Implements IQATestDataView.[ReadOnly]
        Get
            Return mblnReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Skipping equal values keeps the first assignment of False from touching controls
            ' that the designer already made editable. txtUSP and txtMID remain read-only in both
            ' modes.
            If Value <> mblnReadOnly Then
                mblnReadOnly = Value
                cmbLoadLevel.Enabled = Not mblnReadOnly
                ' This can enable the checkbox even after DisplayTestData disabled it for a
                ' missing indicator.
                chkMSSeperate.Enabled = Not mblnReadOnly
                txtTestNumber.ReadOnly = mblnReadOnly
                txtTestFinish.ReadOnly = mblnReadOnly
                txtComment.ReadOnly = mblnReadOnly
                txtRATAID.ReadOnly = mblnReadOnly
                txtLoad.ReadOnly = mblnReadOnly
                txtFlow.ReadOnly = mblnReadOnly
                txtRefFTLRatio.ReadOnly = mblnReadOnly
                txtHeatRate.ReadOnly = mblnReadOnly
                txtRefGHR.ReadOnly = mblnReadOnly
            End If
        End Set
    End Property
#End Region

#Region "Public Methods"
    Public Sub Setup(ByVal tsdTestSummaryData As TestSummaryData, ByVal mpMonitoringPlan As XmlMonPlan.MonitoringPlan) Implements IQATestDataView.Setup
        ' Validate that we are getting the right type of Test Summary Data
        If TypeOf tsdTestSummaryData Is TestSummaryData AndAlso _
           tsdTestSummaryData.TestTypeCode <> TestTypeCodeType.SFTL Then
            MessageRaising.RaiseMessage( _
            SeverityLevel.Warning, _
            "BUIQA-0149", _
            String.Format( _
                   "Attempting to use a Flow-to-Load Reference control for a non SFTL reference test type '{0}'.", tsdTestSummaryData.TestTypeCode) _
                   )
            mtsdTestData = Nothing
        Else
            mtsdTestData = tsdTestSummaryData
        End If
        ' As in the QATestSummaryData setter, no field can be edited without a summary.
        fraSFTL.Enabled = (mtsdTestData IsNot Nothing)


        ' The field is assigned directly rather than through MonitorPlan, because that setter
        ' would run DisplayTestData a second time.
        mmpMonPlan = mpMonitoringPlan
        DisplayTestData()
        ' Cleared after display for the same reason as in the QATestSummaryData setter: setting
        ' the checkbox state during display runs the checkbox handler.
        mblnEdited = False
    End Sub
#End Region

#Region "Constructor and Initializing Routines"

    ''' <summary>
    ''' Create the instance of the control to use for supporting data entry for the Flow-to-Load Reference Test.
    ''' </summary>
    ''' <remarks>
    ''' Should only be using the above constructor to initialize the control. 
    ''' </remarks>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Initialize the drop downs.
        InitializeComboBoxes()
    End Sub

    ''' <summary>
    ''' Setup the drop down lists with the appropriate values
    ''' </summary>
    Private Sub InitializeComboBoxes()
        Dim strLevels() As String
        cmbLoadLevel.Items.Clear()
        ' The items are the enum member names, which is what IsDefined and Parse in the validating
        ' handlers expect. A display name or other label here would fail both. Each level is
        ' listed once, under its first declared (schema) name.
        strLevels = System.Enum.GetNames(GetType(OperatingLevelCodeType))
        For Each strLevel In strLevels
            If FirstEnumName([Enum].Parse(GetType(OperatingLevelCodeType), strLevel)) <> strLevel Then Continue For
            cmbLoadLevel.Items.Add(strLevel)
        Next
    End Sub

#End Region

#Region "Display Routines"

    ''' <summary>
    ''' Fills every field from the current summary and its first reference item, or blanks them when
    ''' either is missing. Setting the checkbox state here runs chkMSSeperate_CheckStateChanged, so
    ''' callers reset mblnEdited afterwards.
    ''' </summary>
    Private Sub DisplayTestData()
        If mtsdTestData IsNot Nothing Then
            'Set all values for the summary
            txtUSP.Text = mtsdTestData.USPID
            txtMID.Text = mtsdTestData.MonitoringSystemID
            txtTestNumber.Text = mtsdTestData.TestNumber
            ' Set the data of the test as it must be converted from date time to local.
            If mtsdTestData.EndDateTime_.HasValue Then
                ' This is shown in the current culture, and txtTestFinish_Validating parses with
                ' the same culture, so the text round-trips on one machine.
                txtTestFinish.Text = mtsdTestData.EndDateTime_.ToString
            Else
                txtTestFinish.Text = ""
            End If
            txtComment.Text = mtsdTestData.TestComment

            Dim flrdData As FlowToLoadReferenceData = Nothing
            ' Get the SFTL Reference Data out of the Items Collection
            If mtsdTestData.Items.Count > 0 Then
                ' Only the first item is read as the reference record. Every edit handler uses the
                ' same item, and any later items are never shown or changed.
                flrdData = TryCast(mtsdTestData.Items.Item(0), FlowToLoadReferenceData)
            End If

            If flrdData IsNot Nothing Then
                ' Populate Summary Fields
                txtRATAID.Text = flrdData.RATATestNumber
                txtLoad.Text = flrdData.AverageGrossUnitLoad
                ' When the text matches a list item, the combo selects it and
                ' cmbLoadLevel_SelectedIndexChanged runs. The stored level already equals the
                ' parsed text, so nothing is flagged.
                cmbLoadLevel.Text = FirstEnumName(flrdData.OperatingLevelCode)
                ' Populate Reference Data Fields
                txtFlow.Text = flrdData.AverageReferenceMethodFlow
                txtRefFTLRatio.Text = flrdData.ReferenceFlowLoadRatio
                txtHeatRate.Text = flrdData.AverageHourlyHeatInputRate
                txtRefGHR.Text = flrdData.ReferenceGrossHeatRate
                chkMSSeperate.Enabled = Not mblnReadOnly
                Select Case flrdData.CalcSeparateReferenceIndicator
                    ' A 0 indicator means no value is stored, so the checkbox shows Indeterminate.
                    ' The handler then sees 0 against 0 and records no edit.
                    Case 0
                        ' CalcSeparateReference has no value
                        chkMSSeperate.Enabled = False
                        ' Checked and Unchecked below leave Enabled as it already is.
                        chkMSSeperate.CheckState = CheckState.Indeterminate
                    Case XmlQACert.IndicatorType.Yes
                        chkMSSeperate.CheckState = CheckState.Checked
                    Case XmlQACert.IndicatorType.No
                        chkMSSeperate.CheckState = CheckState.Unchecked
                End Select
            Else
                ' Ensure fields are blanked out as no data exists yet to display.
                txtRATAID.Text = ""
                txtLoad.Text = ""
                cmbLoadLevel.Text = ""
                txtFlow.Text = ""
                txtRefFTLRatio.Text = ""
                txtHeatRate.Text = ""
                txtRefGHR.Text = ""
                ' With no reference record, the checkbox handler returns early, so this state
                ' records nothing.
                chkMSSeperate.CheckState = CheckState.Indeterminate
                chkMSSeperate.Enabled = False
            End If
        Else ' Test Summary Data if Nothing.
            ' Data is Cleared
            txtUSP.Text = ""
            txtMID.Text = ""
            txtTestNumber.Text = ""
            txtTestFinish.Text = ""
            txtComment.Text = ""
            txtRATAID.Text = ""
            txtLoad.Text = ""
            cmbLoadLevel.Text = ""
            txtFlow.Text = ""
            txtRefFTLRatio.Text = ""
            txtHeatRate.Text = ""
            txtRefGHR.Text = ""
            ' mtsdTestData is Nothing here, so the checkbox handler does nothing.
            chkMSSeperate.CheckState = CheckState.Indeterminate
            chkMSSeperate.Enabled = False
        End If
    End Sub
#End Region

#Region "Edit Routines"

    Private Sub chkMSSeperate_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMSSeperate.CheckStateChanged
        ' Make sure data has been initialized
        If mtsdTestData IsNot Nothing Then
            Dim flrdData As FlowToLoadReferenceData = Nothing
            ' Get the SFTL Reference Data out of the Items Collection
            If mtsdTestData.Items.Count > 0 Then
                flrdData = TryCast(mtsdTestData.Items.Item(0), FlowToLoadReferenceData)
            End If
            If flrdData IsNot Nothing Then
                ' 0 is the "no value" indicator, matching the Indeterminate state shown by
                ' DisplayTestData.
                Dim inSeperate As XmlQACert.IndicatorType = XmlQACert.IndicatorType.Blank
                Select Case chkMSSeperate.CheckState
                    Case CheckState.Checked
                        inSeperate = XmlQACert.IndicatorType.Yes
                    Case CheckState.Unchecked
                        inSeperate = XmlQACert.IndicatorType.No
                    Case CheckState.Indeterminate
                        inSeperate = XmlQACert.IndicatorType.Blank
                End Select
                ' The indicator is written and DataEdited raised only when the state differs
                ' from the stored value, so displaying a record marks nothing as edited.
                If flrdData.CalcSeparateReferenceIndicator <> inSeperate Then
                    flrdData.CalcSeparateReferenceIndicator = inSeperate
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub cmbLoadLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLoadLevel.SelectedIndexChanged
        ' Selecting from the list commits at once through Validated, without going through
        ' Validating. Validated checks IsDefined itself, so text that is not an enum name is
        ' ignored there.
        Me.cmbLoadLevel_Validated(Me, New System.EventArgs())
    End Sub

    Private Sub cmbLoadLevel_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbLoadLevel.Validating
        ' Empty text also fails this check, so focus cannot leave the combo until a defined level
        ' name is entered or picked. The check matches enum names only. Only a loaded test with a
        ' reference record, which alone holds the level, is checked: Mono validates every control
        ' when the form closes, not just the active one.
        If mtsdTestData IsNot Nothing AndAlso mtsdTestData.Items.Count > 0 AndAlso TypeOf mtsdTestData.Items.Item(0) Is FlowToLoadReferenceData AndAlso _
           Not [Enum].IsDefined(GetType(OperatingLevelCodeType), cmbLoadLevel.Text) Then
            MsgBox(String.Format("{0} is not a valid operating level code.", cmbLoadLevel.Text))
            e.Cancel = True
        End If
    End Sub

    Private Sub cmbLoadLevel_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLoadLevel.Validated
        ' Confirm the testsummary data is loaded
        If mtsdTestData IsNot Nothing Then
            ' Get the flowtoload reference data to check against.
            Dim flrdData As FlowToLoadReferenceData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                flrdData = TryCast(mtsdTestData.Items.Item(0), FlowToLoadReferenceData)
            End If
            If flrdData IsNot Nothing Then
                Dim blnEdited As Boolean = False
                Dim eOperatingLoadLevel As OperatingLevelCodeType
                ' Validate it is a valid operating level
                If [Enum].IsDefined(GetType(OperatingLevelCodeType), cmbLoadLevel.Text) Then
                    eOperatingLoadLevel = [Enum].Parse(GetType(OperatingLevelCodeType), cmbLoadLevel.Text)
                    ' An edit is flagged only when the parsed level differs from the stored one,
                    ' so re-selecting the current level raises nothing.
                    blnEdited = flrdData.OperatingLevelCode <> eOperatingLoadLevel
                End If
                If blnEdited Then
                    flrdData.OperatingLevelCode = eOperatingLoadLevel
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtTestNumber_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTestNumber.KeyUp
        ' Trigger the update to be set to the data set.
        If e.KeyCode = Keys.Enter Then
            ' Test number has no validation, so Enter writes the text directly, including blank.
            Me.txtTestNumber_Validated(sender, New System.EventArgs())
        End If
    End Sub

    Private Sub txtTestNumber_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTestNumber.Validating
    End Sub

    Private Sub txtTestNumber_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTestNumber.Validated
        ' Check the underlying value for a change.
        If mtsdTestData IsNot Nothing AndAlso _
           mtsdTestData.TestNumber <> txtTestNumber.Text Then
            ' Any text is accepted, including blank, since txtTestNumber_Validating checks
            ' nothing.
            mtsdTestData.TestNumber = txtTestNumber.Text
            mblnEdited = True
            RaiseEvent DataEdited(Me, New EventArgs)
        End If
    End Sub

    Private Sub txtTestFinish_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTestFinish.KeyUp
        ' Trigger the update to be set to the data set.
        If e.KeyCode = Keys.Enter Then
            ' Enter commits without focus leaving, so Validating is run by hand first. A rejected
            ' entry is then not written, just as on a focus change.
            Dim e2 As New System.ComponentModel.CancelEventArgs
            Me.txtTestFinish_Validating(sender, e2)
            If Not e2.Cancel Then
                Me.txtTestFinish_Validated(sender, New System.EventArgs())
            End If
        End If
    End Sub

    Private Sub txtTestFinish_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTestFinish.Validating
        Dim dtTest As DateTime = DateTime.MinValue
        ' Validate it is a valid date, can be blank
        If txtTestFinish.Text <> "" AndAlso _
           Not DateTime.TryParse(txtTestFinish.Text, dtTest) Then
            ' Blank is allowed and clears the finish time in txtTestFinish_Validated. Any other
            ' text must parse as a date and time.
            MsgBox(String.Format("{0} is not a valid time entry.", txtTestFinish.Text), , My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtTestFinish_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTestFinish.Validated
        ' Get the test data if loaded
        If mtsdTestData IsNot Nothing Then
            Dim blnEdited As Boolean = False
            Dim dtTest As DateTime = DateTime.MinValue
            Dim ndtTest As New Nullable(Of DateTime)
            ' Validate it is a valid date, can be blank
            If DateTime.TryParse(txtTestFinish.Text, dtTest) Then
                blnEdited = Not mtsdTestData.EndDateTime_.HasValue OrElse _
                                mtsdTestData.EndDateTime_.Value <> dtTest
                ndtTest = dtTest
            Else
                blnEdited = mtsdTestData.EndDateTime_.HasValue
                ndtTest = Nothing
            End If
            If blnEdited Then
                mtsdTestData.EndDateTime_ = ndtTest
                mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtComment_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtComment.KeyUp
        ' Trigger the update to be set to the data set.
        If e.KeyCode = Keys.Enter Then
            ' Enter writes the whole comment text. There is no validation beyond the designer's
            ' 1000-character limit.
            Me.txtComment_Validated(Me, New System.EventArgs)
        End If
    End Sub

    Private Sub txtComment_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtComment.Validating
    End Sub

    Private Sub txtComment_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtComment.Validated
        ' Check the underlying value for a change.
        If mtsdTestData IsNot Nothing AndAlso _
           mtsdTestData.TestComment <> txtComment.Text Then
            ' Written only when the text differs, so leaving the box unchanged raises no event.
            mtsdTestData.TestComment = txtComment.Text
            mblnEdited = True
            RaiseEvent DataEdited(Me, New EventArgs)
        End If
    End Sub

    Private Sub txtRATAID_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRATAID.KeyUp
        ' Trigger the update to be set to the data set.
        If e.KeyCode = Keys.Enter Then
            ' RATA test number has no validation, so Enter writes the text as typed.
            Me.txtRATAID_Validated(sender, New System.EventArgs())
        End If
    End Sub

    Private Sub txtRATAID_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRATAID.Validating
    End Sub

    Private Sub txtRATAID_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRATAID.Validated
        ' Get the test data if loaded
        If mtsdTestData IsNot Nothing Then
            ' Get the flowtoload reference data to check against.
            Dim flrdData As FlowToLoadReferenceData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                flrdData = TryCast(mtsdTestData.Items.Item(0), FlowToLoadReferenceData)
            End If
            If flrdData IsNot Nothing AndAlso _
               flrdData.RATATestNumber <> txtRATAID.Text Then
                ' Stored only when a reference record exists. Without one, the typed text stays in
                ' the box but is not saved.
                flrdData.RATATestNumber = txtRATAID.Text
                mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtLoad_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLoad.KeyUp
        ' Trigger the update to be set to the data set.
        If e.KeyCode = Keys.Enter Then
            ' Enter runs Validating by hand and writes only if it was not cancelled, matching what
            ' happens when focus leaves the box.
            Dim e2 As New System.ComponentModel.CancelEventArgs
            Me.txtLoad_Validating(sender, e2)
            If Not e2.Cancel Then
                Me.txtLoad_Validated(sender, New System.EventArgs())
            End If
        End If
    End Sub

    Private Sub txtLoad_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLoad.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        ' Validate it is a valid number, can be blank
        If txtLoad.Text <> "" Then
            If Not Decimal.TryParse(txtLoad.Text, decTemp) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtLoad.Text), , My.Application.Info.ProductName)
                e.Cancel = True
            ElseIf decTemp < 0 OrElse decTemp > 999999 Then
                MsgBox(String.Format("{0} is not between 0 and 999999.", txtLoad.Text), , My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub txtLoad_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLoad.Validated
        ' Get the test data if loaded
        If mtsdTestData IsNot Nothing Then
            ' Get the flowtoload reference data to check against.
            Dim flrdData As FlowToLoadReferenceData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                flrdData = TryCast(mtsdTestData.Items.Item(0), FlowToLoadReferenceData)
            End If
            If flrdData IsNot Nothing Then
                Dim blnEdited As Boolean = False
                Dim decValue As Decimal
                Dim ndecValue As New Nullable(Of Decimal)
                ' Validate it is a valid number, can be blank
                If Decimal.TryParse(txtLoad.Text, decValue) Then
                    ' HasValue is tested first, so the lifted comparison never sees a stored
                    ' Nothing. Blank text reaches the Else branch and clears the value.
                    blnEdited = Not flrdData.AverageGrossUnitLoad_.HasValue OrElse _
                                    flrdData.AverageGrossUnitLoad_ <> decValue

                    ndecValue = decValue
                Else
                    blnEdited = flrdData.AverageGrossUnitLoad_.HasValue
                    ndecValue = Nothing
                End If
                If blnEdited Then
                    flrdData.AverageGrossUnitLoad_ = ndecValue
                    ' The box is rewritten from the stored property, so it shows what was kept
                    ' rather than what was typed.
                    txtLoad.Text = flrdData.AverageGrossUnitLoad
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtFlow_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFlow.KeyUp
        ' Trigger the update to be set to the data set.
        If e.KeyCode = Keys.Enter Then
            Dim e2 As New System.ComponentModel.CancelEventArgs
            Me.txtFlow_Validating(sender, e2)
            If Not e2.Cancel Then
                Me.txtFlow_Validated(sender, New System.EventArgs())
            End If
        End If
    End Sub

    Private Sub txtFlow_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtFlow.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        ' Validate it is a valid number, can be blank
        If txtFlow.Text <> "" Then
            If Not Decimal.TryParse(txtFlow.Text, decTemp) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtFlow.Text), , My.Application.Info.ProductName)
                e.Cancel = True
            ElseIf decTemp < 0 OrElse decTemp > 9999999999 Then
                MsgBox(String.Format("{0} is not between 0 and 9999999999.", txtFlow.Text), , My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub txtFlow_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFlow.Validated
        ' Get the test data if loaded
        If mtsdTestData IsNot Nothing Then
            ' Get the flowtoload reference data to check against.
            Dim flrdData As FlowToLoadReferenceData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                flrdData = TryCast(mtsdTestData.Items.Item(0), FlowToLoadReferenceData)
            End If
            If flrdData IsNot Nothing Then
                Dim blnEdited As Boolean = False
                Dim decValue As Decimal
                Dim ndecValue As New Nullable(Of Decimal)
                ' Validate it is a valid number, can be blank
                If Decimal.TryParse(txtFlow.Text, decValue) Then
                    ' Same pattern as the load field: HasValue is checked before the comparison,
                    ' and blank text clears the stored flow.
                    blnEdited = Not flrdData.AverageReferenceMethodFlow_.HasValue OrElse _
                                    flrdData.AverageReferenceMethodFlow_ <> decValue

                    ndecValue = decValue
                Else
                    blnEdited = flrdData.AverageReferenceMethodFlow_.HasValue
                    ndecValue = Nothing
                End If
                If blnEdited Then
                    flrdData.AverageReferenceMethodFlow_ = ndecValue
                    ' The box is rewritten from the stored value, so it matches the saved data.
                    txtFlow.Text = flrdData.AverageReferenceMethodFlow
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtHeatRate_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHeatRate.KeyUp
        ' Trigger the update to be set to the data set.
        If e.KeyCode = Keys.Enter Then
            Dim e2 As New System.ComponentModel.CancelEventArgs
            Me.txtHeatRate_Validating(sender, e2)
            If Not e2.Cancel Then
                Me.txtHeatRate_Validated(sender, New System.EventArgs())
            End If
        End If
    End Sub

    Private Sub txtHeatRate_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtHeatRate.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        ' Validate it is a valid data, can be blank
        If txtHeatRate.Text <> "" Then
            If Not Decimal.TryParse(txtHeatRate.Text, decTemp) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtHeatRate.Text), , My.Application.Info.ProductName)
                e.Cancel = True
            ElseIf decTemp < 0 OrElse CDbl(decTemp) > 999999.9 Then
                MsgBox(String.Format("{0} is not between 0 and 999999.9.", txtHeatRate.Text), , My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub txtHeatRate_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHeatRate.Validated
        ' Get the test data if loaded
        If mtsdTestData IsNot Nothing Then
            ' Get the flowtoload reference data to check against.
            Dim flrdData As FlowToLoadReferenceData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                flrdData = TryCast(mtsdTestData.Items.Item(0), FlowToLoadReferenceData)
            End If
            If flrdData IsNot Nothing Then
                Dim blnEdited As Boolean = False
                Dim decValue As Decimal
                Dim ndecValue As New Nullable(Of Decimal)
                ' Validate it is a valid number, can be blank
                If Decimal.TryParse(txtHeatRate.Text, decValue) Then
                    blnEdited = Not flrdData.AverageHourlyHeatInputRate_.HasValue OrElse _
                                    flrdData.AverageHourlyHeatInputRate_ <> decValue

                    ndecValue = decValue
                Else
                    blnEdited = flrdData.AverageHourlyHeatInputRate_.HasValue
                    ndecValue = Nothing
                End If
                If blnEdited Then
                    flrdData.AverageHourlyHeatInputRate_ = ndecValue
                    ' The box is rewritten from the stored value, so it matches the saved data.
                    txtHeatRate.Text = flrdData.AverageHourlyHeatInputRate
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtRefFTLRatio_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRefFTLRatio.KeyUp
        ' Trigger the update to be set to the data set.
        If e.KeyCode = Keys.Enter Then
            Dim e2 As New System.ComponentModel.CancelEventArgs
            Me.txtRefFTLRatio_Validating(sender, e2)
            If Not e2.Cancel Then
                Me.txtRefFTLRatio_Validated(sender, New System.EventArgs())
            End If
        End If
    End Sub

    Private Sub txtRefFTLRatio_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRefFTLRatio.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        ' Validate it is a valid data, can be blank
        If txtRefFTLRatio.Text <> "" Then
            If Not Decimal.TryParse(txtRefFTLRatio.Text, decTemp) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtRefFTLRatio.Text), , My.Application.Info.ProductName)
                e.Cancel = True
            ElseIf decTemp < 0 OrElse CDbl(decTemp) > 9999.99 Then
                MsgBox(String.Format("{0} is not between 0 and 9999.99.", txtRefFTLRatio.Text), , My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub txtRefFTLRatio_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRefFTLRatio.Validated
        ' Get the test data if loaded
        If mtsdTestData IsNot Nothing Then
            ' Get the flowtoload reference data to check against.
            Dim flrdData As FlowToLoadReferenceData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                flrdData = TryCast(mtsdTestData.Items.Item(0), FlowToLoadReferenceData)
            End If
            If flrdData IsNot Nothing Then
                Dim blnEdited As Boolean = False
                Dim decValue As Decimal
                Dim ndecValue As New Nullable(Of Decimal)
                ' Validate it is a valid number, can be blank
                If Decimal.TryParse(txtRefFTLRatio.Text, decValue) Then
                    blnEdited = Not flrdData.ReferenceFlowLoadRatio_.HasValue OrElse _
                                    flrdData.ReferenceFlowLoadRatio_ <> decValue

                    ndecValue = decValue
                Else
                    blnEdited = flrdData.ReferenceFlowLoadRatio_.HasValue
                    ndecValue = Nothing
                End If
                If blnEdited Then
                    flrdData.ReferenceFlowLoadRatio_ = ndecValue
                    ' The box is rewritten from the stored value, so it matches the saved data.
                    txtRefFTLRatio.Text = flrdData.ReferenceFlowLoadRatio
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtRefGHR_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRefGHR.KeyUp
        ' Trigger the update to be set to the data set.
        If e.KeyCode = Keys.Enter Then
            Dim e2 As New System.ComponentModel.CancelEventArgs
            Me.txtRefGHR_Validating(sender, e2)
            If Not e2.Cancel Then
                Me.txtRefGHR_Validated(sender, New System.EventArgs())
            End If
        End If
    End Sub

    Private Sub txtRefGHR_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRefGHR.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        ' Validate it is a valid number, can be blank
        If txtRefGHR.Text <> "" Then
            If Not Decimal.TryParse(txtRefGHR.Text, decTemp) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtRefGHR.Text), , My.Application.Info.ProductName)
                e.Cancel = True
            ElseIf decTemp < 0 OrElse decTemp > 999999 Then
                MsgBox(String.Format("{0} is not between 0 and 999999.", txtRefGHR.Text), , My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub txtRefGHR_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRefGHR.Validated
        ' Get the test data if loaded
        If mtsdTestData IsNot Nothing Then
            ' Get the flowtoload reference data to check against.
            Dim flrdData As FlowToLoadReferenceData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                flrdData = TryCast(mtsdTestData.Items.Item(0), FlowToLoadReferenceData)
            End If
            If flrdData IsNot Nothing Then
                Dim blnEdited As Boolean = False
                Dim decValue As Decimal
                Dim ndecValue As New Nullable(Of Decimal)
                ' Validate it is a valid number, can be blank
                If Decimal.TryParse(txtRefGHR.Text, decValue) Then
                    blnEdited = Not flrdData.ReferenceGrossHeatRate_.HasValue OrElse _
                                    flrdData.ReferenceGrossHeatRate_ <> decValue

                    ndecValue = decValue
                Else
                    blnEdited = flrdData.ReferenceGrossHeatRate_.HasValue
                    ndecValue = Nothing
                End If
                If blnEdited Then
                    flrdData.ReferenceGrossHeatRate_ = ndecValue
                    ' The box is rewritten from the stored value, so it matches the saved data.
                    txtRefGHR.Text = flrdData.ReferenceGrossHeatRate
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs)
                End If
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
