' Routes edits made in the linearity check control into the shared test summary object
' mtsdTestData, and picks the error limits to show from the monitored component's type. Each
' numeric or time text box follows the same three steps. KeyUp on Enter runs the Validating and
' Validated logic by hand. Validating rejects text that does not parse, showing a message box and
' cancelling. Validated writes the value only when it differs from what is stored. Injection edits
' find or create the gas level summary, pad it to three injections, store the value, then
' recalculate, redisplay, set mblnEdited and raise DataEdited, in that order. Simple fields use
' the same compare-then-raise pattern.
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class LinearityCheck
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

#Region "Consruction and Destruction"

    ''' <summary>
    ''' Finds the component under test through two lookups: the unit stack pipe by USPID in the
    ''' monitoring plan, then the component by ComponentID within that pipe. It caches the result in
    ''' mmcsComponent and shows error limits for its type. Both mtsdTestData and mmpMonPlan must be
    ''' set, or the component becomes Nothing.
    ''' </summary>
    Private Sub SetComponentData()
        If Me.mtsdTestData IsNot Nothing AndAlso Not Me.mmpMonPlan Is Nothing Then
            Dim lusp As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe
            lusp = Me.mmpMonPlan.FindUnitStackPipe_(Me.mtsdTestData.USPID)
            If Not lusp Is Nothing Then
                ' A missing component inside a found pipe also leaves mmcsComponent Nothing, which
                ' the Select below treats like no data.
                Me.mmcsComponent = lusp.FindComponent_(Me.mtsdTestData.ComponentID)
            Else
                Me.mmcsComponent = Nothing
            End If

        Else
            Me.mmcsComponent = Nothing
        End If

        If Me.mmcsComponent IsNot Nothing Then
            ' SO2 and NOX components get the pair (0.5D, 5), and every other type gets (5, 5). No
            ' component at all passes Nothing for both limits.
            Select Case Me.mmcsComponent.ComponentTypeCode
                Case XmlMonPlan.ComponentTypeCodeType.SO2, XmlMonPlan.ComponentTypeCodeType.NOX
                    Me.DisplayErrorLimits(0.5D, 5)
                Case Else
                    Me.DisplayErrorLimits(5, 5)
            End Select
        Else
            Me.DisplayErrorLimits(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Deep-copies a test summary, including its linearity summaries and their injections, so that
    ''' the destination shares no child objects with the source. Both parameters are ByRef, so the
    ''' caller's destination variable is replaced when a new object is created or set to Nothing.
    ''' </summary>
    Private Sub CopyTestData(ByRef source As XmlQACert.TestSummaryData, ByRef destination As XmlQACert.TestSummaryData)
        ' There are three cases. If the source exists and there is no destination, a new
        ' destination is made. If there is no source, the destination is nulled and the method
        ' stops. If both exist, the existing destination is overwritten in place.
        If source IsNot Nothing And destination Is Nothing Then
            destination = New XmlQACert.TestSummaryData
        ElseIf source Is Nothing Then
            destination = Nothing
            Exit Sub
        End If

        With source

            destination.BeginDate = .BeginDate
            destination.BeginHour = .BeginHour
            destination.BeginMinute = .BeginMinute
            destination.ComponentID = .ComponentID
            destination.EndDate = .EndDate
            destination.EndHour = .EndHour
            destination.EndMinute = .EndMinute
            destination.GracePeriodIndicator = .GracePeriodIndicator
            destination.USPID = .USPID
            destination.MonitoringSystemID = .MonitoringSystemID
            destination.Quarter = .Quarter
            destination.SpanScaleCode = .SpanScaleCode
            destination.TestComment = .TestComment
            destination.TestDescription = .TestDescription
            destination.TestNumber = .TestNumber
            destination.TestReasonCode = .TestReasonCode
            destination.TestResultCode = .TestResultCode
            destination.TestTypeCode = .TestTypeCode
            destination.Year = .Year

            ' Clearing first means an existing destination keeps none of its old items. Only
            ' LinearitySummaryData items are carried over, and items of any other type in the
            ' source are dropped.
            destination.Items.Clear()
            Dim lobj As Object
            Dim llssd_src As LinearitySummaryData
            Dim llssd_dest As LinearitySummaryData
            For Each lobj In .Items
                llssd_src = TryCast(lobj, LinearitySummaryData)
                If llssd_src IsNot Nothing Then
                    llssd_dest = New XmlQACert.LinearitySummaryData
                    llssd_dest.APSIndicator = llssd_src.APSIndicator
                    llssd_dest.GasLevelCode = llssd_src.GasLevelCode
                    llssd_dest.MeanMeasuredValue = llssd_src.MeanMeasuredValue
                    llssd_dest.MeanReferenceValue = llssd_src.MeanReferenceValue
                    llssd_dest.PercentError = llssd_src.PercentError

                    ' Each injection is copied field by field into a new object, so later edits to
                    ' the copy's injections leave the source unchanged.
                    llssd_dest.LinearityInjectionData.Clear()
                    For Each ltli As LinearityInjectionData In llssd_src.LinearityInjectionData
                        Dim ltli_dest As New XmlQACert.LinearityInjectionData
                        ltli_dest.InjectionDate = ltli.InjectionDate
                        ltli_dest.InjectionHour = ltli.InjectionHour
                        ltli_dest.InjectionMinute = ltli.InjectionMinute
                        ltli_dest.MeasuredValue = ltli.MeasuredValue
                        ltli_dest.ReferenceValue = ltli.ReferenceValue
                        llssd_dest.LinearityInjectionData.Add(ltli_dest)
                    Next
                    destination.Items.Add(llssd_dest)
                End If
            Next
        End With
    End Sub

#End Region

#Region "Textbox Events"

    ''' <summary>
    ''' Lets Enter commit a numeric box immediately, without waiting for focus to leave. A fresh
    ''' CancelEventArgs records whether validation rejected the text, and the Validated step runs
    ''' only when it did not. Other keys do nothing.
    ''' </summary>
    Private Sub DecimalTextBoxKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim lcea As New System.ComponentModel.CancelEventArgs
        If TypeOf sender Is TextBox AndAlso e.KeyCode = Keys.Enter Then
            Call DecimalTextBoxValidating(sender, lcea)
            If lcea.Cancel = False Then
                Dim leea As New System.EventArgs
                Call DecimalTextBoxValidated(sender, leea)
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Accepts empty text or anything Decimal.TryParse accepts under the current culture. Setting
    ''' e.Cancel keeps focus in the box in the normal WinForms validation flow and, on the KeyUp
    ''' path, skips the Validated step.
    ''' </summary>
    Private Sub DecimalTextBoxValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim tb As TextBox
        Dim ldec As Decimal
        tb = TryCast(sender, TextBox)
        If tb Is Nothing Then
            'shouldn't happen
        Else
            If tb.Text = "" Then
                'do nothing
            ElseIf Decimal.TryParse(tb.Text, ldec) = True Then
                'ok 
            Else
                MsgBox(String.Format("{0} is not a valid numeric entry.", tb.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the value of one injection text box into mtsdTestData. The sender decides three
    ''' things: the gas level, the injection index (0 to 2), and whether the value is the reference
    ''' or the measured value. The handler expects sender to be one of the eighteen listed boxes,
    ''' since otherwise lintlevelindex stays -1. Nothing happens when no test data is loaded.
    ''' </summary>
    Private Sub DecimalTextBoxValidated(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.mtsdTestData IsNot Nothing Then

            ' Decimal.MinValue is only an initial value; TryParse overwrites ldecValue before it
            ' is used.
            Dim ldecValue As Decimal = Decimal.MinValue
            Dim lblnModified As Boolean = False
            Dim lgascode As XmlQACert.GasLevelCodeType = XmlQACert.GasLevelCodeType.LOW
            Dim lintlevelindex As Integer = -1
            Dim lblnIsReference As Boolean = False
            Dim ltxt As TextBox = Nothing

            Dim llssd_summary As LinearitySummaryData = Nothing
            Dim lli_level As LinearityInjectionData = Nothing
            ltxt = TryCast(sender, TextBox)
            If ltxt Is Nothing Then
                'shouldn't happen
                Exit Sub
            End If
            ' Low boxes map to GasLevelCodeType.LOW, and suffixes 1 to 3 become injection indexes
            ' 0 to 2. So txtMidMeasured3 writes the MeasuredValue_ of the third Mid injection.
            If sender Is Me.txtLowReference1 Then
                lgascode = GasLevelCodeType.LOW
                lintlevelindex = 0
                lblnIsReference = True
            ElseIf sender Is Me.txtLowReference2 Then
                lgascode = GasLevelCodeType.LOW
                lintlevelindex = 1
                lblnIsReference = True
            ElseIf sender Is Me.txtLowReference3 Then
                lgascode = GasLevelCodeType.LOW
                lintlevelindex = 2
                lblnIsReference = True

            ElseIf sender Is Me.txtMidReference1 Then
                lgascode = GasLevelCodeType.Mid
                lintlevelindex = 0
                lblnIsReference = True
            ElseIf sender Is Me.txtMidReference2 Then
                lgascode = GasLevelCodeType.Mid
                lintlevelindex = 1
                lblnIsReference = True
            ElseIf sender Is Me.txtMidReference3 Then
                lgascode = GasLevelCodeType.Mid
                lintlevelindex = 2
                lblnIsReference = True

            ElseIf sender Is Me.txtHighReference1 Then
                lgascode = GasLevelCodeType.High
                lintlevelindex = 0
                lblnIsReference = True
            ElseIf sender Is Me.txtHighReference2 Then
                lgascode = GasLevelCodeType.High
                lintlevelindex = 1
                lblnIsReference = True
            ElseIf sender Is Me.txtHighReference3 Then
                lgascode = GasLevelCodeType.High
                lintlevelindex = 2
                lblnIsReference = True

                'MEASURED
            ElseIf sender Is Me.txtLowMeasured1 Then
                lgascode = GasLevelCodeType.LOW
                lintlevelindex = 0
                lblnIsReference = False
            ElseIf sender Is Me.txtLowMeasured2 Then
                lgascode = GasLevelCodeType.LOW
                lintlevelindex = 1
                lblnIsReference = False
            ElseIf sender Is Me.txtLowMeasured3 Then
                lgascode = GasLevelCodeType.LOW
                lintlevelindex = 2
                lblnIsReference = False

            ElseIf sender Is Me.txtMidMeasured1 Then
                lgascode = GasLevelCodeType.Mid
                lintlevelindex = 0
                lblnIsReference = False
            ElseIf sender Is Me.txtMidMeasured2 Then
                lgascode = GasLevelCodeType.Mid
                lintlevelindex = 1
                lblnIsReference = False
            ElseIf sender Is Me.txtMidMeasured3 Then
                lgascode = GasLevelCodeType.Mid
                lintlevelindex = 2
                lblnIsReference = False

            ElseIf sender Is Me.txtHighMeasured1 Then
                lgascode = GasLevelCodeType.High
                lintlevelindex = 0
                lblnIsReference = False
            ElseIf sender Is Me.txtHighMeasured2 Then
                lgascode = GasLevelCodeType.High
                lintlevelindex = 1
                lblnIsReference = False
            ElseIf sender Is Me.txtHighMeasured3 Then
                lgascode = GasLevelCodeType.High
                lintlevelindex = 2
                lblnIsReference = False

            End If
            

            'Determine the summary data for the current level
            llssd_summary = Me.mtsdTestData.GetLinearityGasSummary_(lgascode)
            ' A gas level with no summary yet gets a fresh one with NoValue and Nothing
            ' placeholders, added to Items. This counts as a modification, so the summary is
            ' recalculated and redisplayed even if the typed value turns out to be empty.
            If llssd_summary Is Nothing Then
                llssd_summary = New LinearitySummaryData
                llssd_summary.GasLevelCode = lgascode
                llssd_summary.APSIndicator = XmlQACert.IndicatorType.NoValue
                llssd_summary.MeanMeasuredValue_ = Nothing
                llssd_summary.MeanReferenceValue_ = Nothing
                llssd_summary.PercentError_ = Nothing

                Me.mtsdTestData.Items.Add(llssd_summary)
                lblnModified = True
            End If

            '-----CONDITIONING-----
            'Make sure the summary data has enough injection data items, because
            'sometimes CEMDS screws up the xml.  Sigh.
            While llssd_summary.LinearityInjectionData.Count < 3

                'since the summary CYL and summary mean values don't match ,
                'we need to create n extra CYL data item to conform not to break
                'the rest of the program.
                lli_level = New LinearityInjectionData
                ' Pads the injection list with empty entries until it holds three, so that indexes
                ' 0 to 2 are always valid. For example, a summary loaded with one injection gets
                ' two blank ones appended, giving a count of 3, and editing txtLowMeasured3 then
                ' writes to the third one.
                With lli_level
                    .InjectionDateTime_ = Nothing
                    .MeasuredValue_ = Nothing
                    .ReferenceValue_ = Nothing
                End With
                llssd_summary.LinearityInjectionData.Add(lli_level)
                lblnModified = True
            End While

            'Determine which level object to update
            lli_level = llssd_summary.LinearityInjectionData(lintlevelindex)

            'Figure out what value to save, if not empty
            If Decimal.TryParse(ltxt.Text, ldecValue) Then
                If lblnIsReference Then
                    ' The Nothing test comes first because comparing a Nothing nullable with <>
                    ' yields Nothing rather than True. OrElse ensures an unset value is always
                    ' assigned. An equal value leaves lblnModified False, so retyping the same
                    ' number raises no event.
                    If lli_level.ReferenceValue_ Is Nothing OrElse lli_level.ReferenceValue_ <> ldecValue Then
                        lli_level.ReferenceValue_ = ldecValue
                        lblnModified = True
                    End If
                Else
                    If lli_level.MeasuredValue_ Is Nothing OrElse lli_level.MeasuredValue_ <> ldecValue Then
                        lli_level.MeasuredValue_ = ldecValue
                        lblnModified = True
                    End If
                End If

                'If the textbox is empty, clear the value
            Else
                ' Any text that fails to parse clears the stored value. Validating normally lets
                ' only empty text through, so in practice this is how a box is blanked out.
                If lblnIsReference Then
                    If lli_level.ReferenceValue_ IsNot Nothing Then
                        lli_level.ReferenceValue_ = Nothing
                        lblnModified = True
                    End If
                Else
                    If lli_level.MeasuredValue_ IsNot Nothing Then
                        lli_level.MeasuredValue_ = Nothing
                        lblnModified = True
                    End If
                End If
            End If

            'After updating value, calculate percent error summary
            If lblnModified Then
                ' The order matters: the summary means and percent error are recomputed from the
                ' injections before the display and error values are refreshed, and only then are
                ' listeners told through DataEdited.
                Me.RecalculateLinearitySummary()
                Me.DisplayTestData()
                Me.DisplayErrorValues()

                Me.mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The time version of the Enter shortcut. It behaves exactly like DecimalTextBoxKeyUp but
    ''' calls the time validation pair.
    ''' </summary>
    Private Sub TimeTextBoxKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim lcea As New System.ComponentModel.CancelEventArgs
        If TypeOf sender Is TextBox AndAlso e.KeyCode = Keys.Enter Then
            Call TimeTextBoxValidating(sender, lcea)
            If lcea.Cancel = False Then
                Dim leea As New System.EventArgs
                Call TimeTextBoxValidated(sender, leea)
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Accepts empty text or anything Date.TryParse accepts under the current culture. Otherwise it
    ''' shows a message and cancels, which keeps focus in the box.
    ''' </summary>
    Private Sub TimeTextBoxValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim tb As TextBox
        Dim ldate As Date
        tb = TryCast(sender, TextBox)
        If tb Is Nothing Then
            'shouldn't happen
        Else
            If tb.Text = "" Then
                'do nothing
            ElseIf Date.TryParse(tb.Text, ldate) = True Then
                'ok 
            Else
                MsgBox(String.Format("{0} is not a valid time entry.", tb.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores an injection date and time for one of nine time boxes, using the same find-or-create
    ''' summary, padding to three, compare and notify steps as the numeric handler. Only
    ''' InjectionDateTime_ is touched, and the reference and measured values stay as they were.
    ''' </summary>
    Private Sub TimeTextBoxValidated(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.mtsdTestData IsNot Nothing Then

            Dim ldate As Date = Nothing
            Dim lblnModified As Boolean = False
            Dim lgascode As XmlQACert.GasLevelCodeType = XmlQACert.GasLevelCodeType.LOW
            Dim lintlevelindex As Integer = -1
            Dim ltxt As TextBox = Nothing

            Dim llssd_summary As LinearitySummaryData = Nothing
            Dim lli_level As LinearityInjectionData = Nothing
            ltxt = TryCast(sender, TextBox)
            If ltxt Is Nothing Then
                'shouldn't happen
                Exit Sub
            End If
            ' The time boxes map like the numeric ones: Low, Mid and High pick the gas level, and
            ' the suffixes 1 to 3 become injection indexes 0 to 2.
            If sender Is Me.txtLowTime1 Then
                lgascode = GasLevelCodeType.LOW
                lintlevelindex = 0
            ElseIf sender Is Me.txtLowTime2 Then
                lgascode = GasLevelCodeType.LOW
                lintlevelindex = 1
            ElseIf sender Is Me.txtLowTime3 Then
                lgascode = GasLevelCodeType.LOW
                lintlevelindex = 2

            ElseIf sender Is Me.txtMidTime1 Then
                lgascode = GasLevelCodeType.Mid
                lintlevelindex = 0
            ElseIf sender Is Me.txtMidTime2 Then
                lgascode = GasLevelCodeType.Mid
                lintlevelindex = 1
            ElseIf sender Is Me.txtMidTime3 Then
                lgascode = GasLevelCodeType.Mid
                lintlevelindex = 2

            ElseIf sender Is Me.txtHighTime1 Then
                lgascode = GasLevelCodeType.High
                lintlevelindex = 0
            ElseIf sender Is Me.txtHighTime2 Then
                lgascode = GasLevelCodeType.High
                lintlevelindex = 1
            ElseIf sender Is Me.txtHighTime3 Then
                lgascode = GasLevelCodeType.High
                lintlevelindex = 2

            End If


            'Determine the summary data for the current level
            llssd_summary = Me.mtsdTestData.GetLinearityGasSummary_(lgascode)

            ' As in the numeric handler, creating a missing level summary marks the data modified
            ' even when the time text turns out to be empty.
            If llssd_summary Is Nothing Then
                llssd_summary = New LinearitySummaryData
                llssd_summary.GasLevelCode = lgascode
                llssd_summary.APSIndicator = XmlQACert.IndicatorType.NoValue
                llssd_summary.MeanMeasuredValue_ = Nothing
                llssd_summary.MeanReferenceValue_ = Nothing
                llssd_summary.PercentError_ = Nothing

                Me.mtsdTestData.Items.Add(llssd_summary)
                lblnModified = True
            End If

            '-----CONDITIONING-----
            'Make sure the summary data has enough injection data items, because
            'sometimes CEMDS screws up the xml.  Sigh.
            While llssd_summary.LinearityInjectionData.Count < 3

                'since the summary CYL and summary mean values don't match ,
                'we need to create n extra CYL data item to conform not to break
                'the rest of the program.
                lli_level = New LinearityInjectionData
                ' Blank injections start with no time or values, so the summary recalculation sees
                ' them as unset.
                lli_level.InjectionDateTime_ = Nothing
                lli_level.MeasuredValue_ = Nothing
                lli_level.ReferenceValue_ = Nothing
                llssd_summary.LinearityInjectionData.Add(lli_level)
                lblnModified = True
            End While

            'Determine which level object to update
            lli_level = llssd_summary.LinearityInjectionData(lintlevelindex)

            'Figure out what value to save, if not empty
            If Date.TryParse(ltxt.Text, ldate) Then
                ' The nullable is tested for Nothing before the <> comparison, which would
                ' otherwise yield Nothing; an unchanged time raises no event.
                If lli_level.InjectionDateTime_ Is Nothing OrElse lli_level.InjectionDateTime_ <> ldate Then
                    lli_level.InjectionDateTime_ = ldate
                    lblnModified = True
                End If

                'If the textbox is empty, clear the value
            Else
                ' Text that is empty or unparseable removes the stored time.
                If lli_level.InjectionDateTime_ IsNot Nothing Then
                    lli_level.InjectionDateTime_ = Nothing
                    lblnModified = True
                End If
            End If


            'After updating value, calculate percent error summary
            If lblnModified Then
                ' The same recalculate, redisplay, flag and notify sequence as for numeric edits,
                ' run only when something actually changed.
                Me.RecalculateLinearitySummary()
                Me.DisplayTestData()
                Me.DisplayErrorValues()

                Me.mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs)
            End If

        End If
    End Sub

#End Region

#Region "VALUE IGNORES"


    ''' <summary>
    ''' Pressing Enter commits the test number at once. There is no validating step for this field,
    ''' so any text is accepted.
    ''' </summary>
    Private Sub txtTestNumber_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTestNumber.KeyUp
        If e.KeyCode = Keys.Enter Then
            Call txtTestNumber_Validated(sender, New EventArgs)
            Exit Sub
        End If
    End Sub


    Private Sub txtTestNumber_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTestNumber.Validated
        If Me.mtsdTestData IsNot Nothing Then
            ' VB string comparison treats Nothing as empty, so a Nothing TestNumber next to an
            ' empty box counts as unchanged and raises no event.
            If Me.mtsdTestData.TestNumber <> Me.txtTestNumber.Text Then
                Me.mtsdTestData.TestNumber = Me.txtTestNumber.Text
                mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pressing Enter commits the comment at once. Because KeyUp fires after the key is processed,
    ''' a multiline box may already hold the new line break when the comment is saved.
    ''' </summary>
    Private Sub txtComment_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtComment.KeyUp
        If e.KeyCode = Keys.Enter Then
            Call txtComment_Validated(sender, New EventArgs)
            Exit Sub
        End If
    End Sub

    Private Sub txtComment_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComment.Validated
        If Me.mtsdTestData IsNot Nothing Then
            ' The comment is stored only when the text differs; mblnEdited and DataEdited are then
            ' set and raised together, as for every other field.
            If Me.mtsdTestData.TestComment <> Me.txtComment.Text Then
                Me.mtsdTestData.TestComment = Me.txtComment.Text
                mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty entry, or text that exactly matches a TestReasonCodeType member name, passes.
    ''' Enum.IsDefined with a string is case-sensitive, so for example a lowercase spelling of a
    ''' valid name is rejected and focus stays in the combo.
    ''' </summary>
    Private Sub cboTestReason_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cboTestReason.Validating
        If Me.cboTestReason.Text = "" Then
            'OK, nothing to worry about
        ElseIf System.Enum.IsDefined(GetType(TestReasonCodeType), Me.cboTestReason.Text) Then
            'Match.  good to update...
            'select the type
        Else
            MsgBox(String.Format("{0} is not a valid test reason.", Me.cboTestReason.Text), _
                MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Converts the combo text to a TestReasonCodeType and stores it only when it differs from the
    ''' current code. Empty text and unmatched text both resolve to NoValue, so clearing the combo
    ''' resets a stored reason.
    ''' </summary>
    Private Sub cboTestReason_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTestReason.Validated
        If Me.mtsdTestData IsNot Nothing Then
            Dim lblnmodified As Boolean = False
            Dim ltr As TestReasonCodeType = TestReasonCodeType.NoValue
            If Me.cboTestReason.Text = "" Then
                ' ok, move on, ltr is already nothingness..
                lblnmodified = (Me.mtsdTestData.TestReasonCode <> ltr)
            ElseIf System.Enum.IsDefined(GetType(TestReasonCodeType), Me.cboTestReason.Text) Then
                'match found, better convert...
                ltr = CInt(System.Enum.Parse(GetType(TestReasonCodeType), Me.cboTestReason.Text))
                ' Enum.Parse returns a boxed enum. CInt turns it into its integer value, which is
                ' then assigned back to the enum variable ltr.
                lblnmodified = (Me.mtsdTestData.TestReasonCode <> ltr)
            Else
                'no match found.  Just set it to no value
                ltr = TestReasonCodeType.NoValue
                ' This branch compares NoValue against the stored code, so an unmatched text that
                ' reaches here resets a stored reason to NoValue and raises DataEdited.
                lblnmodified = (Me.mtsdTestData.TestReasonCode <> ltr)
            End If

            If lblnmodified Then
                Me.mtsdTestData.TestReasonCode = ltr
                mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs)
            End If
        End If
    End Sub

    Private Sub cboTestReason_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTestReason.SelectedIndexChanged
        ' Choosing from the list commits the reason immediately, without waiting for the combo to
        ' lose focus and validate.
        Call cboTestReason_Validated(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Checks edits to cylinder grid cells before they are accepted, using the cell's FieldName to
    ''' pick the rule. Setting e.Cancel rejects the new value and keeps the old one. A Nothing value
    ''' passes the vendor, ID and expiration checks, but not the gas level check.
    ''' </summary>
    Private Sub DataCell_ValueChanging(ByVal sender As Object, ByVal e As Xceed.Grid.ValueChangingEventArgs)
        Dim ldc As Xceed.Grid.DataCell
        ldc = TryCast(sender, Xceed.Grid.DataCell)
        If ldc IsNot Nothing Then
            Select Case ldc.FieldName
                Case MCONST_CYLCOL_VENDOR
                    ' For example, a nine-character vendor ID is rejected, while one of eight
                    ' characters is accepted.
                    If e.NewValue IsNot Nothing AndAlso e.NewValue.ToString.Length > 8 Then
                        MsgBox("Vendor IDs cannot exceed 8 characters.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                        e.Cancel = True
                        Exit Sub
                    End If
                Case MCONST_CYLCOL_ID
                    If e.NewValue IsNot Nothing AndAlso e.NewValue.ToString.Length > 25 Then
                        MsgBox("Cylinder IDs cannot exceed 25 characters.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                        e.Cancel = True
                        Exit Sub
                    End If
                Case MCONST_CYLCOL_EXP
                    ' IsDate uses the VB conversion rules, so any value it can read as a date or
                    ' time passes.
                    If e.NewValue IsNot Nothing AndAlso Not IsDate(e.NewValue) Then
                        MsgBox("Invalid time entry.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                        e.Cancel = True
                        Exit Sub
                    End If
                Case MCONST_CYLCOL_GASCODE
                Case MCONST_CYLCOL_GASLVL
                    ' The gas level must be present and must be a defined GasLevelCodeType. With a
                    ' string it must exactly match a member name, and with a number it must equal
                    ' a member value.
                    If e.NewValue Is Nothing OrElse Not System.Enum.IsDefined(GetType(GasLevelCodeType), e.NewValue) Then
                        MsgBox("Invalid gas level entry.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                        e.Cancel = True
                        Exit Sub
                    End If

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Maps the check box to Yes when checked and No when unchecked, but compares against Yes only.
    ''' For example, a stored NoValue with the box unchecked counts as unchanged and stays NoValue,
    ''' while a stored Yes with the box unchecked becomes No.
    ''' </summary>
    Private Sub chkGracePeriod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkGracePeriod.Validated
        If Me.mtsdTestData IsNot Nothing Then
            Dim lblnModified As Boolean = False
            Dim litype As XmlQACert.IndicatorType = IndicatorType.NoValue
            If Me.chkGracePeriod.Checked Then
                lblnModified = (Me.mtsdTestData.GracePeriodIndicator <> XmlQACert.IndicatorType.Yes)
                litype = IndicatorType.Yes
            Else
                ' An unchecked box counts as a change only when the stored value is Yes, so No and
                ' NoValue are treated as the same state here.
                lblnModified = (Me.mtsdTestData.GracePeriodIndicator = XmlQACert.IndicatorType.Yes)
                litype = IndicatorType.No
            End If

            If lblnModified Then
                Me.mtsdTestData.GracePeriodIndicator = litype
                mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs)
            End If
        End If
    End Sub

    Private Sub chkGracePeriod_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkGracePeriod.Click
        ' Clicking commits the grace period at once instead of waiting for validation. The Click
        ' event fires after Checked has toggled, so the handler reads the new state.
        Call Me.chkGracePeriod_Validated(Me, New EventArgs)
    End Sub

#End Region

#Region "IQATestDataView Implementation"

#End Region

End Class
End Namespace
