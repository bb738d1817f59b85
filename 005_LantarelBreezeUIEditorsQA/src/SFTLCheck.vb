Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.UI.Editors
Imports Lantarel.Common.General

Imports System.ComponentModel

Namespace Lantarel.Breeze.UI.Editors.QA
''' <summary>
''' editor for a single SFT test summary. Edits are written straight into mtsdTestData and its first
''' FlowToLoadCheckData item as each field validates. Each change sets mblnEdited and raises
''' DataEdited. Setup and the QATestSummaryData setter reset the flag.
''' </summary>
Public Class SFTLCheck
    Implements IQATestDataView

    'variable to store the test data
    Dim mtsdTestData As TestSummaryData = Nothing
    Dim mtsdOriginalData As TestSummaryData = Nothing
    Dim mmpMonPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan
    Dim msysSystem As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData = Nothing

    Dim mblnEdited As Boolean = False
    Dim mblnReadOnly As Boolean = False

    'data edited event
    Public Event DataEdited(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQATestDataView.DataEdited

    ''' <summary>
    ''' true only when data is loaded and its test type is SFT.
    ''' </summary>
    Public Function CheckQATestType() As Boolean Implements IQATestDataView.CheckQATestType
        If (IsNothing(mtsdTestData)) Then
            Return False
        End If

        If (mtsdTestData.TestTypeCode() = Lantarel.Breeze.XmlQACert.TestTypeCodeType.SFT) Then
            Return True
        Else
            Return False
        End If
    End Function

    <Browsable(False)> _
    Public ReadOnly Property HasBeenEdited() As Boolean Implements IQATestDataView.HasBeenEdited
        Get
            ' set by any handler that writes a change. Cleared only by Setup and the
            ' QATestSummaryData setter.
            Return mblnEdited
        End Get
    End Property

    'property for the monitor plan
    <Browsable(False)> _
    Public Property MonitorPlan() As Lantarel.Breeze.XmlMonPlan.MonitoringPlan Implements IQATestDataView.MonitorPlan
        Get
            Return mmpMonPlan
        End Get
        Set(ByVal value As Lantarel.Breeze.XmlMonPlan.MonitoringPlan)
            mmpMonPlan = value
            ' the display is refreshed from the current test data whenever the plan is assigned.
            Me.DisplayTestData()
        End Set
    End Property

    <Browsable(False)> _
    Public Property QATestSummaryData() As Lantarel.Breeze.XmlQACert.TestSummaryData Implements IQATestDataView.QATestSummaryData
        Get
            Return mtsdTestData
        End Get
        Set(ByVal value As Lantarel.Breeze.XmlQACert.TestSummaryData)
            If Not (IsNothing(value)) Then
                If (value.TestTypeCode() <> Lantarel.Breeze.XmlQACert.TestTypeCodeType.SFT) Then
                    'The user control can only accept testsummarydata for the correct type of test
                    'raise a message and set mTestData to nothing
                    Lantarel.Common.General.MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0028", String.Format("Attempting to use a Stack Flow-to-Load Check control for a non-SFTL check type test, " _
                                                        & "test type '{0}'.", FirstEnumName(value.TestTypeCode)))
                    ' a test of another type is dropped after the warning, so the control shows
                    ' blank fields rather than data it cannot edit.
                    mtsdTestData = Nothing
                Else
                    mtsdTestData = value
                End If
            Else
                mtsdTestData = value
            End If

            'set the enabled state of the table layout to the non-nullness of the passed in testsummary data
            Me.fraSFLT.Enabled = Not (IsNothing(mtsdTestData))

            'set the test data into the ui
            Me.DisplayTestData()

            ' DisplayTestData sets combo Text, which can select a list item and raise
            ' SelectedIndexChanged. That runs the Validated handlers during loading, so the flag
            ' is cleared afterward to keep a fresh load from counting as an edit.
            mblnEdited = False
        End Set
    End Property

    Public ReadOnly Property QATestType() As Lantarel.Breeze.XmlQACert.TestTypeCodeType Implements IQATestDataView.QATestType
        Get
            ' always SFT, whatever data is loaded.
            Return Lantarel.Breeze.XmlQACert.TestTypeCodeType.SFT
        End Get
    End Property

    Public Property [ReadOnly]() As Boolean Implements IQATestDataView.ReadOnly
        Get
            Return mblnReadOnly
        End Get
        Set(ByVal value As Boolean)
            ' this only acts on a change. mblnReadOnly starts False and the designer leaves every
            ' editable control enabled and writable, so a first assignment of False has nothing to
            ' do. Combos and the checkbox have no ReadOnly property, so they are disabled instead.
            ' Text boxes use ReadOnly so their text can still be selected and copied.
            If (value <> mblnReadOnly) Then
                mblnReadOnly = value

                Me.cmbTestReason.Enabled = Not mblnReadOnly
                Me.cmbTestResult.Enabled = Not mblnReadOnly
                Me.cmbBasis.Enabled = Not mblnReadOnly
                Me.cmbOpLevel.Enabled = Not mblnReadOnly
                Me.chkBiasIndicator.Enabled = Not mblnReadOnly
                ' the year, quarter, unit/stack and system boxes are read-only in the designer and
                ' are never toggled here.
                Me.txtTestNumber.ReadOnly = mblnReadOnly
                Me.txtComment.ReadOnly = mblnReadOnly
                Me.txtError.ReadOnly = mblnReadOnly
                Me.txtHoursUsed.ReadOnly = mblnReadOnly
                Me.txtFuel.ReadOnly = mblnReadOnly
                Me.txtRamping.ReadOnly = mblnReadOnly
                Me.txtBypass.ReadOnly = mblnReadOnly
                Me.txtPreRATA.ReadOnly = mblnReadOnly
                Me.txtTest.ReadOnly = mblnReadOnly
                Me.txtMainBypass.ReadOnly = mblnReadOnly
            End If
        End Set
    End Property

    ''' <summary>
    ''' this applies the same type rule as the QATestSummaryData setter, stores the plan, and then
    ''' redisplays.
    ''' </summary>
    Public Sub Setup(ByVal tsdTestSummaryData As Lantarel.Breeze.XmlQACert.TestSummaryData, ByVal mpMonitoringPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan) Implements IQATestDataView.Setup
        If Not (IsNothing(tsdTestSummaryData)) Then
            If (tsdTestSummaryData.TestTypeCode() <> Lantarel.Breeze.XmlQACert.TestTypeCodeType.SFT) Then
                'the user contorl can only accept a testsummaryTypeData for a SFT check
                'raise a message and set mtestdata to nothing
                Lantarel.Common.General.MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0029", "Attaempting to use a Stack Flow-to-Load check control for a non SFTL check, " _
                                                    & "test type '" & FirstEnumName(tsdTestSummaryData.TestTypeCode) & "'.")
                ' same type rule as the QATestSummaryData setter, with a different message code.
                mtsdTestData = Nothing
            Else
                mtsdTestData = tsdTestSummaryData
            End If
        Else
            mtsdTestData = tsdTestSummaryData
        End If

        mmpMonPlan = mpMonitoringPlan
        Me.fraSFLT.Enabled = Not (IsNothing(mtsdTestData))

        'set the test data into the ui
        Me.DisplayTestData()

        ' cleared after display for the same reason as in the QATestSummaryData setter, because
        ' loading can run the combo handlers.
        mblnEdited = False
    End Sub

    ''' <summary>
    ''' the combo lists are filled once, here, before any data arrives. Later loads only set Text.
    ''' </summary>
    Public Sub New()
        'This call is required by the designer
        InitializeComponent()

        'set up the combo box entries
        Me.InitializeComboBoxes()
    End Sub

    Private Sub InitializeComboBoxes()
        'sets the items in the combo boxes
        Me.cmbTestReason.Items.Clear()
        ' GetNames returns names in order of underlying value, so the drop-down follows the enum's
        ' order; each value is offered once, under its first declared (schema) name. Only CG and
        ' AA are offered as reasons.
        For Each strReason As String In System.Enum.GetNames(GetType(TestReasonCodeType))
            Dim trctReason As TestReasonCodeType = CType(System.Enum.Parse(GetType(TestReasonCodeType), strReason), TestReasonCodeType)
            If FirstEnumName(trctReason) <> strReason Then Continue For
            If (trctReason = TestReasonCodeType.DIAG OrElse _
                trctReason = TestReasonCodeType.QA) Then
                'just add annual and change of analyzer test reasons
                Me.cmbTestReason.Items.Add(strReason)
            End If
        Next

        Me.cmbTestResult.Items.Clear()
        For Each strReason As String In System.Enum.GetNames(GetType(TestSummaryTestResultCodeType))
            Dim tstrcReason As TestSummaryTestResultCodeType = CType(System.Enum.Parse(GetType(TestSummaryTestResultCodeType), strReason), TestSummaryTestResultCodeType)
            If FirstEnumName(tstrcReason) <> strReason Then Continue For
            ' only these four results are offered. Validating still accepts any other defined
            ' result name typed by hand.
            If (tstrcReason = TestSummaryTestResultCodeType.ABORTED OrElse _
                tstrcReason = TestSummaryTestResultCodeType.FAILED OrElse _
                tstrcReason = TestSummaryTestResultCodeType.PASSED OrElse _
                tstrcReason = TestSummaryTestResultCodeType.INC) Then
                'add aborted failed passed and partial
                Me.cmbTestResult.Items.Add(strReason)
            End If
        Next

        Me.cmbBasis.Items.Clear()
        For Each strReason As String In System.Enum.GetNames(GetType(TestBasisCodeType))
            If FirstEnumName(System.Enum.Parse(GetType(TestBasisCodeType), strReason)) <> strReason Then Continue For
            ' every basis except UNKNOWN is offered.
            If (CType(System.Enum.Parse(GetType(TestBasisCodeType), strReason), TestBasisCodeType) <> TestBasisCodeType.UNKNOWN) Then
                'just add basis except for unknown
                Me.cmbBasis.Items.Add(strReason)
            End If
        Next

        Me.cmbOpLevel.Items.Clear()
        For Each strReason As String In System.Enum.GetNames(GetType(FlowToLoadCheckOperatingLevelCodeType))
            If FirstEnumName(System.Enum.Parse(GetType(FlowToLoadCheckOperatingLevelCodeType), strReason)) <> strReason Then Continue For
            If (CType(System.Enum.Parse(GetType(FlowToLoadCheckOperatingLevelCodeType), strReason), FlowToLoadCheckOperatingLevelCodeType) <> FlowToLoadCheckOperatingLevelCodeType.UNKNOWN) Then
                'just dont add unknown
                Me.cmbOpLevel.Items.Add(strReason)
            End If
        Next
    End Sub

    ''' <summary>
    ''' with no test data every field is cleared. Check-level fields are also cleared when the first
    ''' item is not a flow-to-load record. Setting Text to a name that is not in the list still
    ''' shows it, because the combos accept free text.
    ''' </summary>
    Private Sub DisplayTestData()

        If Not (IsNothing(mtsdTestData)) Then
            'set the usp level data
            Me.txtUSP.Text = mtsdTestData.USPID()
            Me.txtMID.Text = mtsdTestData.MonitoringSystemID()

            'set the test summary level data
            Me.txtTestNumber.Text = mtsdTestData.TestNumber()

            ' for an enum, Nothing is the zero value. A reason code whose value is zero is
            ' therefore treated as unset and shown as an empty box. Result, basis and operating
            ' level below follow the same rule.
            If (mtsdTestData.TestReasonCode <> Nothing) Then
                Me.cmbTestReason.Text = FirstEnumName(mtsdTestData.TestReasonCode())
            Else
                Me.cmbTestReason.Text = ""
            End If

            If (mtsdTestData.TestResultCode <> Nothing) Then
                Me.cmbTestResult.Text = FirstEnumName(mtsdTestData.TestResultCode())
            Else
                Me.cmbTestResult.Text = ""
            End If

            Me.txtYear.Text = mtsdTestData.Year()
            Me.txtQuarter.Text = mtsdTestData.Quarter()
            Me.txtComment.Text = mtsdTestData.TestComment()

            'set the flow to load check specific data
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            ' only the first item is read, and only when it is a FlowToLoadCheckData. Otherwise
            ' all check fields are cleared and the check-level handlers write nothing.
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                ' check values go through their display accessors, the same ones the Validated
                ' handlers use to refill the boxes after a write.
                Me.txtError.Text = fltlcdData.AvgAbsolutePercentDiff()

                If (fltlcdData.TestBasisCode <> Nothing) Then
                    Me.cmbBasis.Text = FirstEnumName(fltlcdData.TestBasisCode)
                Else
                    Me.cmbBasis.Text = ""
                End If

                ' only Yes checks the box. No and any other stored value show it unchecked.
                If (fltlcdData.BiasAdjustedIndicator = IndicatorType.Yes) Then
                    Me.chkBiasIndicator.Checked = True
                Else
                    Me.chkBiasIndicator.Checked = False
                End If

                If (fltlcdData.OperatingLevelCode <> Nothing) Then
                    Me.cmbOpLevel.Text = FirstEnumName(fltlcdData.OperatingLevelCode)
                Else
                    Me.cmbOpLevel.Text = ""
                End If

                Me.txtHoursUsed.Text = fltlcdData.NumberOfHours()
                Me.txtFuel.Text = fltlcdData.NumberOfHoursExcludedForFuel()
                Me.txtRamping.Text = fltlcdData.NumberOfHoursExcludedRamping()
                Me.txtBypass.Text = fltlcdData.NumberOfHoursExcludedBypass()
                Me.txtPreRATA.Text = fltlcdData.NumberOfHoursExcludedPreRATA()
                Me.txtTest.Text = fltlcdData.NumberOfHoursExcludedTest()
                Me.txtMainBypass.Text = fltlcdData.NumberOfHoursExcMainBypass()
            Else
                Me.txtError.Text = ""
                Me.cmbBasis.Text = ""
                Me.chkBiasIndicator.Checked = False
                Me.cmbOpLevel.Text = ""
                Me.txtHoursUsed.Text = ""
                Me.txtFuel.Text = ""
                Me.txtRamping.Text = ""
                Me.txtBypass.Text = ""
                Me.txtPreRATA.Text = ""
                Me.txtTest.Text = ""
                Me.txtMainBypass.Text = ""
            End If
            fltlcdData = Nothing
        Else
            'set the usp level data
            Me.txtUSP.Text = ""
            Me.txtMID.Text = ""

            'set the test summary level data
            Me.txtTestNumber.Text = ""
            Me.cmbTestReason.Text = ""
            Me.cmbTestResult.Text = ""
            Me.txtYear.Text = ""
            Me.txtQuarter.Text = ""
            Me.txtComment.Text = ""

            Me.txtError.Text = ""
            Me.cmbBasis.Text = ""
            Me.chkBiasIndicator.Checked = False
            Me.cmbOpLevel.Text = ""
            Me.txtHoursUsed.Text = ""
            Me.txtFuel.Text = ""
            Me.txtRamping.Text = ""
            Me.txtBypass.Text = ""
            Me.txtPreRATA.Text = ""
            Me.txtTest.Text = ""
            Me.txtMainBypass.Text = ""
        End If
    End Sub

