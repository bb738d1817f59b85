' Edits a fuel flow-to-load QA test record inside a form control. It shows the fields of a
' TestSummaryData and of its first item, a FuelFlowToLoadTestData, and writes user changes
' straight back into those same objects. Records arrive through Setup or the QATestSummaryData
' property. Both refuse any record whose test type is not FuelFlowToLoad, then call
' DisplayTestData to fill the inputs and clear the edited flag. Each editable input follows one
' pattern: a Validating handler rejects bad text and keeps focus, and a Validated handler compares
' the parsed value with the record, stores it only when it differs, sets the edited flag and
' raises DataEdited. Pressing Enter in a text box, or picking a combo box item, runs that same
' path without leaving the control.
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan

Namespace Lantarel.Breeze.UI.Editors.QA
''' <summary>
''' This is the class for the fuel flow to load qa check.
''' </summary>
''' <remarks></remarks>
Public Class FFTLCheck
    Implements Editors.QA.IQATestDataView

    ''' <summary>
    ''' Record being edited. The handlers write into this object directly, so whoever passed it in
    ''' sees the changes without a separate save step. It is Nothing while no valid fuel
    ''' flow-to-load record is attached, and then every Validated handler exits early.
    ''' </summary>
    Private mtsdTestData As TestSummaryData = Nothing 'Test data
    Private mtsdOriginalData As TestSummaryData = Nothing
    Private msysSystem As XmlMonPlan.MonitoringSystemData = Nothing 'System data

    ''' <summary>
    ''' Set by each Validated handler that actually changes the record. Cleared only after a Setup
    ''' call or a QATestSummaryData assignment, never by a user action.
    ''' </summary>
    Private mblnEdited As Boolean = False 'Flags whether or not the data has been edited.
    ''' <summary>
    ''' Changed only through the ReadOnly property, which also locks the inputs.
    ''' </summary>
    Private mblnReadOnly As Boolean = False 'Flags whether or not the data can by edited.

    'Used to check if mpFrame should be visible.
    Public Function CheckQATestType() As Boolean Implements IQATestDataView.CheckQATestType

        ' With no record attached the answer is False rather than an error, so this can be asked
        ' before Setup.
        If mtsdTestData Is Nothing Then Return False
        Return mtsdTestData.TestTypeCode = TestTypeCodeType.FuelFlowToLoad
    End Function
