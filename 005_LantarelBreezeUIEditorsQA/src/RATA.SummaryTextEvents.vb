' Validates and commits edits made in the RATA test editor: the qualification claim, the stack
' diameter and area, the test number, the comment, and the begin and end history dates. Each
' Validating handler rejects unparseable or out-of-range text with a message and sets e.Cancel,
' which keeps focus in the box. Each Validated handler finds the record being edited from the Tag
' of the checked button in tsNodeNavigation. If the value changed, it writes the value to that
' record or to mtsdTestData, sets mblnEdited and raises DataEdited. Pressing Enter in a box
' replays the same Validating-then-Validated sequence, and a stack area change also triggers a
' chain of DataPrep_RATA recalculations.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView


#Region " Members "


#End Region


#Region " Data Handlers "

    ''' <summary>
    ''' Rejects claim text that is not a TestClaimCodeType member name; the check is case-sensitive,
    ''' so "slc" fails where "SLC" passes. Cancelling keeps focus in the combo until a valid name is
    ''' entered.
    ''' </summary>
    Private Sub cmbClaim_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles cmbClaim.Validating

        Try
            ' The check only applies while the qualification panel is shown and a test is loaded;
            ' otherwise any text is accepted.
            If Not pnlTestQualificationData.Visible Then Return
            If mtsdTestData Is Nothing Then Return  'Bail if we don't have our active data selected

            If Not System.Enum.IsDefined(GetType(TestClaimCodeType), cmbClaim.Text) Then
                MsgBox(String.Format("{0} is not a valid qualification claim.", cmbClaim.Text), MsgBoxStyle.OkOnly,
                       My.Application.Info.ProductName)
                e.Cancel = True

            End If
        Catch Exp As System.Exception
            ' Exceptions here are reported, not rethrown, so e.Cancel stays as it was when the
            ' failure happened.
            MsgBox("Error in validating load exception claim:  " & Exp.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0167", Exp.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Commits a changed claim code to the selected TestQualificationData and enables or disables
    ''' the SLC-only fields to match. It does nothing when the code equals the stored one, so a
    ''' repeat call from SelectedIndexChanged or a second validation raises no extra DataEdited.
    ''' </summary>
    Private Sub cmbClaim_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cmbClaim.Validated

        ' Uses the same visibility and loaded-data guard as the Validating handler, because
        ' SelectedIndexChanged also calls this method without any prior validation.
        If pnlTestQualificationData.Visible AndAlso Not mtsdTestData Is Nothing Then
            Dim tqd As TestQualificationData = Nothing
            Dim tccNew As TestClaimCodeType

            Try
                'Determine which test qualification data instance we're editing
                For Each tsi As Object In tsNodeNavigation.Items
                    ' Items other than ToolStripButtons, such as separators, are skipped. If more
                    ' than one button were checked, the last one wins, and a checked button whose
                    ' Tag is not a TestQualificationData leaves tqd as Nothing.
                    Dim ti As ToolStripButton = TryCast(tsi, ToolStripButton)
                    If Not ti Is Nothing AndAlso ti.Checked Then
                        tqd = TryCast(ti.Tag, TestQualificationData)
                    End If
                Next
                If tqd Is Nothing Then
                    ' An unresolved selection is only logged, with no message box, and the edit is
                    ' dropped.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0084", String.Format("Unable to determine Test Qualification element for claim edit, TestNumber '{0}'.", mtsdTestData.TestNumber))
                    Return
                End If

                ' Enum.Parse throws for text that is not a member name, which can happen when this
                ' runs from SelectedIndexChanged. The catch below then reports it instead of
                ' committing.
                tccNew = CType([Enum].Parse(GetType(TestClaimCodeType), cmbClaim.Text), TestClaimCodeType)

                'If the claim code selection has been edited then update the display
                If tqd.TestClaimCode <> tccNew Then
                    tqd.TestClaimCode = tccNew
                    ' The error provider shows the InfoProviderText for the new code beside the
                    ' combo, and it is updated only when the code actually changes.
                    errErrorProvider.SetError(cmbClaim, InfoProviderText(tccNew))
                    ' Every code other than SLC clears the history dates and the three load
                    ' percentages in both the text boxes and the record, so switching away from
                    ' SLC discards those values. Switching back does not restore them.
                    If tccNew <> TestClaimCodeType.SLC Then
                        'Disable the fields that aren't used in this test qualification type
                        txtBeginHistoryDate.ReadOnly = True
                        ' Each box is cleared as well as its record field; a later Validated on
                        ' the box then parses empty text and finds nothing new to commit.
                        txtBeginHistoryDate.Text = ""
                        tqd.BeginDate = ""
                        txtEndHistoryDate.ReadOnly = True
                        txtEndHistoryDate.Text = ""
                        tqd.EndDate = ""
                        txtHighPercent.ReadOnly = True
                        txtHighPercent.Text = ""
                        tqd.HighLoadPercentage = ""
                        txtMidPercent.ReadOnly = True
                        txtMidPercent.Text = ""
                        tqd.MidLoadPercentage = ""
                        txtLowPercent.ReadOnly = True
                        txtLowPercent.Text = ""
                        tqd.LowLoadPercentage = ""
                    Else
                        'Editing range is determined by the read-only state of the displayed data, which is set externally
                        txtBeginHistoryDate.ReadOnly = mblnReadOnly
                        txtEndHistoryDate.ReadOnly = mblnReadOnly
                        txtHighPercent.ReadOnly = mblnReadOnly
                        txtMidPercent.ReadOnly = mblnReadOnly
                        txtLowPercent.ReadOnly = mblnReadOnly
                    End If

                    ' mblnEdited and DataEdited are the common signal, used by every handler in
                    ' this file, that the loaded test data has unsaved changes.
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)
                End If

            Catch Exp As System.Exception
                MsgBox("Error in validating load exception claim:  " & Exp.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0168", Exp.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Selecting from the list commits at once instead of waiting for the combo to lose focus.
    ''' </summary>
    Private Sub cmbClaim_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cmbClaim.SelectedIndexChanged

        cmbClaim_Validated(Me, New System.EventArgs)

    End Sub

    ''' <summary>
    ''' Accepts empty text, which means no value. Otherwise the text must parse as a Decimal in the
    ''' current culture and lie within -999.99 to 999.99 inclusive: 999.99 passes, while 1000 or
    ''' -1000.5 cancels.
    ''' </summary>
    Private Sub txtLoadStackDiam_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles txtLoadStackDiam.Validating

        Try
            If Not String.IsNullOrEmpty(txtLoadStackDiam.Text) Then
                Dim decTemp As Decimal
                If Not Decimal.TryParse(txtLoadStackDiam.Text, decTemp) Then
                    MsgBox(String.Format("{0} is not a valid numeric entry.", txtLoadStackDiam.Text), MsgBoxStyle.OkOnly,
                           My.Application.Info.ProductName)
                    e.Cancel = True
                Else
                    ' The range test converts to Double; at these magnitudes the conversion keeps
                    ' the bounds exact, so 999.99 compares equal and is not rejected.
                    e.Cancel = (Convert.ToDouble(decTemp) < -999.99) OrElse (Convert.ToDouble(decTemp) > 999.99)
                    If e.Cancel Then
                        MsgBox(String.Format("{0} is outside of expected range.", txtLoadStackDiam.Text), MsgBoxStyle.OkOnly)
                    End If
                End If
            End If
        Catch Exp As System.Exception
            MsgBox("Error in validating stack diameter:  " & Exp.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0169", Exp.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Writes a changed stack diameter to the RATASummaryData behind the checked navigation button.
    ''' Only a successfully parsed value can count as a change, so an empty or unparseable box
    ''' leaves the stored diameter as it is.
    ''' </summary>
    Private Sub txtLoadStackDiam_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtLoadStackDiam.Validated

        If pnlRATASummary.Visible AndAlso Not mtsdTestData Is Nothing Then
            Try
                Dim rata As RATASummaryData = Nothing
                Dim decValue As Decimal
                Dim nd As Nullable(Of Decimal)
                Dim blnChanged As Boolean

                'Identify the RATA summary data element
                For Each tsi As Object In tsNodeNavigation.Items
                    Dim ti As ToolStripButton = TryCast(tsi, ToolStripButton)
                    If Not ti Is Nothing AndAlso ti.Checked Then
                        rata = TryCast(ti.Tag, RATASummaryData)
                    End If
                Next
                If rata Is Nothing Then
                    ' Without a selected summary record the edit is logged and dropped.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0085", String.Format("Unable to determine RATA summary data element for stack diameter edit, TestNumber '{0}'.", mtsdTestData.TestNumber))
                    Return
                End If

                'See if the stack diameter has been changed
                nd = Nothing
                blnChanged = False
                If Decimal.TryParse(txtLoadStackDiam.Text, decValue) Then
                    Try
                        ' A stored Nothing compares as 0, so entering 0 when no diameter is stored
                        ' counts as no change.
                        blnChanged = (rata.StackDiameter_.GetValueOrDefault <> decValue)
                        nd = decValue
                    Catch
                        'Error converting the value, leave as nothing
                        nd = Nothing
                    End Try
                Else
                    nd = Nothing
                End If

                If blnChanged Then
                    rata.StackDiameter_ = nd
                    ' The box is refilled from the record's StackDiameter text property, so it
                    ' shows the value as the record formats it, not as it was typed.
                    txtLoadStackDiam.Text = rata.StackDiameter
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)
                End If
            Catch Exp As System.Exception
                MsgBox("Error in validating stack diameter:  " & Exp.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0170", Exp.Message)

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Enter runs the same validate-then-commit pair that a focus change would. When the box later
    ''' loses focus, Validated runs again, finds no difference and raises nothing more.
    ''' </summary>
    Private Sub txtLoadStackDiam_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles txtLoadStackDiam.KeyUp

        'This is a textbox, give enter key a way to relinguish control
        If e.KeyCode = Keys.Enter Then
            Dim Arg As New ComponentModel.CancelEventArgs
            txtLoadStackDiam_Validating(sender, Arg)
            If Not Arg.Cancel Then
                Dim Arg2 As New System.EventArgs
                txtLoadStackDiam_Validated(sender, Arg2)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Same rules as the diameter check, with a wider range of -99999.9 to 99999.9 inclusive; for
    ''' example, 100000 is rejected.
    ''' </summary>
    Private Sub txtLoadStackArea_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles txtLoadStackArea.Validating

        Try
            If Not String.IsNullOrEmpty(txtLoadStackArea.Text) Then
                Dim decTemp As Decimal
                If Not Decimal.TryParse(txtLoadStackArea.Text, decTemp) Then
                    MsgBox(String.Format("{0} is not a valid numeric entry.", txtLoadStackArea.Text), MsgBoxStyle.OkOnly,
                           My.Application.Info.ProductName)
                    e.Cancel = True
                Else
                    e.Cancel = (Convert.ToDouble(decTemp) < -99999.9) OrElse (Convert.ToDouble(decTemp) > 99999.9)
                    If e.Cancel Then
                        MsgBox(String.Format("{0} is outside of expected range.", txtLoadStackArea.Text), MsgBoxStyle.OkOnly)
                    End If
                End If
            End If
        Catch Exp As System.Exception
            MsgBox("Error in validating stack area:  " & Exp.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0171", Exp.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Commits a changed stack area and then recalculates everything derived from it: every
    ''' traverse and run of each flow RATA run, the summary, the RATA data and the test summary. The
    ''' refreshed summary is then redisplayed.
    ''' </summary>
    Private Sub txtLoadStackArea_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtLoadStackArea.Validated

        If pnlRATASummary.Visible AndAlso Not mtsdTestData Is Nothing Then
            Try
                Dim rata As RATASummaryData = Nothing
                Dim decValue As Decimal
                Dim nd As Nullable(Of Decimal)
                Dim blnChanged As Boolean

                'Identify the RATA summary data element
                For Each tsi As Object In tsNodeNavigation.Items
                    Dim ti As ToolStripButton = TryCast(tsi, ToolStripButton)
                    If Not ti Is Nothing AndAlso ti.Checked Then
                        rata = TryCast(ti.Tag, RATASummaryData)
                    End If
                Next
                ' Unlike the diameter handler, a missing summary selection here returns without
                ' logging.
                If rata Is Nothing Then Return

                'See if the stack area has been changed
                nd = Nothing
                blnChanged = False
                If Decimal.TryParse(txtLoadStackArea.Text, decValue) Then
                    Try
                        ' As with the diameter, a stored Nothing compares as 0, and an unparseable
                        ' box never counts as a change.
                        blnChanged = (rata.StackArea_.GetValueOrDefault <> decValue)
                        nd = decValue
                    Catch
                        'Error converting the value, leave as nothing
                        nd = Nothing
                    End Try
                Else
                    nd = Nothing
                End If

                If blnChanged Then

                    rata.StackArea_ = nd

                    'Recalulate with this new flow area
                    If Not rata.RATARunData Is Nothing Then
                        ' Runs without FlowRATARunData or traverse data are skipped entirely, so
                        ' their reference values are left untouched.
                        For Each run As RATARunData In rata.RATARunData
                            If Not run.FlowRATARunData Is Nothing AndAlso Not run.FlowRATARunData.RATATraverseData Is Nothing Then
                                For Each trav As RATATraverseData In run.FlowRATARunData.RATATraverseData
                                    DataPrep_RATA.RecalculateRATATraverseData(run.FlowRATARunData, trav)
                                Next
                                ' The run recalculation comes after the traverse loop, so it sees
                                ' the traverses already recalculated with the new area.
                                DataPrep_RATA.RecalculateFlowRATARunData(rata, run.FlowRATARunData)
                                ' Each run's reference value is replaced by its recalculated
                                ' average velocity without wall effects.
                                run.RATAReferenceValue_ = run.FlowRATARunData.AvgVelocityWithoutWallEffects_
                            End If
                        Next
                    End If

                    'We also need the Rata Data; search through for the appropriate instance
                    Dim RD As RATAData = Nothing
                    Dim MonLoad As MonitoringLoadData = Nothing
                    ' Only the first RATAData item that holds this very summary instance, compared
                    ' by reference, is used.
                    For Each item As Object In mtsdTestData.Items
                        Dim r As RATAData = TryCast(item, RATAData)
                        If Not r Is Nothing AndAlso r.RATASummaryData Is rata Then
                            RD = r
                            Exit For
                        End If
                    Next
                    ' MonLoad stays Nothing when the stack pipe is not found or the test has no
                    ' end date-time, and it is passed on as Nothing in that case.
                    Dim USP As IUnitStackPipe = mmpMonPlan.FindStackPipe_(mtsdTestData.USPID)
                    If Not USP Is Nothing AndAlso mtsdTestData.EndDateTime_.HasValue Then
                        MonLoad = USP.FindMonitorLoad_(mtsdTestData.EndDateTime_.Value)
                    End If

                    ' If no RATAData owns this summary, the run-level results above remain
                    ' recalculated but the summary, RATA data and test summary are not, and
                    ' nothing is redisplayed.
                    If Not RD Is Nothing Then
                        Dim LoadException As Boolean = False
                        ' The load exception flag is set only for Flow systems and only when at
                        ' least one qualification record claims SLC. For any other system type it
                        ' stays False.
                        If mmsdSystem.SystemTypeCode = SystemTypeCodeType.Flow AndAlso Not mtsdTestData.TestQualificationData Is Nothing Then
                            'Check to see if this is a load exception test
                            For Each qual As TestQualificationData In mtsdTestData.TestQualificationData
                                LoadException = LoadException OrElse (qual.TestClaimCode = TestClaimCodeType.SLC)
                            Next
                        End If
                        ' Summary figures are recalculated before the RATA data and the test
                        ' summary, which come after it in this sequence.
                        DataPrep_RATA.RecalculateRATASummaryData(mmsdSystem, rata)

                        'Perform the reference method calcs
                        DataPrep_RATA.RecalculateRATAData(mmsdSystem, MonLoad, RD, mmpMonPlan.ReportsOzoneSeasonOnly_, LoadException)

                        'And reference method summary
                        DataPrep_RATA.RecalulateTestSummaryForRATA(mtsdTestData)

                        'Display the changes
                        DisplayRATASummary(rata)
                    End If

                    ' The edit is flagged even when no owning RATAData was found, because the
                    ' stored area itself has changed.
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)

                End If


            Catch Exp As System.Exception
                MsgBox("Error in validating stack area:  " & Exp.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0172", Exp.Message)

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Enter-key counterpart for the stack area: it validates first and commits, including the full
    ''' recalculation, only if validation did not cancel.
    ''' </summary>
    Private Sub txtLoadStackArea_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles txtLoadStackArea.KeyUp

        'This is a textbox, give enter key a way to relinguish control
        If e.KeyCode = Keys.Enter Then
            Dim Arg As New ComponentModel.CancelEventArgs
            txtLoadStackArea_Validating(sender, Arg)
            If Not Arg.Cancel Then
                Dim Arg2 As New System.EventArgs
                txtLoadStackArea_Validated(sender, Arg2)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Copies the test number into mtsdTestData when it differs. There is no Validating step for
    ''' this box, so any text, including empty text, is accepted.
    ''' </summary>
    Private Sub txtTestNumber_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtTestNumber.Validated

        If pnlTestOverview.Visible AndAlso Not mtsdTestData Is Nothing Then
            Try
                If mtsdTestData.TestNumber <> txtTestNumber.Text Then
                    'The test number editing has been saved, so update the data structure
                    mtsdTestData.TestNumber = txtTestNumber.Text
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)
                End If
            Catch Exp As System.Exception
                MsgBox("Error in validating test number:  " & Exp.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0173", Exp.Message)

            End Try
        End If

    End Sub

    Private Sub txtTestNumber_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles txtTestNumber.KeyUp

        'This is a textbox, give enter key a way to relinguish control
        If e.KeyCode = Keys.Enter Then
            ' Enter commits straight away, since there is no validation to run first.
            txtTestNumber_Validated(sender, New System.EventArgs)
        End If

    End Sub


    ''' <summary>
    ''' Same pattern as the test number: any text differing from the stored comment is committed.
    ''' </summary>
    Private Sub txtComment_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtComment.Validated

        If pnlTestOverview.Visible AndAlso Not mtsdTestData Is Nothing Then
            Try
                If mtsdTestData.TestComment <> txtComment.Text Then
                    'The test comment editing has been saved, so update the data structure
                    mtsdTestData.TestComment = txtComment.Text
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)
                End If

            Catch Exp As System.Exception
                MsgBox("Error in validating test comment:  " & Exp.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0174", Exp.Message)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Enter commits the comment; a later focus loss then finds no difference and raises nothing
    ''' more.
    ''' </summary>
    Private Sub txtComment_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles txtComment.KeyUp

        'This is a textbox, give enter key a way to relinguish control
        If e.KeyCode = Keys.Enter Then
            txtComment_Validated(sender, New System.EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Empty text passes, meaning the date is cleared; any other text must parse as a Date in the
    ''' current culture, or focus stays in the box.
    ''' </summary>
    Private Sub txtBeginHistoryDate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles txtBeginHistoryDate.Validating

        Try
            If Not String.IsNullOrEmpty(txtBeginHistoryDate.Text) Then
                Dim dtTemp As Date
                If Not Date.TryParse(txtBeginHistoryDate.Text, dtTemp) Then
                    MsgBox(String.Format("{0} is not a valid date entry.", txtBeginHistoryDate.Text), MsgBoxStyle.OkOnly,
                           My.Application.Info.ProductName)
                    e.Cancel = True
                End If
            End If
        Catch Exp As System.Exception
            MsgBox("Error in validating history date:  " & Exp.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0175", Exp.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Writes a changed begin history date to the selected TestQualificationData. Unlike the
    ''' numeric boxes, text that does not parse, including empty text, clears a stored date.
    ''' </summary>
    Private Sub txtBeginHistoryDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtBeginHistoryDate.Validated

        If pnlTestQualificationData.Visible AndAlso Not mtsdTestData Is Nothing Then
            Try
                Dim tqd As TestQualificationData = Nothing
                Dim dtNew As Date
                Dim nd As Nullable(Of Date)
                Dim blnChanged As Boolean

                'Determine which test qualification data instance we're editing
                For Each tsi As Object In tsNodeNavigation.Items
                    Dim ti As ToolStripButton = TryCast(tsi, ToolStripButton)
                    If Not ti Is Nothing AndAlso ti.Checked Then
                        tqd = TryCast(ti.Tag, TestQualificationData)
                    End If
                Next

                'Bail if we don't have our active data selected
                If tqd Is Nothing Then Return

                'See if the begin history date has been changed
                nd = Nothing
                blnChanged = False
                If Date.TryParse(txtBeginHistoryDate.Text, dtNew) Then
                    ' Changed when no date was stored or the parsed date differs. Entering the
                    ' same date in another format is not a change.
                    blnChanged = (Not tqd.BeginDate_.HasValue OrElse tqd.BeginDate_.Value <> dtNew)
                    nd = dtNew
                Else
                    ' Unparseable text counts as a change only if a date was stored, so that the
                    ' record's date gets cleared to Nothing.
                    blnChanged = tqd.BeginDate_.HasValue
                    nd = Nothing
                End If

                If blnChanged Then
                    tqd.BeginDate_ = nd
                    ' Redisplays the date through the record's text property, so the box shows the
                    ' stored formatting.
                    txtBeginHistoryDate.Text = tqd.BeginDate
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)
                End If
            Catch exp As System.Exception
                MsgBox("Error in validating history date:  " & exp.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0176", exp.Message)

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Enter validates first and commits only if the date text was accepted.
    ''' </summary>
    Private Sub txtBeginHistoryDate_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles txtBeginHistoryDate.KeyUp

        'This is a textbox, give enter key a way to relinguish control
        If e.KeyCode = Keys.Enter Then
            Dim Arg As New ComponentModel.CancelEventArgs
            txtBeginHistoryDate_Validating(sender, Arg)
            If Not Arg.Cancel Then
                Dim Arg2 As New System.EventArgs
                txtBeginHistoryDate_Validated(sender, Arg2)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same rule as the begin date: empty text is allowed, and anything else must parse as a Date.
    ''' </summary>
    Private Sub txtEndHistoryDate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles txtEndHistoryDate.Validating

        Try
            If Not String.IsNullOrEmpty(txtEndHistoryDate.Text) Then
                Dim dtTemp As Date
                If Not Date.TryParse(txtEndHistoryDate.Text, dtTemp) Then
                    MsgBox(String.Format("{0} is not a valid date entry.", txtEndHistoryDate.Text), MsgBoxStyle.OkOnly,
                           My.Application.Info.ProductName)
                    e.Cancel = True
                End If
            End If
        Catch Exp As System.Exception
            MsgBox("Error in validating history date:  " & Exp.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0177", Exp.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Mirror of the begin date commit for the end history date: an unparseable or empty box clears
    ''' a stored date, and a parsed date is written only when it differs.
    ''' </summary>
    Private Sub txtEndHistoryDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtEndHistoryDate.Validated

        If pnlTestQualificationData.Visible AndAlso Not mtsdTestData Is Nothing Then
            Try
                Dim tqd As TestQualificationData = Nothing
                Dim dtNew As Date
                Dim nd As Nullable(Of Date)
                Dim blnChanged As Boolean

                'Determine which test qualification data instance we're editing
                For Each tsi As Object In tsNodeNavigation.Items
                    Dim ti As ToolStripButton = TryCast(tsi, ToolStripButton)
                    If Not ti Is Nothing AndAlso ti.Checked Then
                        tqd = TryCast(ti.Tag, TestQualificationData)
                    End If
                Next

                'Bail if we don't have our active data selected
                If tqd Is Nothing Then Return

                'See if the end history date has been changed
                nd = Nothing
                blnChanged = False
                If Date.TryParse(txtEndHistoryDate.Text, dtNew) Then
                    ' A missing stored end date or a different parsed date both count as a change.
                    blnChanged = (Not tqd.EndDate_.HasValue OrElse tqd.EndDate_.Value <> dtNew)
                    nd = dtNew
                Else
                    blnChanged = tqd.EndDate_.HasValue
                    nd = Nothing
                End If

                If blnChanged Then
                    tqd.EndDate_ = nd
                    txtEndHistoryDate.Text = tqd.EndDate
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)
                End If
            Catch exp As System.Exception
                MsgBox("Error in validating history date:  " & exp.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0178", exp.Message)

            End Try
        End If


    End Sub

    ''' <summary>
    ''' Enter-key counterpart for the end history date, validating before committing.
    ''' </summary>
    Private Sub txtEndHistoryDate_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles txtEndHistoryDate.KeyUp

        'This is a textbox, give enter key a way to relinguish control
        If e.KeyCode = Keys.Enter Then
            Dim Arg As New ComponentModel.CancelEventArgs
            txtEndHistoryDate_Validating(sender, Arg)
            If Not Arg.Cancel Then
                Dim Arg2 As New System.EventArgs
                txtEndHistoryDate_Validated(sender, Arg2)
            End If
        End If

    End Sub


#End Region


End Class
End Namespace
