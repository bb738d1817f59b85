' Copies edits from the protocol gas and testing-body grid cells into the data objects stored in
' each row's Tag. Each edit that really changes a value sets mblnEdited and raises DataEdited.
' AETBCell_ValueChanging rejects testing-body entries that are too long or are not dates before
' they are accepted, and AETBCell_ValueChanged then writes the accepted value.
' ValidateCurrentRowEdit picks grids by the type of ViewedTestSummaryElement and ends any open
' cell edit on the selected row. For run rows it calls the row ending and ended handlers directly
' and reports whether they cancelled. Errors in the handlers are shown in a message box and passed
' to RaiseMessage with a code.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlQACert
Imports Xceed.Grid

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

    ''' <summary>
    ''' Handles a committed change in a protocol gas grid cell. The cell's FieldName picks the
    ''' ProtocolGasData property to update, and a property is written only when the new value
    ''' differs, so DataEdited is raised once per real change and never for a value that was
    ''' re-entered unchanged.
    ''' </summary>
    Private Sub PGVPCell_ValueChanged(sender As Object, e As EventArgs)
        Dim xcdCell As DataCell = TryCast(sender, DataCell)
        If xcdCell Is Nothing Then Return
        ' Rows whose Tag is not a ProtocolGasData, such as header or new rows, are ignored without
        ' error.
        Dim PGData As ProtocolGasData = TryCast(xcdCell.ParentRow.Tag, ProtocolGasData)
        If PGData Is Nothing Then Return

        Dim strField As String
        Try
            strField = xcdCell.FieldName
            Select Case strField
                Case MCONST_PGVPCOL_VENDOR
                    ' A cleared cell empties the property only if it held something, which avoids
                    ' a spurious DataEdited for a field that was already blank.
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(PGData.VendorIdentifier) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        PGData.VendorIdentifier = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> PGData.VendorIdentifier Then
                        PGData.VendorIdentifier = xcdCell.Value.ToString
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If

                Case MCONST_PGVPCOL_ID
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(PGData.CylinderIdentifier) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        PGData.CylinderIdentifier = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> PGData.CylinderIdentifier Then
                        ' The comparison uses the raw cell text, but the stored identifier is
                        ' whatever CylinderIDUtilities.FixCylinderID returns for that text.
                        PGData.CylinderIdentifier = CylinderIDUtilities.FixCylinderID(xcdCell.Value.ToString)
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If

                Case MCONST_PGVPCOL_EXP
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(PGData.ExpirationDate) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        PGData.ExpirationDate = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    Else
                        Dim existDate As Date
                        ' The expiration date is held as a string on ProtocolGasData, so the cell
                        ' value is turned into a Date first; a value CDate cannot convert throws
                        ' and ends up in the Catch below.
                        Dim dtData As Date = CDate(xcdCell.Value)
                        Dim dateChanged As Boolean = False

                        ' If the stored string does not parse as a date, any entered date counts
                        ' as a change; otherwise only the calendar day is compared, so a different
                        ' time of day is not an edit.
                        If Date.TryParse(PGData.ExpirationDate, existDate) = False Then dateChanged = True _
                            Else dateChanged = (existDate.Date <> dtData.Date)

                        If dateChanged = True Then
                            ' The date is stored zero-padded as year-month-day, four digits then
                            ' two and two, so month 3 and day 5 become "03" and "05".
                            PGData.ExpirationDate = String.Format("{0:0000}-{1:00}-{2:00}", dtData.Year, dtData.Month, dtData.Day)
                            mblnEdited = True
                            RaiseEvent DataEdited(Me, New EventArgs)
                        End If
                    End If

                Case MCONST_PGVPCOL_GASCODE
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(PGData.GasTypeCode) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        PGData.GasTypeCode = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> PGData.GasTypeCode Then
                        PGData.GasTypeCode = xcdCell.Value.ToString
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If

                Case MCONST_PGVPCOL_GASLVL
                    Dim val As String = ""
                    ' A missing cell value becomes an empty string, which names no enum member and
                    ' so returns below without touching the data.
                    If Not xcdCell.Value Is Nothing Then val = CStr(xcdCell.Value)
                    ' Enum.IsDefined with a string checks for an exact, case-sensitive member
                    ' name, so numeric text or a name in other letter case is silently ignored
                    ' rather than raising an error.
                    If [Enum].IsDefined(GetType(GasLevelCodeType), val) = False Then Return

                    ' Enum.Parse returns a boxed member, which is taken to Integer and back to
                    ' GasLevelCodeType before it is compared with the stored level.
                    Dim lvl As GasLevelCodeType = CType(CInt([Enum].Parse(GetType(GasLevelCodeType), val)), GasLevelCodeType)

                    If lvl <> PGData.GasLevelCode Then
                        PGData.GasLevelCode = lvl
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
            End Select
        Catch ex As Exception
            ' Any failure while applying the edit is shown to the user and also reported through
            ' RaiseMessage under its own code; the data object keeps whatever was set before the
            ' failure.
            MsgBox("Error in validating PGVP row:  " & ex.Message, MsgBoxStyle.Critical)
            Call RaiseMessage(SeverityLevel.Err, "BUIQA-0192", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs before a testing-body cell accepts a new value. Setting e.Cancel to True rejects the
    ''' entry and keeps the old value, after a warning naming the limit. Each text field has a fixed
    ''' maximum length, and the exam date must be a date.
    ''' </summary>
    Private Sub AETBCell_ValueChanging(sender As Object, e As ValueChangingEventArgs)
        Dim xcdCell As DataCell = TryCast(sender, DataCell)
        If xcdCell Is Nothing Then Return
        Try
            Select Case xcdCell.FieldName
                Case MCONST_AETBCOL_QI_LASTNAME
                    ' A Nothing value passes all length checks, so clearing a text cell is always
                    ' allowed here.
                    If Not e.NewValue Is Nothing Then
                        If e.NewValue.ToString.Length > 25 Then
                            MsgBox("Last name cannot exceed 25 characters.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            e.Cancel = True
                            Return
                        End If
                    End If

                Case MCONST_AETBCOL_QI_FIRSTNAME
                    If Not e.NewValue Is Nothing Then
                        If e.NewValue.ToString.Length > 25 Then
                            MsgBox("First name cannot exceed 25 characters.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            e.Cancel = True
                            Return
                        End If
                    End If

                ' The middle initial allows at most one character, so "AB" is rejected while "A"
                ' or an empty value is accepted.
                Case MCONST_AETBCOL_QI_MINITIAL
                    If Not e.NewValue Is Nothing Then
                        If e.NewValue.ToString.Length > 1 Then
                            MsgBox("Middle initial cannot exceed 1 character.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            e.Cancel = True
                            Return
                        End If
                    End If

                Case MCONST_AETBCOL_AETB_NAME
                    If Not e.NewValue Is Nothing Then
                        If e.NewValue.ToString.Length > 50 Then
                            MsgBox("Testing body name cannot exceed 50 characters.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            e.Cancel = True
                            Return
                        End If
                    End If

                Case MCONST_AETBCOL_AETB_PHONE
                    If Not e.NewValue Is Nothing Then
                        If e.NewValue.ToString.Length > 18 Then
                            MsgBox("Testing body phone number cannot exceed 18 characters.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            e.Cancel = True
                            Return
                        End If
                    End If

                ' Unlike the text fields, the exam date may not be cleared: Nothing or anything
                ' IsDate rejects is cancelled, which lets AETBCell_ValueChanged call CDate on the
                ' accepted value.
                Case MCONST_AETBCOL_QI_EXAMDATE
                    If e.NewValue Is Nothing OrElse Not IsDate(e.NewValue) Then
                        MsgBox("Invalid time entry.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                        e.Cancel = True
                        Return
                    End If

                Case MCONST_AETBCOL_PROV_NAME
                    If Not e.NewValue Is Nothing Then
                        If e.NewValue.ToString.Length > 50 Then
                            MsgBox("Provider name cannot exceed 50 characters.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            e.Cancel = True
                            Return
                        End If
                    End If

            End Select
        Catch ex As Exception
            MsgBox("Error in validating AETB row:  " & ex.Message, MsgBoxStyle.Critical)
            RaiseMessage(SeverityLevel.Err, "BUIQA-0193", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies a committed testing-body cell value to the row's AirEmissionTestingData, following
    ''' the same pattern as the protocol gas handler: clear when the cell is emptied, otherwise
    ''' write only when the text differs, then flag the edit and raise DataEdited.
    ''' </summary>
    Private Sub AETBCell_ValueChanged(sender As Object, e As EventArgs)
        Dim xcdCell As DataCell = TryCast(sender, DataCell)
        If xcdCell Is Nothing Then Return
        ' Rows without an AirEmissionTestingData Tag are skipped, so only data rows are ever
        ' written.
        Dim adData As AirEmissionTestingData = TryCast(xcdCell.ParentRow.Tag, AirEmissionTestingData)
        If adData Is Nothing Then Return

        Dim strField As String
        Try
            strField = xcdCell.FieldName
            Select Case strField
                Case MCONST_AETBCOL_QI_LASTNAME
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(adData.QILastName) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        adData.QILastName = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> adData.QILastName Then
                        adData.QILastName = xcdCell.Value.ToString
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
                Case MCONST_AETBCOL_QI_FIRSTNAME
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(adData.QIFirstName) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        adData.QIFirstName = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> adData.QIFirstName Then
                        adData.QIFirstName = xcdCell.Value.ToString
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
                Case MCONST_AETBCOL_QI_MINITIAL
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(adData.QIMiddleInitial) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        adData.QIMiddleInitial = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> adData.QIMiddleInitial Then
                        adData.QIMiddleInitial = xcdCell.Value.ToString
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
                Case MCONST_AETBCOL_AETB_NAME
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(adData.AETBName) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        adData.AETBName = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> adData.AETBName Then
                        adData.AETBName = xcdCell.Value.ToString
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
                Case MCONST_AETBCOL_AETB_PHONE
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(adData.AETBPhoneNumber) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        adData.AETBPhoneNumber = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> adData.AETBPhoneNumber Then
                        adData.AETBPhoneNumber = xcdCell.Value.ToString
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
                ' The two e-mail fields have no length check in AETBCell_ValueChanging, so any
                ' text accepted by the grid is stored here.
                Case MCONST_AETBCOL_AETB_EMAIL
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(adData.AETBEmail) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        adData.AETBEmail = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> adData.AETBEmail Then
                        adData.AETBEmail = xcdCell.Value.ToString
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
                Case MCONST_AETBCOL_QI_EXAMDATE
                    'current date is stored as a date/time object. Just check for date difference
                    If adData.ExamDate.Date <> CDate(xcdCell.Value).Date Then
                        adData.ExamDate = CDate(xcdCell.Value)
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)

                    End If
                Case MCONST_AETBCOL_PROV_NAME
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(adData.ProviderName) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        adData.ProviderName = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> adData.ProviderName Then
                        adData.ProviderName = xcdCell.Value.ToString
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
                Case MCONST_AETBCOL_PROV_EMAIL
                    If xcdCell.Value Is Nothing AndAlso String.IsNullOrEmpty(adData.ProviderEmail) = False Then
                        'in event of NULL compare the possibilies for matching. Cell value cannot be compared to NULL (its not nothing)
                        adData.ProviderEmail = ""
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    ElseIf xcdCell.Value.ToString <> adData.ProviderEmail Then
                        adData.ProviderEmail = xcdCell.Value.ToString
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs)
                    End If
            End Select
        Catch ex As Exception
            MsgBox("Error in validating AETB row:  " & ex.Message, MsgBoxStyle.Critical)
            RaiseMessage(SeverityLevel.Err, "BUIQA-0150", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Forces the row being edited in the grids for the current view to finish its edit, so pending
    ''' cell values reach the data objects before the caller goes on. Returns False only when a run,
    ''' flow or traverse row's ending-edit handler cancels; every other path returns True.
    ''' </summary>
    Public Function ValidateCurrentRowEdit() As Boolean
        Dim testParent As Object = ViewedTestSummaryElement
        Dim selectedRow As DataRow = Nothing

        ' The protocol gas view shows two grids, so the PGVP grid's selected row is tried first
        ' and the AETB grid's selection is used only when the PGVP row is absent or not in edit.
        If TypeOf testParent Is List(Of ProtocolGasData) Then
            'if none selected then assume generic.
            If xgcPGVP.SelectedRows.Count > 0 Then selectedRow = TryCast(xgcPGVP.SelectedRows(0), DataRow)
            If selectedRow Is Nothing OrElse selectedRow.IsBeingEdited = False Then
                If xgcAETB.SelectedRows.Count > 0 Then selectedRow = TryCast(xgcAETB.SelectedRows(0), DataRow)
            End If

            ' With no row in edit there is nothing pending, so the view counts as valid.
            If selectedRow Is Nothing OrElse selectedRow.IsBeingEdited = False Then Return True
            For Each xcdCell As DataCell In selectedRow.Cells
                ' LeaveEdit(True) ends each open cell edit so that its value reaches the grid;
                ' this branch does no row-level check, so it returns True even when a cell's new
                ' value was rejected.
                If xcdCell.IsBeingEdited() Then xcdCell.LeaveEdit(True)
            Next
            Return True

        ElseIf TypeOf testParent Is List(Of RATARunData) Then

            ' Only the first selected row of the run grid is considered.
            If xceedRunGrid.SelectedRows.Count > 0 Then selectedRow = TryCast(xceedRunGrid.SelectedRows(0), DataRow)
            If selectedRow Is Nothing OrElse selectedRow.IsBeingEdited = False Then Return True

            ' The row handlers are called directly here instead of through grid events, so this
            ' object carries their Cancel decision back out; all three handler pairs share it.
            Dim cel As New System.ComponentModel.CancelEventArgs 'used to get the Cancel flag out of the event. 
            Dim xcdCell As DataCell = Nothing
            For Each xcdCell In selectedRow.Cells
                If xcdCell.IsBeingEdited() Then xcdCell.LeaveEdit(True)
            Next

            ' The Tag's type picks the matching pair of handlers; a row whose Tag is none of these
            ' three types gets no row check, and Cancel stays False.
            If TypeOf selectedRow.Tag Is RATARunData Then
                RataRowEndingEdit(selectedRow, cel)
                ' The edit-ended handler runs only when the ending-edit handler accepted the row,
                ' the same order the grid's own row events follow.
                If cel.Cancel = False Then RataRowEditEnded(selectedRow, New EventArgs)
            ElseIf TypeOf selectedRow.Tag Is FlowRATARunData Then
                FlowRowEndingEdit(selectedRow, cel)
                If cel.Cancel = False Then FlowRowEditEnded(selectedRow, New EventArgs)
            ElseIf TypeOf selectedRow.Tag Is RATATraverseData Then
                TraverseRowEndingEdit(selectedRow, cel)
                If cel.Cancel = False Then TraverseRowEditEnded(selectedRow, New EventArgs)
            End If

            ' True when the row was accepted or no row check applied, False when the ending-edit
            ' handler set Cancel.
            Return (cel.Cancel = False)

        Else
            'No specific data is selected, assume view does not require validation
            Return True
        End If
    End Function


End Class
End Namespace
