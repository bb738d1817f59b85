Option Strict On
Option Explicit On
Option Infer Off
Imports System.ComponentModel
Imports Xceed.Grid
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.ConflictCheck
Imports Lantarel.Breeze.UI.Shared
Imports Lantarel.Common

Partial Class EditorData
    Inherits System.Windows.Forms.UserControl

#Region "Constants"
#End Region

#Region "Fields"

#End Region

#Region "Cell events"
    ''' <summary>
    ''' Check for invalid entries before they are put into the model.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DataCell_ValueChanging(ByVal sender As Object, ByVal e As Xceed.Grid.ValueChangingEventArgs)
        ' Trap for changes to the underlying cylinder entries or null value.
        If IgnoreChanges Then Exit Sub

        Dim c As DataCell = TryCast(sender, DataCell)
        If c Is Nothing Then Exit Sub

        Select Case c.FieldName
            Case MCONST_CALCOLUMN_CID
                ' Null, empty or exactly three characters is accepted, so the ID can be cleared.
                ' For example, "AB" or "ABCD" is rejected.
                If e.NewValue Is Nothing OrElse e.NewValue.ToString.Length = 3 OrElse e.NewValue.ToString = "" Then Exit Sub
                MsgBox("Component IDs must be three characters.", MsgBoxStyle.Exclamation, Application.ProductName)
                e.Cancel = True
            Case MCONST_CALCOLUMN_ZEROREF, MCONST_CALCOLUMN_SPANREF, MCONST_CALCOLUMN_SPAN
                ' Check for valid entries and show an error message if needed.
                If Not IsNumeric(e.NewValue) Then
                    MsgBox("Invalid numeric value.", MsgBoxStyle.Exclamation, Application.ProductName)
                    e.Cancel = True
                End If
            Case MCONST_CALCOLUMN_ZEROTIME, MCONST_CALCOLUMN_SPANTIME
                ' Check for valid entries and show an error message if needed.
                If Not IsDate(e.NewValue) Then
                    MsgBox("Invalid time entry.", MsgBoxStyle.Exclamation, Application.ProductName)
                    e.Cancel = True
                End If
            Case MCONST_CALCOLUMN_SPANCYL_EXP    ' Not reporting this yet, but here it is for the future.
                ' Check for valid entries and show an error message if needed.
                If e.NewValue IsNot Nothing AndAlso Not IsDate(e.NewValue) Then
                    MsgBox("Invalid time entry.", MsgBoxStyle.Exclamation, Application.ProductName)
                    e.Cancel = True
                End If
            Case MCONST_CALCOLUMN_SPANCYL_VENDOR
                ' The limit is eight characters. Null passes.
                If e.NewValue Is Nothing OrElse e.NewValue.ToString.Length <= 8 Then Exit Sub
                MsgBox("Cylinder IDs must be less than 9 characters.", MsgBoxStyle.Exclamation, Application.ProductName)
                e.Cancel = True
            Case MCONST_CALCOLUMN_SPANCYL_ID
                If e.NewValue Is Nothing OrElse e.NewValue.ToString.Length <= 25 Then Exit Sub
                MsgBox("Cylinder IDs must be less than 26 characters.", MsgBoxStyle.Exclamation, Application.ProductName)
                e.Cancel = True
            Case MCONST_CALCOLUMN_SPANCYL_GASTYPE
                If e.NewValue Is Nothing OrElse e.NewValue.ToString.Length <= 255 Then Exit Sub
                MsgBox("Gas Codes must be less than 256 characters.", MsgBoxStyle.Exclamation, Application.ProductName)
                e.Cancel = True
        End Select

        Exit Sub
    End Sub

    ''' <summary>
    ''' Keep track of edits to the QA information.
    ''' </summary>
    ''' <param name="sender">Contains the changed cell.</param>
    ''' <param name="e">Event arguments (not used).</param>
    ''' <remarks></remarks>
    Private Sub DataCell_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Trap for changes to the underlying QA entries.
        If IgnoreChanges Then Exit Sub

        ' Find the QA entry associated with this cell.  
        Dim c As DataCell = TryCast(sender, DataCell)
        If c IsNot Nothing Then
            ' Rows without a CalibrationRowTag, or with no calibration, are ignored completely. No
            ' edit is recorded and the cell is not bolded.
            Dim tag As CalibrationRowTag = TryCast(c.ParentRow.Tag, CalibrationRowTag)
            If tag IsNot Nothing AndAlso tag.Calibration IsNot Nothing Then

                ' Find the appropriate edit entry if it exists.
                ' Create it if it doesn't exist.
                ' Update the edit entry based on the current column and cell value.
                Dim calField As CalEditField? = Nothing
                Select Case c.FieldName
                    Case MCONST_CALCOLUMN_CID
                        calField = CalEditField.CID
                    Case MCONST_CALCOLUMN_ONLINE
                        calField = CalEditField.Online
                    Case MCONST_CALCOLUMN_ZEROREF
                        ' A null value leaves before an edit is recorded or the cell is
                        ' highlighted.
                        If c.Value Is Nothing Then Exit Sub
                        calField = CalEditField.Zero_ReferenceValue
                    Case MCONST_CALCOLUMN_ZEROTIME
                        If c.Value Is Nothing Then Exit Sub
                        calField = CalEditField.Zero_InjectionTime
                    Case MCONST_CALCOLUMN_SPANREF
                        If c.Value Is Nothing Then Exit Sub
                        calField = CalEditField.Upscale_ReferenceValue
                    Case MCONST_CALCOLUMN_SPANTIME
                        If c.Value Is Nothing Then Exit Sub
                        calField = CalEditField.Upscale_InjectionTime
                    Case MCONST_CALCOLUMN_SPAN
                        If c.Value Is Nothing Then Exit Sub
                        calField = CalEditField.InstrumentSpan
                    Case MCONST_CALCOLUMN_SPANCYL_VENDOR
                        calField = CalEditField.CylinderVendor
                    Case MCONST_CALCOLUMN_SPANCYL_ID
                        calField = CalEditField.CylinderID
                    Case MCONST_CALCOLUMN_SPANCYL_EXP
                        calField = CalEditField.CylinderExpiration
                    Case MCONST_CALCOLUMN_SPANCYL_GASTYPE
                        calField = CalEditField.CylinderGasTypeCode
                    ' The duplicate columns leave calField unset, so no CalEdit is stored for them. The
                    ' cell is still bolded below.
                    Case MCONST_CALCOLUMN_ZERODUP
                        ' Check for a duplicate zero membership.
                        If c.Value Is Nothing Then Exit Sub
                        ' The pairing is kept only when the row's tag carries conflicts.
                        If tag IsNot Nothing AndAlso tag.Conflicts IsNot Nothing AndAlso Not IgnoreChanges Then
                            ' If this item is checked as a duplicate, the other member should be unchecked and vice versa.
                            Dim affectedRows As New List(Of DataRow)
                            For Each conflict As OneCalConflict In tag.Conflicts
                                ' Check for zero duplicate flags.

                                If conflict.AffectedEntries.Contains(CalAffectedEntry.ZeroDuplicate) AndAlso conflict.DuplicateTests IsNot Nothing Then
                                    For Each qa As IDailyQAData In conflict.DuplicateTests
                                        ' The checkbox may be on the wrong tab, so search for the QA info using the index dictionary.
                                        If calToGCIndexDict.ContainsKey(qa) Then
                                            Dim r As DataRow = gcCalibrations.DataRows(calToGCIndexDict(qa))
                                            If Not affectedRows.Contains(r) Then
                                                affectedRows.Add(r)
                                            End If
                                        End If
                                    Next qa
                                    ' Only the first conflict with a zero duplicate flag is used.
                                    ' Rows named only by later conflicts are left alone.
                                    Exit For
                                End If
                            Next conflict

                            ' Configure the related rows.
                            If CBool(c.Value) Then
                                ' Ensure that the other members are set to false.
                                For Each r As DataRow In affectedRows
                                    If r IsNot c.ParentRow Then
                                        ' If this handler is attached to that cell, this
                                        ' assignment re-enters the method for the other row.
                                        r.Cells(MCONST_CALCOLUMN_ZERODUP).Value = False
                                        ' The rule is asymmetric: checking clears only the first
                                        ' other member, while unchecking sets every other member.
                                        ' For example, with rows A, B and C, checking A clears B
                                        ' but leaves C as it was.
                                        Exit For    ' Only one entry has to be unchecked.
                                    End If
                                Next r
                            Else
                                ' Ensure that the other members are set to true.
                                For Each r As DataRow In affectedRows
                                    If r IsNot c.ParentRow Then
                                        r.Cells(MCONST_CALCOLUMN_ZERODUP).Value = True
                                    End If
                                Next r
                            End If
                        End If
                    Case MCONST_CALCOLUMN_SPANDUP
                        ' Check for a duplicate upscale membership.
                        If c.Value Is Nothing Then Exit Sub
                        ' Same pairing logic as the zero duplicate column, applied to upscale
                        ' duplicate flags.
                        If tag IsNot Nothing AndAlso tag.Conflicts IsNot Nothing AndAlso Not IgnoreChanges Then
                            ' If this item is checked as a duplicate, the other member should be unchecked and vice versa.
                            Dim affectedRows As New List(Of DataRow)
                            For Each conflict As OneCalConflict In tag.Conflicts
                                ' Check for upscale duplicate flags.

                                If conflict.AffectedEntries.Contains(CalAffectedEntry.UpscaleDuplicate) AndAlso conflict.DuplicateTests IsNot Nothing Then
                                    For Each qa As IDailyQAData In conflict.DuplicateTests
                                        ' The checkbox may be on the wrong tab, so search for the QA info using the index dictionary.
                                        If calToGCIndexDict.ContainsKey(qa) Then
                                            Dim r As DataRow = gcCalibrations.DataRows(calToGCIndexDict(qa))
                                            If Not affectedRows.Contains(r) Then
                                                affectedRows.Add(r)
                                            End If
                                        End If
                                    Next qa
                                    ' Only the first conflict with an upscale duplicate flag is
                                    ' used.
                                    Exit For
                                End If
                            Next conflict

                            ' Configure the related rows.
                            If CBool(c.Value) Then
                                ' Ensure that the other members are set to false.
                                For Each r As DataRow In affectedRows
                                    If r IsNot c.ParentRow Then
                                        r.Cells(MCONST_CALCOLUMN_SPANDUP).Value = False
                                        ' Checking clears only the first other member, while
                                        ' unchecking below sets every other member.
                                        Exit For    ' Only one entry has to be unchecked.
                                    End If
                                Next r
                            Else
                                ' Ensure that the other members are set to true.
                                For Each r As DataRow In affectedRows
                                    If r IsNot c.ParentRow Then
                                        r.Cells(MCONST_CALCOLUMN_SPANDUP).Value = True
                                    End If
                                Next r
                            End If
                        End If
                End Select
                Dim edit As CalEdit = Nothing
                If calField.HasValue Then
                    ' A repeated edit of the same field on the same calibration reuses the
                    ' existing entry. NewValue therefore always holds the latest value, not the
                    ' first.
                    If mUnsavedEdits.ContainsEdit(tag.Calibration, calField.Value) Then
                        edit = mUnsavedEdits.Item(tag.Calibration, calField.Value)
                    Else
                        edit = New CalEdit(calField.Value)
                        mUnsavedEdits.Add(tag.Calibration, edit)
                    End If
                    edit.NewValue = c.Value
                End If

                ' Highlight the cell that was changed by bolding it and changing the color.
                MarkCellEdited(c)
            End If
        End If
    End Sub

    Private Sub ButtonEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonEdit.Click

        ShowEditorDialog()

    End Sub

#End Region

End Class