#Region " Properties and Settable Field Variables "

    ''' <summary>
    ''' Hidden from the designer's property grid because the value only has meaning at run time.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property HasBeenEdited() As Boolean Implements IQATestDataView.HasBeenEdited
        Get
            Return mblnEdited
        End Get
    End Property

    ''' <summary>
    ''' Only MonitorPlan and Setup touch this field.
    ''' </summary>
    Private mmpMonPlan As MonitoringPlan
    <System.ComponentModel.Browsable(False)> _
     Public Property MonitorPlan() As MonitoringPlan Implements IQATestDataView.MonitorPlan
        Get
            Return mmpMonPlan
        End Get
        Set(ByVal value As MonitoringPlan)
            ' The plan is stored and the inputs are redrawn from the current test record.
            mmpMonPlan = value
            DisplayTestData()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property QATestSummaryData() As TestSummaryData Implements IQATestDataView.QATestSummaryData
        Get
            Return mtsdTestData
        End Get
        Set(ByVal Value As TestSummaryData)
            ' A record of another test type is refused: an error message is raised and the control
            ' is left with no record rather than the wrong one. Assigning Nothing simply clears
            ' the control.
            If (Value IsNot Nothing) AndAlso (Value.TestTypeCode <> TestTypeCodeType.FuelFlowToLoad) Then
                Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, "BUIQA-0037", String.Format("Attempting to use a Fuel Flow-to-Load Check control for a non-FFTL check type test, " & "test type '{0}'.", Common.General.FirstEnumName(Value.TestTypeCode)))
                mtsdTestData = Nothing
            Else
                mtsdTestData = Value
            End If

            ' The frame is enabled only while a record is attached, so with no record the user
            ' cannot type into inputs whose changes the handlers would drop.
            fraFFTL.Enabled = (mtsdTestData IsNot Nothing)
            DisplayTestData()
            ' Cleared after the redraw, so change handlers fired while the combo boxes are filled
            ' cannot leave a freshly loaded record marked as edited.
            mblnEdited = False
        End Set
    End Property

    ''' <summary>
    ''' Fixed answer whatever record is attached, because this view only handles fuel flow-to-load
    ''' tests.
    ''' </summary>
    Public ReadOnly Property QATestType() As TestTypeCodeType Implements IQATestDataView.QATestType
        Get
            Return TestTypeCodeType.FuelFlowToLoad
        End Get
    End Property

    Public Property [ReadOnly]() As Boolean Implements IQATestDataView.[ReadOnly]
        Get
            Return mblnReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Controls are touched only when the value actually changes. Combo boxes have no
            ' ReadOnly property, so they are disabled instead. The USP, MID, year and quarter
            ' boxes are left alone because no handler writes them back.
            If mblnReadOnly <> Value Then
                mblnReadOnly = Value

                cmbTestReason.Enabled = Not mblnReadOnly
                cmbTestResult.Enabled = Not mblnReadOnly
                cmbBasis.Enabled = Not mblnReadOnly
                txtTestNumber.ReadOnly = mblnReadOnly
                txtComment.ReadOnly = mblnReadOnly
                txtError.ReadOnly = mblnReadOnly
                txtHoursUsed.ReadOnly = mblnReadOnly
                txtCoFire.ReadOnly = mblnReadOnly
                txtRamping.ReadOnly = mblnReadOnly
                txtLowLoad.ReadOnly = mblnReadOnly
            End If
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Applies the same type check as the QATestSummaryData setter and also stores the monitoring
    ''' plan. The order matters: record and plan are stored, the frame is enabled, the inputs are
    ''' redrawn once, and only then is the edited flag cleared.
    ''' </summary>
    Public Sub Setup(ByVal tsdTestSummaryData As XmlQACert.TestSummaryData, ByVal mpMonitoringPlan As XmlMonPlan.MonitoringPlan) Implements IQATestDataView.Setup
        If (tsdTestSummaryData IsNot Nothing) AndAlso _
                (tsdTestSummaryData.TestTypeCode <> TestTypeCodeType.FuelFlowToLoad) Then
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, "BUIQA-0038", String.Format("Attaempting to use a Fuel Flow-to-Load check control for a " & "non FFTL check, test type '{0}'.", Common.General.FirstEnumName(tsdTestSummaryData.TestTypeCode)))
            mtsdTestData = Nothing
        Else
            mtsdTestData = tsdTestSummaryData
        End If
        mmpMonPlan = mpMonitoringPlan
        fraFFTL.Enabled = (mtsdTestData IsNot Nothing)
        Me.DisplayTestData()
        mblnEdited = False
    End Sub

    Public Sub New()
        InitializeComponent()
        ' The lists are filled once here, before any Setup call can show a record, so the names
        ' DisplayTestData writes can match an item.
        InitializeComboBoxes() 'Initially fill in comboboxes
    End Sub

    ''' <summary>
    ''' Fills in the comboboxes with the choices that go in them.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeComboBoxes()
        ' Each list is cleared first, so calling this again does not duplicate items.
        cmbTestReason.Items.Clear()
        ' Items are enum member names in declaration order, each value once under its first
        ' declared (schema) name. The Validating and Validated handlers parse the text back by the
        ' same names, so the displayed text must stay the plain member name.
        For Each strItem As String In System.Enum.GetNames(GetType(TestReasonCodeType))
            Dim trtReasonCode As TestReasonCodeType = CType(System.Enum.Parse(GetType(TestReasonCodeType), strItem), TestReasonCodeType)
            If Common.General.FirstEnumName(trtReasonCode) <> strItem Then Continue For
            ' Only these three reason codes are offered. Every other code, including None, is
            ' skipped.
            Select Case trtReasonCode
                Case TestReasonCodeType.DIAG, TestReasonCodeType.Quality_Assurance, TestReasonCodeType.RECERT
                    'Do nothing, these are the reason codes that are valid

                Case Else
                    'Not a valid code for this test, continue to next loop.
                    Continue For
            End Select
            cmbTestReason.Items.Add(strItem)
        Next
        cmbTestResult.Items.Clear()
        For Each strItem As String In System.Enum.GetNames(GetType(TestSummaryTestResultCodeType))
            Dim ttrcResultCode As TestSummaryTestResultCodeType = CType(System.Enum.Parse(GetType(TestSummaryTestResultCodeType), strItem), TestSummaryTestResultCodeType)
            If Common.General.FirstEnumName(ttrcResultCode) <> strItem Then Continue For
            ' Five result codes are offered. None and every other code are left out, and
            ' DisplayTestData shows None as blank text.
            Select Case ttrcResultCode
                Case TestSummaryTestResultCodeType.Passed, _
                    TestSummaryTestResultCodeType.Failed, _
                    TestSummaryTestResultCodeType.Aborted, _
                    TestSummaryTestResultCodeType.INC, _
                    TestSummaryTestResultCodeType.IGNORED
                    'These are the valid codes for this test, do nothing
                Case Else
                    Continue For
            End Select
            cmbTestResult.Items.Add(strItem)
        Next
        cmbBasis.Items.Clear()
        For Each strItem As String In System.Enum.GetNames(GetType(TestBasisCodeType))
            Dim tbcBasis As TestBasisCodeType = CType(System.Enum.Parse(GetType(TestBasisCodeType), strItem), TestBasisCodeType)
            If Common.General.FirstEnumName(tbcBasis) <> strItem Then Continue For
            ' None is the unset marker and is shown as empty text, so it is never offered as a
            ' choice. Every other basis code is listed.
            If tbcBasis = TestBasisCodeType.None Then Continue For
            cmbBasis.Items.Add(strItem)
        Next
    End Sub

    ''' <summary>
    ''' Updates the inputs with the data
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisplayTestData()
        ' Summary fields come from the record itself, and the detail fields from its first item.
        If mtsdTestData IsNot Nothing Then
            txtUSP.Text = mtsdTestData.USPID
            txtMID.Text = mtsdTestData.MonitoringSystemID
            txtTestNumber.Text = mtsdTestData.TestNumber

            ' Unset codes (None) show as empty text rather than the word None. This matches the
            ' Validated handlers, which map empty text back to None.
            If mtsdTestData.TestReasonCode <> TestReasonCodeType.None Then
                cmbTestReason.Text = Common.General.FirstEnumName(mtsdTestData.TestReasonCode)
            Else
                cmbTestReason.Text = ""
            End If

            If mtsdTestData.TestResultCode <> TestSummaryTestResultCodeType.None Then
                cmbTestResult.Text = Common.General.FirstEnumName(mtsdTestData.TestResultCode)
            Else
                cmbTestResult.Text = ""
            End If
            txtYear.Text = mtsdTestData.Year
            txtQuarter.Text = mtsdTestData.Quarter
            txtComment.Text = mtsdTestData.TestComment

            Dim ffttdData As FuelFlowToLoadTestData = Nothing
            ' The detail values live in the first entry of Items. If that entry is missing or of
            ' another type, the detail inputs are blanked while the summary fields still show.
            If mtsdTestData.Items.Count > 0 Then
                ffttdData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadTestData)
            End If
            If ffttdData IsNot Nothing Then
                ' Each box gets the record's text form of its value. The Validated handlers
                ' rewrite the box from these same properties after saving, so an edited box and a
                ' reloaded box look alike.
                txtError.Text = ffttdData.AverageDifference
                If ffttdData.TestBasisCode <> TestBasisCodeType.None Then
                    cmbBasis.Text = Common.General.FirstEnumName(ffttdData.TestBasisCode)
                Else
                    cmbBasis.Text = ""
                End If
                txtHoursUsed.Text = ffttdData.NumberOfHoursUsed
                txtCoFire.Text = ffttdData.NumberOfHoursExcludedCofiring
                txtRamping.Text = ffttdData.NumberOfHoursExcludedRamping
                txtLowLoad.Text = ffttdData.NumberOfHoursExcludedLowRange
            Else
                txtError.Text = ""
                cmbBasis.Text = ""
                txtHoursUsed.Text = ""
                txtCoFire.Text = ""
                txtRamping.Text = ""
                txtLowLoad.Text = ""
            End If
            ffttdData = Nothing
        Else
            txtUSP.Text = ""
            txtMID.Text = ""
            txtTestNumber.Text = ""
            cmbTestReason.Text = ""
            cmbTestResult.Text = ""
            txtYear.Text = ""
            txtQuarter.Text = ""
            txtComment.Text = ""
            txtError.Text = ""
            cmbBasis.Text = ""
            txtHoursUsed.Text = ""
            txtCoFire.Text = ""
            txtRamping.Text = ""
            txtLowLoad.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A list pick is saved at once, skipping cmbBasis_Validating, because every item in the list
    ''' is a valid member name.
    ''' </summary>
    Private Sub cmbBasis_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBasis.SelectedIndexChanged
        cmbBasis_Validated(Me, New EventArgs) 'Index changing so do check to save the changes
    End Sub

    ''' <summary>
    ''' The basis is stored on the detail record, not the summary. Without a FuelFlowToLoadTestData
    ''' in Items(0), the choice is not saved and no message is shown.
    ''' </summary>
    Private Sub cmbBasis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBasis.Validated
        If mtsdTestData Is Nothing Then Exit Sub 'Don't continue if not tied to data

        Dim ffttdData As FuelFlowToLoadTestData = Nothing
        If mtsdTestData.Items.Count > 0 Then
            ffttdData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadTestData)
        End If
        If ffttdData Is Nothing Then Exit Sub 'Couldn't get the data apparently, so don't continue

        Dim blnUpdate As Boolean = False
        Dim tbcBasisCode As TestBasisCodeType = TestBasisCodeType.None
        ' Enum.IsDefined and Enum.Parse match the exact, case-sensitive member name, so typed text
        ' must equal a listed name. Any other text is treated as clearing the basis to None.
        ' Example: stored basis None with empty text gives no update; a stored basis with empty
        ' text stores None and raises DataEdited.
        If (cmbBasis.Text <> "") AndAlso System.Enum.IsDefined(GetType(TestBasisCodeType), cmbBasis.Text) Then
            tbcBasisCode = CType(System.Enum.Parse(GetType(TestBasisCodeType), cmbBasis.Text), TestBasisCodeType)
            blnUpdate = (ffttdData.TestBasisCode = TestBasisCodeType.None) OrElse (ffttdData.TestBasisCode <> tbcBasisCode)
        Else
            'No Valid Enum item selected.
            tbcBasisCode = TestBasisCodeType.None
            blnUpdate = (ffttdData.TestBasisCode <> tbcBasisCode)
        End If

        ' Only a real change touches the record, sets the flag and raises DataEdited.
        ' Re-validating unchanged text, which happens on every focus loss, therefore stays quiet.
        If blnUpdate Then
            ffttdData.TestBasisCode = tbcBasisCode
            mblnEdited = True
            RaiseEvent DataEdited(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Empty text passes and means no basis; any other text must be an exact member name.
    ''' Cancelling keeps focus in the box, so cmbBasis_Validated does not run until the text is
    ''' fixed or cleared.
    ''' </summary>
    Private Sub cmbBasis_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbBasis.Validating
        If (cmbBasis.Text <> "") AndAlso _
            (Not System.Enum.IsDefined(GetType(TestBasisCodeType), cmbBasis.Text)) Then
            MsgBox(String.Format("{0} is not a valid test basis.", cmbBasis.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' As with the basis list, a picked item is stored immediately, without the Validating check.
    ''' </summary>
    Private Sub cmbTestReason_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTestReason.SelectedIndexChanged
        cmbTestReason_Validated(Me, New EventArgs) 'Index changing so do check to save the changes
    End Sub

    ''' <summary>
    ''' The reason code sits on the summary record itself, so unlike the basis it needs only an
    ''' attached record.
    ''' </summary>
    Private Sub cmbTestReason_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTestReason.Validated
        If mtsdTestData Is Nothing Then Exit Sub 'Don't save changes if no control

        Dim trtReasonCode As TestReasonCodeType = TestReasonCodeType.None
        Dim blnUpdate As Boolean = False
        ' Example: stored reason None and the user picks RECERT. IsDefined passes, Parse gives
        ' RECERT, the None test makes blnUpdate True, and the record is updated. Picking the
        ' stored value again leaves blnUpdate False.
        If (cmbTestReason.Text <> "") AndAlso System.Enum.IsDefined(GetType(TestReasonCodeType), cmbTestReason.Text) Then
            trtReasonCode = CType(System.Enum.Parse(GetType(TestReasonCodeType), cmbTestReason.Text), TestReasonCodeType)
            blnUpdate = (mtsdTestData.TestReasonCode = TestReasonCodeType.None) OrElse (mtsdTestData.TestReasonCode <> trtReasonCode)
        Else
            trtReasonCode = TestReasonCodeType.None
            blnUpdate = (mtsdTestData.TestReasonCode <> trtReasonCode)
        End If
        If blnUpdate Then
            mtsdTestData.TestReasonCode = trtReasonCode
            mblnEdited = True
            RaiseEvent DataEdited(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the basis check: empty text passes, and any other text must be an exact member
    ''' name.
    ''' </summary>
    Private Sub cmbTestReason_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbTestReason.Validating
        If (cmbTestReason.Text <> "") AndAlso _
            Not System.Enum.IsDefined(GetType(TestReasonCodeType), cmbTestReason.Text) Then
            MsgBox(String.Format("{0} is not a valid test reason.", cmbTestReason.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub cmbTestResult_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTestResult.SelectedIndexChanged
        cmbTestResult_Validated(Me, New EventArgs) 'Index changing so do check to save the changes
    End Sub

    ''' <summary>
    ''' Mirrors cmbTestReason_Validated for the result code. Empty or unrecognized text stores None.
    ''' </summary>
    Private Sub cmbTestResult_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTestResult.Validated
        If mtsdTestData Is Nothing Then Exit Sub 'Don't save changes if no control

        Dim ttrcResultCode As TestSummaryTestResultCodeType = TestSummaryTestResultCodeType.None
        Dim blnUpdate As Boolean = False

        If (cmbTestResult.Text <> "") AndAlso System.Enum.IsDefined(GetType(TestSummaryTestResultCodeType), cmbTestResult.Text) Then
            ttrcResultCode = CType(System.Enum.Parse(GetType(TestSummaryTestResultCodeType), cmbTestResult.Text), TestSummaryTestResultCodeType)
            blnUpdate = (mtsdTestData.TestResultCode = TestSummaryTestResultCodeType.None) OrElse (mtsdTestData.TestResultCode <> ttrcResultCode)
        Else
            'No Valid Enum item selected.
            ttrcResultCode = TestSummaryTestResultCodeType.None
            blnUpdate = (mtsdTestData.TestResultCode <> ttrcResultCode)
        End If
        If blnUpdate Then
            mtsdTestData.TestResultCode = ttrcResultCode
            mblnEdited = True
            RaiseEvent DataEdited(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' A cancel here keeps the user in the result box until the text names a member or is cleared.
    ''' </summary>
    Private Sub cmbTestResult_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbTestResult.Validating
        If (cmbTestResult.Text <> "") AndAlso _
            (Not System.Enum.IsDefined(GetType(TestSummaryTestResultCodeType), cmbTestResult.Text)) Then
            MsgBox(String.Format("{0} is not a valid test result.", cmbTestResult.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Enter saves the test number without moving focus. This box has no Validating handler, so any
    ''' text is accepted, including empty text.
    ''' </summary>
    Private Sub txtTestNumber_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTestNumber.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            txtTestNumber_Validated(sender, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Plain string comparison: only an actual text change updates the record and raises
    ''' DataEdited, with this control as sender.
    ''' </summary>
    Private Sub txtTestNumber_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTestNumber.Validated
        If mtsdTestData Is Nothing Then Exit Sub

        If mtsdTestData.TestNumber <> txtTestNumber.Text Then
            mtsdTestData.TestNumber = txtTestNumber.Text
            mblnEdited = True
            RaiseEvent DataEdited(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Same Enter shortcut as the test number box.
    ''' </summary>
    Private Sub txtComment_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtComment.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            txtComment_Validated(sender, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' The comment is stored exactly as typed, including empty text.
    ''' </summary>
    Private Sub txtComment_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComment.Validated
        If mtsdTestData Is Nothing Then Exit Sub

        If mtsdTestData.TestComment <> txtComment.Text Then
            mtsdTestData.TestComment = txtComment.Text
            mblnEdited = True
            RaiseEvent DataEdited(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Enter runs the same two steps as a focus change. Validating runs first, and Validated runs
    ''' only if it was not cancelled, so the message box and the save behave as they do on leaving
    ''' the box.
    ''' </summary>
    Private Sub txtError_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtError.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            Dim ce As New System.ComponentModel.CancelEventArgs
            txtError_Validating(sender, ce)
            If Not (ce.Cancel) Then
                txtError_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empty or unparseable text clears the stored value rather than keeping the old one. Example:
    ''' a stored 1.5 and the text "1.50" parse to equal decimals, so nothing is saved; the text ""
    ''' sets the value to Nothing and raises DataEdited.
    ''' </summary>
    Private Sub txtError_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtError.Validated
        If mtsdTestData Is Nothing Then Exit Sub 'Don't save values if no data

        Dim ffttdData As FuelFlowToLoadTestData = Nothing
        If mtsdTestData.Items.Count > 0 Then
            ffttdData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadTestData)
        End If
        If ffttdData Is Nothing Then Exit Sub 'Couldn't get the record, so don't try to save the value

        Dim decError As Decimal
        Dim ndecValue As Nullable(Of Decimal) = Nothing
        Dim blnSave As Boolean = False
        ' Decimal.TryParse uses the current culture, so the accepted decimal and group separators
        ' follow the user's regional settings.
        If Decimal.TryParse(txtError.Text, decError) Then
            blnSave = ((Not (ffttdData.AverageDifference_.HasValue)) OrElse (ffttdData.AverageDifference_.Value <> decError))
            ndecValue = decError
        Else
            'Value not parsed
            blnSave = ffttdData.AverageDifference_.HasValue
            ndecValue = Nothing
        End If

        If blnSave Then
            ffttdData.AverageDifference_ = ndecValue
            ' After saving, the box is rewritten from the record so it shows the stored form of
            ' the value.
            txtError.Text = ffttdData.AverageDifference
            mblnEdited = True
            ' The numeric handlers pass the text box as the DataEdited sender, while the combo box
            ' and plain text handlers pass Me.
            RaiseEvent DataEdited(sender, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' For this value only parseability is checked. There is no range limit as on the hour fields,
    ''' so negative numbers are accepted.
    ''' </summary>
    Private Sub txtError_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtError.Validating
        Dim decError As Decimal
        If (txtError.Text <> "") AndAlso (Not Decimal.TryParse(txtError.Text, decError)) Then
            MsgBox(String.Format("{0} is not a valid numeric entry.", txtError.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Same Enter path as the error box: validate first, then save only if not cancelled.
    ''' </summary>
    Private Sub txtHoursUsed_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHoursUsed.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            Dim ce As New System.ComponentModel.CancelEventArgs
            txtHoursUsed_Validating(sender, ce)
            If Not (ce.Cancel) Then
                txtHoursUsed_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same compare-then-save rule as txtError_Validated, applied to the hours-used value.
    ''' </summary>
    Private Sub txtHoursUsed_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHoursUsed.Validated
        If mtsdTestData Is Nothing Then Exit Sub 'Don't save values if no data

        Dim ffttdData As FuelFlowToLoadTestData = Nothing
        If mtsdTestData.Items.Count > 0 Then
            ffttdData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadTestData)
        End If
        If ffttdData Is Nothing Then Exit Sub 'Couldn't get the record, so don't try to save the value

        Dim decHoursUsed As Decimal
        Dim ndecValue As Nullable(Of Decimal) = Nothing
        Dim blnSave As Boolean = False
        If Decimal.TryParse(txtHoursUsed.Text, decHoursUsed) Then
            blnSave = ((Not (ffttdData.NumberOfHoursUsed_.HasValue)) OrElse (ffttdData.NumberOfHoursUsed_.Value <> decHoursUsed))
            ndecValue = decHoursUsed
        Else
            'Value not parsed
            blnSave = ffttdData.NumberOfHoursUsed_.HasValue
            ndecValue = Nothing
        End If

        If blnSave Then
            ffttdData.NumberOfHoursUsed_ = ndecValue
            txtHoursUsed.Text = ffttdData.NumberOfHoursUsed
            mblnEdited = True
            RaiseEvent DataEdited(sender, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Hour values must parse and lie within 0 to 2208 inclusive. Example: 2208 passes, while
    ''' 2208.5 and -1 are refused. Empty text passes here and later clears the stored value.
    ''' </summary>
    Private Sub txtHoursUsed_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtHoursUsed.Validating
        Dim decHoursUsed As Decimal = Decimal.MinValue
        If txtHoursUsed.Text <> "" Then
            If Not Decimal.TryParse(txtHoursUsed.Text, decHoursUsed) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtHoursUsed.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            ElseIf (decHoursUsed < 0) OrElse (decHoursUsed > 2208D) Then
                MsgBox(String.Format("{0} is not between 0 and 2208.", txtHoursUsed.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter on the cofiring box validates before saving, like the other hour boxes.
    ''' </summary>
    Private Sub txtCoFire_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCoFire.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            Dim ce As New System.ComponentModel.CancelEventArgs
            txtCoFire_Validating(sender, ce)
            If Not (ce.Cancel) Then
                txtCoFire_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the cofiring exclusion hours. Parsing, clearing on empty text and the change check
    ''' follow the hours-used handler.
    ''' </summary>
    Private Sub txtCoFire_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCoFire.Validated
        If mtsdTestData Is Nothing Then Exit Sub 'Don't save values if no data

        Dim ffttdData As FuelFlowToLoadTestData = Nothing
        If mtsdTestData.Items.Count > 0 Then
            ffttdData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadTestData)
        End If
        If ffttdData Is Nothing Then Exit Sub 'Couldn't get the record, so don't try to save the value

        Dim decHoursCoFire As Decimal
        Dim ndecValue As Nullable(Of Decimal) = Nothing
        Dim blnSave As Boolean = False
        If Decimal.TryParse(txtCoFire.Text, decHoursCoFire) Then
            blnSave = ((Not (ffttdData.NumberOfHoursExcludedCofiring_.HasValue)) OrElse (ffttdData.NumberOfHoursExcludedCofiring_.Value <> decHoursCoFire))
            ndecValue = decHoursCoFire
        Else
            'Value not parsed
            blnSave = ffttdData.NumberOfHoursExcludedCofiring_.HasValue
            ndecValue = Nothing
        End If

        If blnSave Then
            ffttdData.NumberOfHoursExcludedCofiring_ = ndecValue
            txtCoFire.Text = ffttdData.NumberOfHoursExcludedCofiring
            mblnEdited = True
            RaiseEvent DataEdited(sender, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same 0 to 2208 range as the other hour fields.
    ''' </summary>
    Private Sub txtCoFire_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtCoFire.Validating
        Dim decHoursCoFire As Decimal = Decimal.MinValue
        If txtCoFire.Text <> "" Then
            If Not Decimal.TryParse(txtCoFire.Text, decHoursCoFire) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtCoFire.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            ElseIf (decHoursCoFire < 0) OrElse (decHoursCoFire > 2208D) Then
                MsgBox(String.Format("{0} is not between 0 and 2208.", txtCoFire.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter on the ramping box validates before saving.
    ''' </summary>
    Private Sub txtRamping_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRamping.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            Dim ce As New System.ComponentModel.CancelEventArgs
            txtRamping_Validating(sender, ce)
            If Not (ce.Cancel) Then
                txtRamping_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the ramping exclusion hours. Unparseable text that slipped past validation
    ''' still clears the value instead of keeping it.
    ''' </summary>
    Private Sub txtRamping_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRamping.Validated
        If mtsdTestData Is Nothing Then Exit Sub 'Don't save values if no data

        Dim ffttdData As FuelFlowToLoadTestData = Nothing
        If mtsdTestData.Items.Count > 0 Then
            ffttdData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadTestData)
        End If
        If ffttdData Is Nothing Then Exit Sub 'Couldn't get the record, so don't try to save the value

        Dim decHoursRamping As Decimal
        Dim ndecValue As Nullable(Of Decimal) = Nothing
        Dim blnSave As Boolean = False
        If Decimal.TryParse(txtRamping.Text, decHoursRamping) Then
            blnSave = ((Not (ffttdData.NumberOfHoursExcludedRamping_.HasValue)) OrElse (ffttdData.NumberOfHoursExcludedRamping_.Value <> decHoursRamping))
            ndecValue = decHoursRamping
        Else
            'Value not parsed
            blnSave = ffttdData.NumberOfHoursExcludedRamping_.HasValue
            ndecValue = Nothing
        End If

        If blnSave Then
            ffttdData.NumberOfHoursExcludedRamping_ = ndecValue
            txtRamping.Text = ffttdData.NumberOfHoursExcludedRamping
            mblnEdited = True
            RaiseEvent DataEdited(sender, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Same range check as the other hour fields, so out-of-range text keeps focus here until
    ''' corrected.
    ''' </summary>
    Private Sub txtRamping_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRamping.Validating
        Dim decHoursRamping As Decimal = Decimal.MinValue
        If txtRamping.Text <> "" Then
            If Not Decimal.TryParse(txtRamping.Text, decHoursRamping) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtRamping.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            ElseIf (decHoursRamping < 0) OrElse (decHoursRamping > 2208D) Then
                MsgBox(String.Format("{0} is not between 0 and 2208.", txtRamping.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter on the low-load box validates before saving.
    ''' </summary>
    Private Sub txtLowLoad_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLowLoad.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            Dim ce As New System.ComponentModel.CancelEventArgs
            txtLowLoad_Validating(sender, ce)
            If Not (ce.Cancel) Then
                txtLowLoad_Validated(sender, New System.EventArgs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the low-range exclusion hours under the same compare-then-save rule as the other hour
    ''' fields.
    ''' </summary>
    Private Sub txtLowLoad_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLowLoad.Validated
        If mtsdTestData Is Nothing Then Exit Sub 'Don't save values if no data

        Dim ffttdData As FuelFlowToLoadTestData = Nothing
        If mtsdTestData.Items.Count > 0 Then
            ffttdData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadTestData)
        End If
        If ffttdData Is Nothing Then Exit Sub 'Couldn't get the record, so don't try to save the value

        Dim decHoursLowLoad As Decimal
        Dim ndecValue As Nullable(Of Decimal) = Nothing
        Dim blnSave As Boolean = False
        If Decimal.TryParse(txtLowLoad.Text, decHoursLowLoad) Then
            blnSave = ((Not (ffttdData.NumberOfHoursExcludedLowRange_.HasValue)) OrElse (ffttdData.NumberOfHoursExcludedLowRange_.Value <> decHoursLowLoad))
            ndecValue = decHoursLowLoad
        Else
            'Value not parsed
            blnSave = ffttdData.NumberOfHoursExcludedLowRange_.HasValue
            ndecValue = Nothing
        End If

        If blnSave Then
            ffttdData.NumberOfHoursExcludedLowRange_ = ndecValue
            txtLowLoad.Text = ffttdData.NumberOfHoursExcludedLowRange
            mblnEdited = True
            RaiseEvent DataEdited(sender, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Last of the four identical hour checks. Any change to the range must be made in each of
    ''' them.
    ''' </summary>
    Private Sub txtLowLoad_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLowLoad.Validating
        Dim decHoursLowLoad As Decimal = Decimal.MinValue
        If txtLowLoad.Text <> "" Then
            If Not Decimal.TryParse(txtLowLoad.Text, decHoursLowLoad) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtLowLoad.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            ElseIf (decHoursLowLoad < 0) OrElse (decHoursLowLoad > 2208D) Then
                MsgBox(String.Format("{0} is not between 0 and 2208.", txtLowLoad.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised after any stored change, and only after mblnEdited has been set, so a listener that
    ''' reads HasBeenEdited inside its handler sees True.
    ''' </summary>
    Public Event DataEdited(ByVal sender As Object, ByVal e As System.EventArgs) Implements Editors.QA.IQATestDataView.DataEdited

#End Region

End Class

End Namespace
