' Validates and commits the high, mid and low load-percentage text boxes of the RATA editor, and
' checks a run-data grid row before its edit ends. Each box's Validating handler rejects text that
' Decimal.TryParse cannot read. Its Validated handler then writes the parsed value, or Nothing for
' unparseable text, into the TestQualificationData tagged on the checked button of
' tsNodeNavigation. Pressing Enter replays that same Validating-then-Validated pair. A real change
' sets mblnEdited and raises DataEdited. Both commit paths act only while their panel is visible
' and mtsdTestData is set. RataRowEndingEdit cancels the row edit when a date, time or numeric
' cell is invalid or out of range.
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Common.General
Imports Xceed.Grid

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

#Region "GridColumnNames"
#End Region

    ''' <summary>
    ''' Empty text passes so the user can clear the field. Any other text that Decimal.TryParse
    ''' rejects under the current culture, such as "12a", sets e.Cancel so focus stays in the box.
    ''' </summary>
    Private Sub txtHighPercent_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtHighPercent.Validating
        Try

            If Not String.IsNullOrEmpty(txtHighPercent.Text) Then
                Dim decPercent As Decimal
                If Not Decimal.TryParse(txtHighPercent.Text, decPercent) Then
                    MsgBox(String.Format("{0} is not a valid numeric entry.", txtHighPercent.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    e.Cancel = True
                End If
            End If

        Catch ex As System.Exception
            ' An unexpected exception is shown and raised under its own message code, but e.Cancel
            ' is left as it was, so focus may still leave.
            MsgBox("Error in validating percentage:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0179", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Commits the box's value to the qualification record of the currently selected navigation
    ''' node, and only raises DataEdited when the stored value actually differs.
    ''' </summary>
    Private Sub txtHighPercent_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHighPercent.Validated

        If pnlTestQualificationData.Visible Then
            If mtsdTestData IsNot Nothing Then
                Try
                    Dim tqdTestQual As TestQualificationData = Nothing
                    ' The loop runs over every item, so if several buttons are checked the last
                    ' one wins. A checked button whose Tag is not a TestQualificationData yields
                    ' Nothing.
                    For Each objItem As Object In tsNodeNavigation.Items
                        Dim tsb As ToolStripButton = TryCast(objItem, ToolStripButton)
                        If tsb IsNot Nothing AndAlso tsb.Checked Then
                            tqdTestQual = TryCast(tsb.Tag, TestQualificationData)
                        End If
                    Next
                    ' With no selected qualification record there is nothing to write to, so the
                    ' text is neither stored nor reformatted.
                    If tqdTestQual Is Nothing Then Exit Sub

                    Dim newHighPercent As Nullable(Of Decimal) = Nothing
                    Dim dataChanged As Boolean = False

                    Dim decPercent As Decimal
                    ' Empty text also fails TryParse and lands in the Else branch, which is how
                    ' clearing the box clears the stored percentage.
                    If Decimal.TryParse(txtHighPercent.Text, decPercent) Then
                        ' The comparison is on Decimal values. With 75 stored, typing "75.0"
                        ' compares equal, so nothing is written, the text is not reformatted and
                        ' no event fires.
                        dataChanged = (Not tqdTestQual.HighLoadPercentage_.HasValue OrElse tqdTestQual.HighLoadPercentage_.Value <> decPercent)
                        newHighPercent = decPercent
                    Else
                        ' Clearing counts as a change only when a value was stored before.
                        ' Clearing an already empty value stays silent.
                        dataChanged = tqdTestQual.HighLoadPercentage_.HasValue
                        newHighPercent = Nothing

                    End If
                    If dataChanged Then
                        tqdTestQual.HighLoadPercentage_ = newHighPercent
                        ' The box is refilled from HighLoadPercentage, a different member from
                        ' HighLoadPercentage_ that was just set, so the text shows whatever that
                        ' member returns after the update.
                        txtHighPercent.Text = tqdTestQual.HighLoadPercentage
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
                Catch ex As System.Exception
                    MsgBox("Error in validating percentage:  " & ex.Message, MsgBoxStyle.Critical)
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0180", ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter runs both handlers directly with fresh event arguments, but focus does not move. When
    ''' focus later leaves, the real events fire again, and dataChanged is then False, so DataEdited
    ''' is not raised twice.
    ''' </summary>
    Private Sub txtHighPercent_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHighPercent.KeyUp
        If e.KeyCode = Keys.Enter Then
            Dim eCancel As New System.ComponentModel.CancelEventArgs
            txtHighPercent_Validating(sender, eCancel)
            If Not eCancel.Cancel Then
                Dim eventargs As New System.EventArgs
                txtHighPercent_Validated(sender, eventargs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the high box: blank is allowed, and unparseable text cancels, under its own
    ''' message codes.
    ''' </summary>
    Private Sub txtMidPercent_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMidPercent.Validating
        Try

            If Not String.IsNullOrEmpty(txtMidPercent.Text) Then
                Dim decPercent As Decimal
                If Not Decimal.TryParse(txtMidPercent.Text, decPercent) Then
                    MsgBox(String.Format("{0} is not a valid numeric entry.", txtMidPercent.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    e.Cancel = True
                End If
            End If

        Catch ex As System.Exception
            MsgBox("Error in validating percentage:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0181", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the high-percent commit, reading and writing MidLoadPercentage_ and refilling the
    ''' text from MidLoadPercentage.
    ''' </summary>
    Private Sub txtMidPercent_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMidPercent.Validated

        If pnlTestQualificationData.Visible Then
            If mtsdTestData IsNot Nothing Then
                Try
                    Dim tqdTestQual As TestQualificationData = Nothing
                    For Each objItem As Object In tsNodeNavigation.Items
                        Dim tsb As ToolStripButton = TryCast(objItem, ToolStripButton)
                        If tsb IsNot Nothing AndAlso tsb.Checked Then
                            tqdTestQual = TryCast(tsb.Tag, TestQualificationData)
                        End If
                    Next
                    If tqdTestQual Is Nothing Then Exit Sub

                    Dim newMidPercent As Nullable(Of Decimal) = Nothing
                    Dim dataChanged As Boolean = False

                    Dim decPercent As Decimal
                    If Decimal.TryParse(txtMidPercent.Text, decPercent) Then
                        dataChanged = (Not tqdTestQual.MidLoadPercentage_.HasValue OrElse tqdTestQual.MidLoadPercentage_.Value <> decPercent)
                        newMidPercent = decPercent
                    Else
                        dataChanged = tqdTestQual.MidLoadPercentage_.HasValue
                        newMidPercent = Nothing

                    End If
                    If dataChanged Then
                        tqdTestQual.MidLoadPercentage_ = newMidPercent
                        txtMidPercent.Text = tqdTestQual.MidLoadPercentage
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
                Catch ex As System.Exception
                    MsgBox("Error in validating percentage:  " & ex.Message, MsgBoxStyle.Critical)
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0182", ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter replays validation and commit for the mid box. Validated runs only if Validating did
    ''' not cancel.
    ''' </summary>
    Private Sub txtMidPercent_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMidPercent.KeyUp
        If e.KeyCode = Keys.Enter Then
            Dim eCancel As New System.ComponentModel.CancelEventArgs
            txtMidPercent_Validating(sender, eCancel)
            If Not eCancel.Cancel Then
                Dim eventargs As New System.EventArgs
                txtMidPercent_Validated(sender, eventargs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same blank-allowed, unparseable-cancels rule for the low box.
    ''' </summary>
    Private Sub txtLowPercent_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLowPercent.Validating
        Try

            If Not String.IsNullOrEmpty(txtLowPercent.Text) Then
                Dim decPercent As Decimal
                If Not Decimal.TryParse(txtLowPercent.Text, decPercent) Then
                    MsgBox(String.Format("{0} is not a valid numeric entry.", txtLowPercent.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    e.Cancel = True
                End If
            End If

        Catch ex As System.Exception
            MsgBox("Error in validating percentage:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0183", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the high-percent commit for LowLoadPercentage_, including the unchanged-value and
    ''' clear-only-if-stored rules.
    ''' </summary>
    Private Sub txtLowPercent_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLowPercent.Validated

        If pnlTestQualificationData.Visible Then
            If mtsdTestData IsNot Nothing Then
                Try
                    Dim tqdTestQual As TestQualificationData = Nothing
                    For Each objItem As Object In tsNodeNavigation.Items
                        Dim tsb As ToolStripButton = TryCast(objItem, ToolStripButton)
                        If tsb IsNot Nothing AndAlso tsb.Checked Then
                            tqdTestQual = TryCast(tsb.Tag, TestQualificationData)
                        End If
                    Next
                    If tqdTestQual Is Nothing Then Exit Sub

                    Dim newLowPercent As Nullable(Of Decimal) = Nothing
                    Dim dataChanged As Boolean = False

                    Dim decPercent As Decimal
                    If Decimal.TryParse(txtLowPercent.Text, decPercent) Then
                        dataChanged = (Not tqdTestQual.LowLoadPercentage_.HasValue OrElse tqdTestQual.LowLoadPercentage_.Value <> decPercent)
                        newLowPercent = decPercent
                    Else
                        dataChanged = tqdTestQual.LowLoadPercentage_.HasValue
                        newLowPercent = Nothing

                    End If
                    If dataChanged Then
                        tqdTestQual.LowLoadPercentage_ = newLowPercent
                        txtLowPercent.Text = tqdTestQual.LowLoadPercentage
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
                Catch ex As System.Exception
                    MsgBox("Error in validating percentage:  " & ex.Message, MsgBoxStyle.Critical)
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0184", ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter replays validation and commit for the low box, just as for the other two.
    ''' </summary>
    Private Sub txtLowPercent_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLowPercent.KeyUp
        If e.KeyCode = Keys.Enter Then
            Dim eCancel As New System.ComponentModel.CancelEventArgs
            txtLowPercent_Validating(sender, eCancel)
            If Not eCancel.Cancel Then
                Dim eventargs As New System.EventArgs
                txtLowPercent_Validated(sender, eventargs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides whether a run-grid row edit may end. Checks run only when the sender is a DataRow
    ''' whose Tag is a RATARunData. Otherwise e.Cancel is left untouched and the edit proceeds.
    ''' </summary>
    Private Sub RataRowEndingEdit(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If pnlRunData.Visible Then
            If mtsdTestData IsNot Nothing Then
                Dim dr As DataRow = TryCast(sender, DataRow)
                Dim rdRATARun As RATARunData = Nothing
                If dr IsNot Nothing Then
                    rdRATARun = TryCast(dr.Tag, RATARunData)
                End If

                If rdRATARun IsNot Nothing Then

                    Try
                        ' Cells holding Nothing are skipped, so empty dates and times are allowed.
                        ' The checks do not stop at the first failure: every cell is examined, and
                        ' any failure leaves e.Cancel set.
                        If dr.Cells(MCONST_RATARUNCOL_BEGINDATE).Value IsNot Nothing Then
                            ' IsDate must accept the cell value. A value it rejects, such as
                            ' "13/45/2020", cancels the row edit.
                            If Not IsDate(dr.Cells(MCONST_RATARUNCOL_BEGINDATE).Value) Then e.Cancel = True
                        End If
                        If dr.Cells(MCONST_RATARUNCOL_BEGINTIME).Value IsNot Nothing Then
                            If Not IsDate(dr.Cells(MCONST_RATARUNCOL_BEGINTIME).Value) Then e.Cancel = True
                        End If
                        If dr.Cells(MCONST_RATARUNCOL_ENDDATE).Value IsNot Nothing Then
                            If Not IsDate(dr.Cells(MCONST_RATARUNCOL_ENDDATE).Value) Then e.Cancel = True
                        End If
                        If dr.Cells(MCONST_RATARUNCOL_ENDTIME).Value IsNot Nothing Then
                            If Not IsDate(dr.Cells(MCONST_RATARUNCOL_ENDTIME).Value) Then e.Cancel = True
                        End If
                        ' Only values that IsNumeric accepts are range-checked here. A Nothing
                        ' cell is skipped.
                        If dr.Cells(MCONST_RATARUNCOL_CEMVALUE).Value IsNot Nothing AndAlso IsNumeric(dr.Cells(MCONST_RATARUNCOL_CEMVALUE).Value) Then
                            ' The Object-to-Decimal conversion can throw. An exception is reported
                            ' in the Catch, which also sets e.Cancel.
                            Dim dec As Decimal = dr.Cells(MCONST_RATARUNCOL_CEMVALUE).Value
                            ' The bound is compared as Double and is inclusive. For example,
                            ' 12345678901 exceeds 9999999999.999 and cancels. OrElse keeps any
                            ' cancel already set by an earlier cell.
                            e.Cancel = e.Cancel OrElse (CDbl(dec) < -9999999999.999 OrElse CDbl(dec) > 9999999999.999)
                        End If
                        ' The reference value uses the same inclusive ±9999999999.999 range as the
                        ' CEM value.
                        If dr.Cells(MCONST_RATARUNCOL_REFVALUE).Value IsNot Nothing AndAlso IsNumeric(dr.Cells(MCONST_RATARUNCOL_REFVALUE).Value) Then
                            Dim dec As Decimal = dr.Cells(MCONST_RATARUNCOL_REFVALUE).Value
                            e.Cancel = e.Cancel OrElse (CDbl(dec) < -9999999999.999 OrElse CDbl(dec) > 9999999999.999)
                        End If
                        If dr.Cells(MCONST_RATARUNCOL_LOAD).Value IsNot Nothing AndAlso IsNumeric(dr.Cells(MCONST_RATARUNCOL_LOAD).Value) Then
                            Dim dec As Decimal = dr.Cells(MCONST_RATARUNCOL_LOAD).Value
                            ' Load is compared as Decimal in the inclusive range 0 to 999999. So
                            ' -1 and 999999.5 cancel, while 0 and 999999 pass.
                            e.Cancel = e.Cancel OrElse (dec < 0 OrElse dec > 999999)
                        End If
                        ' One generic message covers every failing cell, so the user is not told
                        ' which column was rejected.
                        If e.Cancel Then
                            MsgBox("Invalid RATA Run entry found.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                        End If

                    Catch ex As System.Exception
                        ' Any exception, including a failed Object-to-Decimal conversion, blocks
                        ' the row edit before the error is shown and raised.
                        e.Cancel = True
                        MsgBox("Error in validating rata row:  " & ex.Message, MsgBoxStyle.Critical)
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0185", ex.Message)
                    End Try

                End If
            End If
        End If
    End Sub

End Class
End Namespace