#Region " Edit Handlers "

    Private Sub cmbBasis_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBasis.SelectedIndexChanged
        'handles binding the control into the data types
        Me.cmbBasis_Validated(Me, New System.EventArgs)
    End Sub

    Private Sub cmbBasis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBasis.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the fltlc data mixing in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                ' same first-item rule as DisplayTestData. With no flow-to-load item the basis
                ' edit is dropped without any message.
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                Dim blnEdited As Boolean = False
                Dim tbcBasisCode As TestBasisCodeType = Nothing
                If (Me.cmbBasis.Text <> "" AndAlso _
                    TestBasisCodeType.IsDefined(GetType(TestBasisCodeType), Me.cmbBasis.Text)) Then
                    tbcBasisCode = CType(System.Enum.Parse(GetType(TestBasisCodeType), Me.cmbBasis.Text), TestBasisCodeType)

                    blnEdited = (fltlcdData.TestBasisCode = Nothing OrElse _
                        fltlcdData.TestBasisCode <> tbcBasisCode)
                Else
                    ' an empty box writes Nothing, the zero value, whenever the stored code
                    ' differs from it.
                    tbcBasisCode = Nothing
                    blnEdited = fltlcdData.TestBasisCode <> tbcBasisCode
                End If

                If (blnEdited) Then
                    'set the value and raise our event
                    'avoid setting the data uness it actully changes, otherwise the test summary data can become dirty
                    fltlcdData.TestBasisCode = tbcBasisCode

                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs())
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' the combo style is left at its default, so users can type any text. This rejects typed names
    ''' the enum does not define and holds focus in the box until the text is fixed. Names match
    ''' case-sensitively, so a lower-case name fails. Any defined name passes, including ones left
    ''' out of the drop-down list.
    ''' </summary>
    Private Sub cmbBasis_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbBasis.Validating
        'handles validationg the control before we try and bind the control into the data types
        If (Me.cmbBasis.Text <> "" AndAlso _
            Not TestBasisCodeType.IsDefined(GetType(TestBasisCodeType), Me.cmbBasis.Text)) Then
            'we were given a non-nothing string as the value of the control, and the code type enum isnt defined for this particular item
            'so we must warn the user and cancel the validation event
            MsgBox(String.Format("{0} is not a valid test basis.", Me.cmbBasis.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            ' a cancelled Validating also suppresses Validated, so refused text never reaches the
            ' data.
            e.Cancel = True
        End If
    End Sub

    Private Sub cmbOpLevel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOpLevel.SelectedIndexChanged
        'handles binding the control into the data types
        Me.cmbOpLevel_Validated(Me, New System.EventArgs)
    End Sub

    Private Sub cmbOpLevel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOpLevel.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the fltlc data mixing in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                Dim fltlcoltOpLevel As FlowToLoadCheckOperatingLevelCodeType = Nothing
                Dim blnEdited As Boolean = False
                If (Me.cmbOpLevel.Text <> "" AndAlso _
                    FlowToLoadCheckOperatingLevelCodeType.IsDefined(GetType(FlowToLoadCheckOperatingLevelCodeType), Me.cmbOpLevel.Text)) Then
                    fltlcoltOpLevel = CType(System.Enum.Parse(GetType(FlowToLoadCheckOperatingLevelCodeType), Me.cmbOpLevel.Text), FlowToLoadCheckOperatingLevelCodeType)
                    blnEdited = fltlcdData.OperatingLevelCode = Nothing OrElse fltlcdData.OperatingLevelCode <> fltlcoltOpLevel
                Else
                    fltlcoltOpLevel = Nothing
                    ' empty text writes Nothing, the zero value, whenever the stored operating
                    ' level differs from it.
                    blnEdited = fltlcdData.OperatingLevelCode <> fltlcoltOpLevel
                End If

                If (blnEdited) Then
                    'set the value and raise our events
                    'avoid setting the data uness it actully changes, otherwise the test summary data can become dirty
                    fltlcdData.OperatingLevelCode = fltlcoltOpLevel

                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs())
                End If
            End If
        End If
    End Sub

    Private Sub cmbOpLevel_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbOpLevel.Validating
        'handles validationg the control before we try and bind the control into the data types
        If (Me.cmbOpLevel.Text <> "" AndAlso _
            Not FlowToLoadCheckOperatingLevelCodeType.IsDefined(GetType(FlowToLoadCheckOperatingLevelCodeType), Me.cmbOpLevel.Text)) Then
            'we were given a non-nothing string as the value of the control, and the code type enum isnt defined for this particular item
            'so we must warn the user and cancel the validation event
            MsgBox(String.Format("{0} is not a valid operating level.", Me.cmbOpLevel.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            ' a refused operating level keeps focus and blocks Validated, as for the basis.
            e.Cancel = True
        End If
    End Sub

    Private Sub cmbTestReason_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTestReason.SelectedIndexChanged
        'handles binding the control into the data types
        Me.cmbTestReason_Validated(Me, New System.EventArgs)
    End Sub

    Private Sub cmbTestReason_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTestReason.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            Dim trctRCode As TestReasonCodeType = Nothing
            Dim blnEdited As Boolean = False
            If (Me.cmbTestReason.Text <> "" AndAlso _
                TestReasonCodeType.IsDefined(GetType(TestReasonCodeType), Me.cmbTestReason.Text)) Then
                trctRCode = CType(System.Enum.Parse(GetType(TestReasonCodeType), Me.cmbTestReason.Text), TestReasonCodeType)
                blnEdited = mtsdTestData.TestReasonCode = Nothing OrElse mtsdTestData.TestReasonCode <> trctRCode
            Else
                trctRCode = Nothing
                ' empty text writes Nothing, the zero value, whenever the stored reason differs
                ' from it.
                blnEdited = mtsdTestData.TestReasonCode <> trctRCode
            End If

            If (blnEdited) Then
                'set the value and raise our events
                'avoid setting the data uness it actully changes, otherwise the test summary data can become dirty
                mtsdTestData.TestReasonCode = trctRCode

                mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs())
            End If
        End If
    End Sub

    Private Sub cmbTestReason_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbTestReason.Validating
        'handles validationg the control before we try and bind the control into the data types
        If (Me.cmbTestReason.Text <> "" AndAlso _
            Not TestReasonCodeType.IsDefined(GetType(TestReasonCodeType), Me.cmbTestReason.Text)) Then
            'we were given a non-nothing string as the value of the control, and the code type enum isnt defined for this particular item
            'so we must warn the user and cancel the validation event
            MsgBox(String.Format("{0} is not a valid test reason.", Me.cmbTestReason.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            ' a refused reason keeps focus and blocks Validated. Any defined reason name passes
            ' here, not just the two offered in the list.
            e.Cancel = True
        End If
    End Sub

    Private Sub cmbTestResult_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTestResult.SelectedIndexChanged
        'handles binding the control into the data types
        Me.cmbTestResult_Validated(Me, New System.EventArgs)
    End Sub

    Private Sub cmbTestResult_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTestResult.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            Dim ttrcResultCode As TestSummaryTestResultCodeType = Nothing
            Dim blnEdited As Boolean = False
            If (Me.cmbTestResult.Text <> "" AndAlso _
                TestSummaryTestResultCodeType.IsDefined(GetType(TestSummaryTestResultCodeType), Me.cmbTestResult.Text)) Then
                ttrcResultCode = CType(System.Enum.Parse(GetType(TestSummaryTestResultCodeType), Me.cmbTestResult.Text), TestSummaryTestResultCodeType)
                blnEdited = mtsdTestData.TestResultCode = Nothing OrElse mtsdTestData.TestResultCode <> ttrcResultCode
            Else
                ttrcResultCode = Nothing
                ' empty text writes Nothing, the zero value, whenever the stored result differs
                ' from it.
                blnEdited = mtsdTestData.TestResultCode <> ttrcResultCode
            End If

            If (blnEdited) Then
                'set the value and raise our events
                'avoid setting the data uness it actully changes, otherwise the test summary data can become dirty
                mtsdTestData.TestResultCode = ttrcResultCode

                mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs())
            End If
        End If
    End Sub

    Private Sub cmbTestResult_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbTestResult.Validating
        'handles validationg the control before we try and bind the control into the data types
        If (Me.cmbTestResult.Text <> "" AndAlso _
            Not TestSummaryTestResultCodeType.IsDefined(GetType(TestSummaryTestResultCodeType), Me.cmbTestResult.Text)) Then
            'we were given a non-nothing string as the value of the control, and the code type enum isnt defined for this particular item
            'so we must warn the user and cancel the validation event
            MsgBox(String.Format("{0} is not a valid test result.", Me.cmbTestResult.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            ' a refused result keeps focus and blocks Validated. Any defined result name passes,
            ' not just the four offered in the list.
            e.Cancel = True
        End If
    End Sub

    Private Sub chkBiasIndicator_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBiasIndicator.Click
        'handles binding the control into the data types
        Me.chkBiasIndicator_Validated(Me, New System.EventArgs)
    End Sub

    Private Sub chkBiasIndicator_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBiasIndicator.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the fltlc data mixing in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If (Not IsNothing(fltlcdData)) Then
                Dim indValue As IndicatorType = Nothing
                Dim blnEdited As Boolean = False
                If (Me.chkBiasIndicator.Checked) Then
                    ' Click is raised after the box has already toggled, so Checked holds the new
                    ' state here. Checking writes Yes unless Yes is already stored.
                    blnEdited = fltlcdData.BiasAdjustedIndicator <> IndicatorType.Yes
                    indValue = IndicatorType.Yes
                Else
                    ' unchecking writes No only when Yes is stored. Any other stored indicator is
                    ' left as it is while the box stays clear.
                    blnEdited = fltlcdData.BiasAdjustedIndicator = IndicatorType.Yes
                    indValue = IndicatorType.No
                End If

                If (blnEdited) Then
                    'set the value and raise our events.
                    'dont set unless it changes to prevent unwarranted dirty object tests
                    fltlcdData.BiasAdjustedIndicator = indValue

                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs())
                End If
            End If
        End If
    End Sub

    Private Sub txtTestNumber_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTestNumber.KeyUp
        'handles binding the control into the data types
        If (e.KeyCode = Keys.Enter) Then
            ' the test number has no Validating handler, so Enter commits whatever text is in the
            ' box.
            Me.txtTestNumber_Validated(sender, New System.EventArgs)
        End If
    End Sub

    Private Sub txtTestNumber_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTestNumber.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData) OrElse _
            mtsdTestData.TestNumber = Me.txtTestNumber.Text) Then

            'set the value and raise our events
            'avoid setting the data uness it actully changes, otherwise the test summary data can become dirty
            mtsdTestData.TestNumber = Me.txtTestNumber.Text

            mblnEdited = True
            RaiseEvent DataEdited(Me, New EventArgs())
        End If
    End Sub

    Private Sub txtComment_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtComment.KeyUp
        'handles binding the control into the data types
        If (e.KeyCode = Keys.Enter) Then
            ' Enter is caught on key-up, after the multiline box has already handled the key, and
            ' commits the text present at that moment.
            Me.txtComment_Validated(sender, New System.EventArgs)
        End If
    End Sub

    Private Sub txtComment_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComment.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData) OrElse _
            Me.txtComment.Text = mtsdTestData.TestComment) Then

            'set the test comment and raise the event
            'avoid setting the data uness it actully changes, otherwise the test summary data can become dirty
            mtsdTestData.TestComment = Me.txtComment.Text

            mblnEdited = True
            RaiseEvent DataEdited(Me, New EventArgs())
        End If
    End Sub

    Private Sub txtError_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtError.KeyUp
        'handles binding the control into the data types
        If (e.KeyCode = Keys.Enter) Then
            'validate the control
            Dim ctvlEventArgs As New CancelEventArgs
            ' pressing Enter does not move focus, so Validating and Validated would not fire on
            ' their own. This runs them by hand in the same order. A cancelled check skips the
            ' write, just as it does when the field loses focus.
            Me.txtError_Validating(sender, ctvlEventArgs)

            If Not (ctvlEventArgs.Cancel) Then
                Me.txtError_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub txtError_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtError.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the flow to load data mixing it in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                Dim decTemp As Decimal
                Dim ndecValue As Nullable(Of Decimal) = Nothing
                Dim blnEdited As Boolean = False

                ' text that does not parse clears the stored value to null. Normally that is only
                ' empty text, because Validating refuses everything else. Parsing follows the
                ' current culture's number format, so the decimal separator depends on the user's
                ' settings.
                If (Decimal.TryParse(Me.txtError.Text, decTemp)) Then
                    'the value is parsable, therefore value is the tmep or null if tmep is a bad parsing
                    'avoid having to set the data value unless it actully changes (i.e. the textbox has something in it thats not the same or the textbox is empty
                    'but infact the underlying data isnt)
                    blnEdited = fltlcdData.AvgAbsolutePercentDiff_ Is Nothing OrElse Decimal.Compare(fltlcdData.AvgAbsolutePercentDiff_.Value, decTemp) <> 0
                    ndecValue = New Nullable(Of Decimal)(decTemp)
                Else
                    ' empty text counts as an edit only when a value is currently stored, so
                    ' clearing an already-empty field raises no event.
                    blnEdited = fltlcdData.AvgAbsolutePercentDiff_ IsNot Nothing
                    ndecValue = Nothing
                End If

                If (blnEdited) Then
                    'the data is edited so set the new value and fire change notifications
                    fltlcdData.AvgAbsolutePercentDiff_ = ndecValue
                    ' the box is refilled from the stored value through its display accessor, so
                    ' it shows what the data now holds rather than the raw typed text.
                    txtError.Text = fltlcdData.AvgAbsolutePercentDiff()

                    mblnEdited = True
                    ' text-field handlers raise DataEdited with the TextBox as sender. The combo
                    ' and checkbox handlers pass Me, so listeners cannot rely on sender being one
                    ' or the other.
                    RaiseEvent DataEdited(sender, New EventArgs())
                End If
            End If
        End If
    End Sub

    Private Sub txtError_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtError.Validating
        Dim decTemp As Decimal
        ' unlike the hour fields, the difference has no range check. Any parsable decimal is
        ' accepted, negative ones included.
        If (Me.txtError.Text <> "") Then
            'a none-nothing string is only acceptiable if the value is a valid deciaml
            If Not (Decimal.TryParse(Me.txtError.Text, decTemp)) Then
                'the string passed in is non-nothing, but isnt a valid decimal so raise an error and cancel the event
                MsgBox(String.Format("{0} is not a valid numeric entry.", Me.txtError.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    Private Sub txtHoursUsed_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHoursUsed.KeyUp
        'handles binding the control into the data types
        If (e.KeyCode = Keys.Enter) Then
            'validate the control
            Dim ctvlEventArgs As New CancelEventArgs
            Me.txtHoursUsed_Validating(sender, ctvlEventArgs)

            If Not (ctvlEventArgs.Cancel) Then
                Me.txtHoursUsed_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub txtHoursUsed_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHoursUsed.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the flow to load data mixing it in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                Dim decTemp As Decimal
                Dim ndecValue As Nullable(Of Decimal) = Nothing
                Dim blnEdited As Boolean = False

                If (Decimal.TryParse(Me.txtHoursUsed.Text, decTemp)) Then
                    'the value is parsable, therefore value is the tmep or null if tmep is a bad parsing
                    'avoid having to set the data value unless it actully changes (i.e. the textbox has something in it thats not the same or the textbox is empty
                    'but infact the underlying data isnt)
                    blnEdited = fltlcdData.NumberOfHours_ Is Nothing OrElse Decimal.Compare(fltlcdData.NumberOfHours_.Value, decTemp) <> 0
                    ' the same parse-then-compare as the difference field. A value is written only
                    ' when it differs from the stored one, or when none is stored.
                    ndecValue = New Nullable(Of Decimal)(decTemp)
                Else
                    blnEdited = fltlcdData.NumberOfHours_ IsNot Nothing
                    ndecValue = Nothing
                End If

                If (blnEdited) Then
                    'the data is edited so set the new value and fire change notifications
                    fltlcdData.NumberOfHours_ = ndecValue
                    txtHoursUsed.Text = fltlcdData.NumberOfHours()

                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs())
                End If
            End If
        End If
    End Sub

    Private Sub txtHoursUsed_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtHoursUsed.Validating
        ' the initial value is never used for the range test, because a failed parse exits first.
        Dim decTemp As Decimal = Decimal.MinValue
        If (Me.txtHoursUsed.Text <> "") Then
            'a none-nothing string is only acceptiable if the value is a valid deciaml
            If Not (Decimal.TryParse(Me.txtHoursUsed.Text, decTemp)) Then
                'the string passed in is non-nothing, but isnt a valid decimal so raise an error and cancel the event
                MsgBox(String.Format("{0} is not a valid numeric entry.", Me.txtHoursUsed.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If

            ' accepted range is 0 to 2208 inclusive, compared as decimals, so 0 and 2208 pass
            ' while -0.5 and 2208.01 are refused. An empty box skips both checks and later clears
            ' the stored value. The same bounds and message are repeated in every excluded-hours
            ' field, so change them together.
            If Decimal.Compare(decTemp, Decimal.Zero) < 0 OrElse _
                Decimal.Compare(decTemp, 2208) > 0 Then
                'the string passed in is non-nothing, but isnt a valid decimal within range, so raise an error and cancel the event
                MsgBox(String.Format("{0} is not between 0 and 2208.", Me.txtHoursUsed.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    Private Sub txtFuel_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFuel.KeyUp
        'handles binding the control into the data types
        If (e.KeyCode = Keys.Enter) Then
            'validate the control
            Dim ctvlEventArgs As New CancelEventArgs
            Me.txtFuel_Validating(sender, ctvlEventArgs)

            If Not (ctvlEventArgs.Cancel) Then
                Me.txtFuel_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub txtFuel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFuel.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the flow to load data mixing it in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                Dim decTemp As Decimal
                Dim ndecValue As Nullable(Of Decimal) = Nothing
                Dim blnEdited As Boolean = False

                If (Decimal.TryParse(Me.txtFuel.Text, decTemp)) Then
                    'the value is parsable, therefore value is the tmep or null if tmep is a bad parsing
                    'avoid having to set the data value unless it actully changes (i.e. the textbox has something in it thats not the same or the textbox is empty
                    'but infact the underlying data isnt)
                    blnEdited = fltlcdData.NumberOfHoursExcludedForFuel_ Is Nothing OrElse Decimal.Compare(fltlcdData.NumberOfHoursExcludedForFuel_.Value, decTemp) <> 0
                    ndecValue = New Nullable(Of Decimal)(decTemp)
                Else
                    blnEdited = fltlcdData.NumberOfHoursExcludedForFuel_ IsNot Nothing
                    ndecValue = Nothing
                End If

                If (blnEdited) Then
                    'the data is edited so set the new value and fire change notifications
                    fltlcdData.NumberOfHoursExcludedForFuel_ = ndecValue
                    txtFuel.Text = fltlcdData.NumberOfHoursExcludedForFuel()

                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs())
                End If
            End If
        End If
    End Sub

    Private Sub txtFuel_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtFuel.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        If (Me.txtFuel.Text <> "") Then
            'a none-nothing string is only acceptiable if the value is a valid deciaml
            If Not (Decimal.TryParse(Me.txtFuel.Text, decTemp)) Then
                'the string passed in is non-nothing, but isnt a valid decimal so raise an error and cancel the event
                MsgBox(String.Format("{0} is not a valid numeric entry.", Me.txtFuel.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If

            ' same 0 to 2208 bounds as hours used.
            If Decimal.Compare(decTemp, Decimal.Zero) < 0 OrElse _
                Decimal.Compare(decTemp, 2208) > 0 Then
                'the string passed in is non-nothing, but isnt a valid decimal within range, so raise an error and cancel the event
                MsgBox(String.Format("{0} is not between 0 and 2208.", Me.txtFuel.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    Private Sub txtRamping_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRamping.KeyUp
        'handles binding the control into the data types
        If (e.KeyCode = Keys.Enter) Then
            'validate the control
            Dim ctvlEventArgs As New CancelEventArgs
            Me.txtRamping_Validating(sender, ctvlEventArgs)

            If Not (ctvlEventArgs.Cancel) Then
                Me.txtRamping_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub txtRamping_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRamping.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the flow to load data mixing it in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                Dim decTemp As Decimal
                Dim ndecValue As Nullable(Of Decimal) = Nothing
                Dim blnEdited As Boolean = False

                If (Decimal.TryParse(Me.txtRamping.Text, decTemp)) Then
                    'the value is parsable, therefore value is the tmep or null if tmep is a bad parsing
                    'avoid having to set the data value unless it actully changes (i.e. the textbox has something in it thats not the same or the textbox is empty
                    'but infact the underlying data isnt)
                    blnEdited = fltlcdData.NumberOfHoursExcludedRamping_ Is Nothing OrElse Decimal.Compare(fltlcdData.NumberOfHoursExcludedRamping_.Value, decTemp) <> 0
                    ndecValue = New Nullable(Of Decimal)(decTemp)
                Else
                    blnEdited = fltlcdData.NumberOfHoursExcludedRamping_ IsNot Nothing
                    ndecValue = Nothing
                End If

                If (blnEdited) Then
                    'the data is edited so set the new value and fire change notifications
                    fltlcdData.NumberOfHoursExcludedRamping_ = ndecValue
                    txtRamping.Text = fltlcdData.NumberOfHoursExcludedRamping()

                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs())
                End If
            End If
        End If
    End Sub

    Private Sub txtRamping_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRamping.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        If (Me.txtRamping.Text <> "") Then
            'a none-nothing string is only acceptiable if the value is a valid deciaml
            If Not (Decimal.TryParse(Me.txtRamping.Text, decTemp)) Then
                'the string passed in is non-nothing, but isnt a valid decimal so raise an error and cancel the event
                MsgBox(String.Format("{0} is not a valid numeric entry.", Me.txtRamping.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If

            ' same 0 to 2208 bounds as hours used.
            If Decimal.Compare(decTemp, Decimal.Zero) < 0 OrElse _
                Decimal.Compare(decTemp, 2208) > 0 Then
                'the string passed in is non-nothing, but isnt a valid decimal within range, so raise an error and cancel the event
                MsgBox(String.Format("{0} is not between 0 and 2208.", Me.txtRamping.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    Private Sub txtBypass_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBypass.KeyUp
        'handles binding the control into the data types
        If (e.KeyCode = Keys.Enter) Then
            'validate the control
            Dim ctvlEventArgs As New CancelEventArgs
            Me.txtBypass_Validating(sender, ctvlEventArgs)

            If Not (ctvlEventArgs.Cancel) Then
                Me.txtBypass_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub txtBypass_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBypass.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the flow to load data mixing it in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                Dim decTemp As Decimal
                Dim ndecValue As Nullable(Of Decimal) = Nothing
                Dim blnEdited As Boolean = False

                If (Decimal.TryParse(Me.txtBypass.Text, decTemp)) Then
                    'the value is parsable, therefore value is the tmep or null if tmep is a bad parsing
                    'avoid having to set the data value unless it actully changes (i.e. the textbox has something in it thats not the same or the textbox is empty
                    'but infact the underlying data isnt)
                    blnEdited = fltlcdData.NumberOfHoursExcludedBypass_ Is Nothing OrElse Decimal.Compare(fltlcdData.NumberOfHoursExcludedBypass_.Value, decTemp) <> 0
                    ndecValue = New Nullable(Of Decimal)(decTemp)
                Else
                    blnEdited = fltlcdData.NumberOfHoursExcludedBypass_ IsNot Nothing
                    ndecValue = Nothing
                End If

                If (blnEdited) Then
                    'the data is edited so set the new value and fire change notifications
                    fltlcdData.NumberOfHoursExcludedBypass_ = ndecValue
                    txtBypass.Text = fltlcdData.NumberOfHoursExcludedBypass()

                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs())
                End If
            End If
        End If
    End Sub

    Private Sub txtBypass_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBypass.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        If (Me.txtBypass.Text <> "") Then
            'a none-nothing string is only acceptiable if the value is a valid deciaml
            If Not (Decimal.TryParse(Me.txtBypass.Text, decTemp)) Then
                'the string passed in is non-nothing, but isnt a valid decimal so raise an error and cancel the event
                MsgBox(String.Format("{0} is not a valid numeric entry.", Me.txtBypass.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If

            ' same 0 to 2208 bounds as hours used.
            If Decimal.Compare(decTemp, Decimal.Zero) < 0 OrElse _
                Decimal.Compare(decTemp, 2208) > 0 Then
                'the string passed in is non-nothing, but isnt a valid decimal within range, so raise an error and cancel the event
                MsgBox(String.Format("{0} is not between 0 and 2208.", Me.txtBypass.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    Private Sub txtPreRATA_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPreRATA.KeyUp
        'handles binding the control into the data types
        If (e.KeyCode = Keys.Enter) Then
            'validate the control
            Dim ctvlEventArgs As New CancelEventArgs
            Me.txtPreRATA_Validating(sender, ctvlEventArgs)

            If Not (ctvlEventArgs.Cancel) Then
                Me.txtPreRATA_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub txtPreRATA_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPreRATA.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the flow to load data mixing it in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                Dim decTemp As Decimal
                Dim ndecValue As Nullable(Of Decimal) = Nothing
                Dim blnEdited As Boolean = False

                If (Decimal.TryParse(Me.txtPreRATA.Text, decTemp)) Then
                    'the value is parsable, therefore value is the tmep or null if tmep is a bad parsing
                    'avoid having to set the data value unless it actully changes (i.e. the textbox has something in it thats not the same or the textbox is empty
                    'but infact the underlying data isnt)
                    blnEdited = fltlcdData.NumberOfHoursExcludedPreRATA_ Is Nothing OrElse Decimal.Compare(fltlcdData.NumberOfHoursExcludedPreRATA_.Value, decTemp) <> 0
                    ndecValue = New Nullable(Of Decimal)(decTemp)
                Else
                    blnEdited = fltlcdData.NumberOfHoursExcludedPreRATA_ IsNot Nothing
                    ndecValue = Nothing
                End If

                If (blnEdited) Then
                    'the data is edited so set the new value and fire change notifications
                    fltlcdData.NumberOfHoursExcludedPreRATA_ = ndecValue
                    txtPreRATA.Text = fltlcdData.NumberOfHoursExcludedPreRATA()

                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs())
                End If
            End If
        End If
    End Sub

    Private Sub txtPreRATA_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPreRATA.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        If (Me.txtPreRATA.Text <> "") Then
            'a none-nothing string is only acceptiable if the value is a valid deciaml
            If Not (Decimal.TryParse(Me.txtPreRATA.Text, decTemp)) Then
                'the string passed in is non-nothing, but isnt a valid decimal so raise an error and cancel the event
                MsgBox(String.Format("{0} is not a valid numeric entry.", Me.txtPreRATA.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If

            ' same 0 to 2208 bounds as hours used.
            If Decimal.Compare(decTemp, Decimal.Zero) < 0 OrElse _
                Decimal.Compare(decTemp, 2208) > 0 Then
                'the string passed in is non-nothing, but isnt a valid decimal within range, so raise an error and cancel the event
                MsgBox(String.Format("{0} is not between 0 and 2208.", Me.txtPreRATA.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    Private Sub txtTest_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTest.KeyUp
        'handles binding the control into the data types
        If (e.KeyCode = Keys.Enter) Then
            'validate the control
            Dim ctvlEventArgs As New CancelEventArgs
            Me.txtTest_Validating(sender, ctvlEventArgs)

            If Not (ctvlEventArgs.Cancel) Then
                Me.txtTest_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub txtTest_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTest.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the flow to load data mixing it in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                Dim decTemp As Decimal
                Dim ndecValue As Nullable(Of Decimal) = Nothing
                Dim blnEdited As Boolean = False

                If (Decimal.TryParse(Me.txtTest.Text, decTemp)) Then
                    'the value is parsable, therefore value is the tmep or null if tmep is a bad parsing
                    'avoid having to set the data value unless it actully changes (i.e. the textbox has something in it thats not the same or the textbox is empty
                    'but infact the underlying data isnt)
                    blnEdited = fltlcdData.NumberOfHoursExcludedTest_ Is Nothing OrElse Decimal.Compare(fltlcdData.NumberOfHoursExcludedTest_.Value, decTemp) <> 0
                    ndecValue = New Nullable(Of Decimal)(decTemp)
                Else
                    blnEdited = fltlcdData.NumberOfHoursExcludedTest_ IsNot Nothing
                    ndecValue = Nothing
                End If

                If (blnEdited) Then
                    'the data is edited so set the new value and fire change notifications
                    fltlcdData.NumberOfHoursExcludedTest_ = ndecValue
                    txtTest.Text = fltlcdData.NumberOfHoursExcludedTest()

                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs())
                End If
            End If
        End If
    End Sub

    Private Sub txtTest_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTest.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        If (Me.txtTest.Text <> "") Then
            'a none nothign string is only acceptible if the value is a valid deciaml
            If Not (Decimal.TryParse(Me.txtTest.Text, decTemp)) Then
                'the string passed in is non-nothing, but isnt a valid decimal so raise an error and cancel the event
                MsgBox(String.Format("{0} is not a valid numeric entry.", Me.txtTest.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If

            ' same 0 to 2208 bounds as hours used.
            If Decimal.Compare(decTemp, Decimal.Zero) < 0 OrElse _
                            Decimal.Compare(decTemp, 2208) > 0 Then
                'the string passed in is non-nothing, but isnt a valid decimal within range, so raise an error and cancel the event
                MsgBox(String.Format("{0} is not between 0 and 2208.", Me.txtTest.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    Private Sub txtMainBypass_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMainBypass.KeyUp
        'handles binding the control into the data types
        If (e.KeyCode = Keys.Enter) Then
            'validate the control
            Dim ctvlEventArgs As New CancelEventArgs
            Me.txtMainBypass_Validating(sender, ctvlEventArgs)

            If Not (ctvlEventArgs.Cancel) Then
                Me.txtMainBypass_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub txtMainBypass_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMainBypass.Validated
        'handles binding the control into the data types
        If Not (IsNothing(mtsdTestData)) Then
            'get the flow to load data mixing it in
            Dim fltlcdData As FlowToLoadCheckData = Nothing
            If (mtsdTestData.Items.Count > 0) Then
                fltlcdData = TryCast(mtsdTestData.Items(0), FlowToLoadCheckData)
            End If

            If Not (IsNothing(fltlcdData)) Then
                Dim decTemp As Decimal
                Dim ndecValue As Nullable(Of Decimal) = Nothing
                Dim blnEdited As Boolean = False

                If (Decimal.TryParse(Me.txtMainBypass.Text, decTemp)) Then
                    'the value is parsable, therefore value is the tmep or null if tmep is a bad parsing
                    'avoid having to set the data value unless it actully changes (i.e. the textbox has something in it thats not the same or the textbox is empty
                    'but infact the underlying data isnt)
                    blnEdited = fltlcdData.NumberOfHoursExcMainBypass_ Is Nothing OrElse Decimal.Compare(fltlcdData.NumberOfHoursExcMainBypass_.Value, decTemp) <> 0
                    ndecValue = New Nullable(Of Decimal)(decTemp)
                Else
                    blnEdited = fltlcdData.NumberOfHoursExcMainBypass_ IsNot Nothing
                    ndecValue = Nothing
                End If

                If (blnEdited) Then
                    'the data is edited so set the new value and fire change notifications
                    fltlcdData.NumberOfHoursExcMainBypass_ = ndecValue
                    txtMainBypass.Text = fltlcdData.NumberOfHoursExcMainBypass()

                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs())
                End If
            End If
        End If
    End Sub

    Private Sub txtMainBypass_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMainBypass.Validating
        Dim decTemp As Decimal = Decimal.MinValue
        If (Me.txtMainBypass.Text <> "") Then
            'a none-nothing string is only acceptiable if the value is a valid deciaml
            If Not (Decimal.TryParse(Me.txtMainBypass.Text, decTemp)) Then
                'the string passed in is non-nothing, but isnt a valid decimal so raise an error and cancel the event
                MsgBox(String.Format("{0} is not a valid numeric entry.", Me.txtMainBypass.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If

            ' same 0 to 2208 bounds as hours used.
            If Decimal.Compare(decTemp, Decimal.Zero) < 0 OrElse _
                Decimal.Compare(decTemp, 2208) > 0 Then
                'the string passed in is non-nothing, but isnt a valid decimal within range, so raise an error and cancel the event
                MsgBox(String.Format("{0} is not between 0 and 2208.", Me.txtMainBypass.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
