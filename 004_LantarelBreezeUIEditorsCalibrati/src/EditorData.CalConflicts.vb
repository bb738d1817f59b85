' Manages the calibration editor's two linked grids: the calibration grid (gcCalibrations) and the
' conflict grid (gcConflicts). Column visibility comes from the monitoring plan and from the
' duplicate flags in the rows. The three severity toggle buttons and the two filter combo boxes
' decide which rows are visible, and the Next and Previous buttons walk the visible calibration
' rows that have conflicts. When the current row changes in either grid, the matching rows in the
' other grid are selected through calToGCIndexDict and conflictToGCIndexDict, which must hold the
' DataRows indexes of the grids as they are now. The IgnoreChanges counter is raised around every
' batch change so that the CurrentRowChanged handlers do not react to moves made by the code
' itself.
Option Strict On

Imports Xceed.Grid


Imports Lantarel.Breeze.Conflictcheck
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.DataImport.CalData
Imports Lantarel.Breeze.XmlMonPlan

Partial Friend Class EditorData
    Inherits System.Windows.Forms.UserControl

#Region "Rows And Columns"

    ''' <summary>
    ''' The USP column is hidden when there is no monitoring plan or the plan is simplex. The
    ''' CALTYPE column is shown only when at least one component of any unit, stack or pipe is a flow
    ''' monitor (FLOW) or a fuel flowmeter (GFFM, OFFM).
    ''' </summary>
    Private Sub SetCalColumnVisibilities()
        If mMP Is Nothing Then
            gcCalibrations.Columns(MCONST_CALCOLUMN_USP).Visible = False
            gcCalibrations.Columns(MCONST_CALCOLUMN_CALTYPE).Visible = False
        Else
            Dim caltype_visible As Boolean = False
            gcCalibrations.Columns(MCONST_CALCOLUMN_USP).Visible = Not mMP.IsSimplex_
            For Each uspt As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe In mMP.UnitsStacksPipes_
                For Each c As Lantarel.Breeze.XmlMonPlan.ComponentData In uspt.ComponentData
                    If c.ComponentTypeCode = XmlMonPlan.ComponentTypeCodeType.FLOW Or c.ComponentTypeCode = XmlMonPlan.ComponentTypeCodeType.GFFM Or c.ComponentTypeCode = XmlMonPlan.ComponentTypeCodeType.OFFM Then
                        caltype_visible = True
                        Exit For
                    End If
                Next
                If caltype_visible Then Exit For
            Next
            gcCalibrations.Columns(MCONST_CALCOLUMN_CALTYPE).Visible = caltype_visible
        End If

        ' Duplicate column visibility comes from the grid data, not the plan. A column is shown
        ' only when some row's cell holds True; Nothing and False both count as absent here.
        Dim has_zero_dup As Boolean = False
        Dim has_span_dup As Boolean = False
        For Each dr As Xceed.Grid.DataRow In gcCalibrations.DataRows
            If dr.Cells(MCONST_CALCOLUMN_ZERODUP).Value IsNot Nothing Then has_zero_dup = has_zero_dup OrElse CBool(dr.Cells(MCONST_CALCOLUMN_ZERODUP).Value)
            If dr.Cells(MCONST_CALCOLUMN_SPANDUP).Value IsNot Nothing Then has_span_dup = has_span_dup OrElse CBool(dr.Cells(MCONST_CALCOLUMN_SPANDUP).Value)
            ' Both flags can only turn True, so the scan stops as soon as both are set.
            If has_zero_dup AndAlso has_span_dup Then Exit For
        Next

        gcCalibrations.Columns(MCONST_CALCOLUMN_ZERODUP).Visible = has_zero_dup
        gcCalibrations.Columns(MCONST_CALCOLUMN_SPANDUP).Visible = has_span_dup

        ' The delete button and the duplicates filter entry follow the same flags. The Contains
        ' checks keep the entry from being added twice, or removed when it is not there.
        If has_zero_dup OrElse has_span_dup Then
            ButtonDeleteDuplicate.Visible = True
            If Not cboSelectedRowFilter.Items.Contains(MCONST_ROWSELECT_DUPLICATES) Then cboSelectedRowFilter.Items.Add(MCONST_ROWSELECT_DUPLICATES)
        Else
            ButtonDeleteDuplicate.Visible = False
            If cboSelectedRowFilter.Items.Contains(MCONST_ROWSELECT_DUPLICATES) Then cboSelectedRowFilter.Items.Remove(MCONST_ROWSELECT_DUPLICATES)
        End If
    End Sub

#End Region


#Region "Conflicts"

    Private Sub buttonNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonNext.Click
        FindNextConflict(True)
    End Sub

    Private Sub buttonPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPrevious.Click
        FindPreviousConflict(True)
    End Sub

    ''' <summary>
    ''' Returns the position of the current row in the given list, or -1 when no row in it is
    ''' current. With -1, the forward search starts at index 0, and the backward loop runs from -2
    ''' to 0 with Step -1, so it runs zero times.
    ''' </summary>
    Private Function GetSortedIndexOfCurrentRow(ByVal sortedDataRows As Xceed.Grid.Collections.ReadOnlyDataRowList) As Integer
        For i As Integer = 0 To sortedDataRows.Count - 1
            If sortedDataRows(i).IsCurrent Then
                Return i
            End If
        Next

        Return -1
    End Function

    Private Sub FindNextConflict(ByVal allowMsgBox As Boolean)
        ' Navigation works on the grid's sorted row list rather than on DataRows, so "next" and
        ' "previous" follow that order, not insertion order.
        Dim sortedDataRows As Xceed.Grid.Collections.ReadOnlyDataRowList = gcCalibrations.GetSortedDataRows(False)

        Dim currentIndex As Integer = GetSortedIndexOfCurrentRow(sortedDataRows)

        ' Forward search for next row with conflicts
        Dim foundOne As Boolean
        ' The current row itself is never tested. Example: current at index 3 of 10 rows, so
        ' indexes 4 through 9 are tried in order and the first match wins.
        For i As Integer = currentIndex + 1 To sortedDataRows.Count - 1
            foundOne = FindNextConflict_SelectOneConflictRow(sortedDataRows(i))
            If foundOne Then Exit For
        Next

        ' Not found? Show message box if allowed
        If Not foundOne Then
            If allowMsgBox Then
                ' The click handlers pass True. Passing False allows a silent search, where the
                ' caller only sees that nothing moved.
                MsgBox("There are no conflicts beyond this point.", MsgBoxStyle.Information, Application.ProductName)
            End If
        End If
    End Sub

    Private Sub FindPreviousConflict(ByVal allowMsgBox As Boolean)
        Dim sortedDataRows As Xceed.Grid.Collections.ReadOnlyDataRowList = gcCalibrations.GetSortedDataRows(False)

        Dim currentIndex As Integer = GetSortedIndexOfCurrentRow(sortedDataRows)

        ' Backwards search for previous row with conflicts
        Dim foundOne As Boolean
        ' Example: current at index 3, so indexes 2, 1 and 0 are tried. If no row is current,
        ' nothing is tried and the message appears.
        For i As Integer = currentIndex - 1 To 0 Step -1
            ' The same helper serves both directions. It tests one row and, on a match, selects
            ' it; it does no searching of its own.
            foundOne = FindNextConflict_SelectOneConflictRow(sortedDataRows(i))
            If foundOne Then Exit For
        Next

        ' Not found? Show message box if allowed
        If Not foundOne Then
            If allowMsgBox Then
                MsgBox("There are no conflicts above this point.", MsgBoxStyle.Information, Application.ProductName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A row counts as a hit only when it is visible, carries a CalibrationRowTag, and has a
    ''' conflict of a severity whose toggle button is checked. Rows hidden by the filters are
    ''' skipped, and unchecking all three toggles makes every search fail.
    ''' </summary>
    Private Function FindNextConflict_SelectOneConflictRow(ByVal row As Xceed.Grid.DataRow) As Boolean
        Dim tag As CalibrationRowTag = TryCast(row.Tag, CalibrationRowTag)
        If tag Is Nothing Then Return False

        If row.Visible Then
            If ((tag.HasSeriousConflicts AndAlso ButtonShowSeriousConflicts.Checked) OrElse _
                (tag.HasWarningConflicts AndAlso ButtonShowWarningConflicts.Checked) OrElse _
                (tag.HasInfoConflicts AndAlso ButtonShowInfoConflicts.Checked)) Then

                ' Clearing first leaves the found row as the only selected row, instead of adding
                ' it to an earlier selection.
                gcCalibrations.SelectedRows.Clear()

                If row.CanBeSelected Then row.IsSelected = True
                ' Making the row current moves the conflict-grid sync through
                ' gcCalibrations_CurrentRowChanged, unless IgnoreChanges is raised at the time.
                If row.CanBeCurrent Then gcCalibrations.CurrentRow = row
                row.BringIntoView()

                Return True
            End If
        End If

        Return False
    End Function

    Private Sub ButtonShowSeriousConflicts_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonShowSeriousConflicts.CheckedChanged
        ShowOrHideConflictRows()
    End Sub

    Private Sub ButtonShowWarningConflicts_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonShowWarningConflicts.CheckedChanged
        ShowOrHideConflictRows()
    End Sub

    Private Sub ButtonShowInfoConflicts_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonShowInfoConflicts.CheckedChanged
        ShowOrHideConflictRows()
    End Sub

    Private Sub ShowOrHideConflictRows()
        ' Nothing is filtered when the conflict grid is missing or empty. In that case the
        ' calibration rows are not refiltered either, even under the conflicts row filter.
        If gcConflicts Is Nothing OrElse gcConflicts.DataRows.Count = 0 Then Exit Sub

        UseWaitCursor = True
        IgnoreChanges_Increment()
        gcConflicts.BeginInit()

        Const NONE As Integer = 0

        Dim showSerious As Boolean = ButtonShowSeriousConflicts.Checked
        Dim showWarning As Boolean = ButtonShowWarningConflicts.Checked
        Dim showInfo As Boolean = ButtonShowInfoConflicts.Checked


        ' When all three toggles are checked, every conflict row is shown without reading any
        ' tags.
        If showSerious AndAlso showWarning AndAlso showInfo Then

            For Each dr As Xceed.Grid.DataRow In gcConflicts.DataRows
                dr.Visible = True
            Next

        Else

            For Each dr As Xceed.Grid.DataRow In gcConflicts.DataRows
                Dim tag As ConflictRowTag = TryCast(dr.Tag, ConflictRowTag)
                ' A row with no tag or no conflict keeps severity 0. It is shown only if one of
                ' the Serious, Warning or Info members has the value 0.
                Dim sev As CalConflictSeverity = CType(NONE, CalConflictSeverity)
                If tag IsNot Nothing AndAlso tag.Conflict IsNot Nothing Then
                    sev = tag.Conflict.Severity
                End If

                Dim newVisibility As Boolean
                ' Each conflict has one severity, so exactly one test decides. Example: with only
                ' Warning checked, a Serious conflict's row is hidden and a Warning one is shown.
                If showSerious AndAlso sev = CalConflictSeverity.Serious Then
                    newVisibility = True
                ElseIf showWarning AndAlso sev = CalConflictSeverity.Warning Then
                    newVisibility = True
                ElseIf showInfo AndAlso sev = CalConflictSeverity.Info Then
                    newVisibility = True
                Else
                    newVisibility = False
                End If

                dr.Visible = newVisibility
            Next

        End If

        gcConflicts.EndInit()
        IgnoreChanges_Decrement()

        ' The conflicts row filter for calibrations reads the same toggles, so it is reapplied.
        ' This happens after EndInit and the Decrement here, and the called method raises and
        ' lowers IgnoreChanges itself.
        If cboSelectedRowFilter.Text = MCONST_ROWSELECT_CONFLICTS Then ShowOrHideCalibrationRows()

        ' The nested refilter also clears the wait cursor when it finishes, so this line matters
        ' when no refilter ran.
        UseWaitCursor = False
    End Sub

#End Region


#Region "Calibration Rows Filter"

    Private Sub cboSelectedRowFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSelectedRowFilter.SelectedIndexChanged
        ShowOrHideCalibrationRows()
    End Sub

    Private Sub cboSelectedComponentFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSelectedComponentFilter.SelectedIndexChanged
        ShowOrHideCalibrationRows()
    End Sub

    ''' <summary>
    ''' Return TRUE if given dr is set/matched/whatever
    ''' filter-wise according to the input parameters.
    ''' </summary>
    Private Function DoesRowMatchUSPCIDSpan(ByVal dr As Xceed.Grid.DataRow, _
                                            ByVal uspFilter As String, _
                                            ByVal cidFilter As String, _
                                            ByVal scaleFilter As String) As Boolean

        Dim rval As Boolean = True
        Dim value As Object = Nothing

        ' When all three filters are empty, no cell is read and every row passes.
        If String.IsNullOrEmpty(uspFilter) AndAlso _
           String.IsNullOrEmpty(cidFilter) AndAlso _
           String.IsNullOrEmpty(scaleFilter) Then

            'No USP/CID/Span filter
            Return True
        End If


        ' Each filter applies only when it is non-empty and only while the earlier ones matched.
        ' The cell's ToString must equal the filter exactly, case included. A cell holding Nothing
        ' fails any non-empty filter.
        If Not String.IsNullOrEmpty(uspFilter) Then
            value = dr.Cells(MCONST_CALCOLUMN_USP).Value
            rval = (value IsNot Nothing AndAlso value.ToString() = uspFilter)
        End If

        If rval AndAlso Not String.IsNullOrEmpty(cidFilter) Then
            value = dr.Cells(MCONST_CALCOLUMN_CID).Value
            rval = (value IsNot Nothing AndAlso value.ToString() = cidFilter)
        End If

        If rval AndAlso Not String.IsNullOrEmpty(scaleFilter) Then
            value = dr.Cells(MCONST_CALCOLUMN_SCALE).Value
            rval = (value IsNot Nothing AndAlso value.ToString() = scaleFilter)
        End If

        Return rval

    End Function


    Private Sub ShowOrHideCalibrationRows()
        ' Nothing to filter when the grid is missing or empty. In that case the wait cursor and
        ' the counter are left untouched.
        If gcCalibrations Is Nothing OrElse gcCalibrations.DataRows.Count = 0 Then Exit Sub

        UseWaitCursor = True
        IgnoreChanges_Increment()
        gcCalibrations.BeginInit()


        Dim uspFilter As String = ""
        Dim cidFilter As String = ""
        Dim scaleFilter As String = ""
        Dim parts() As String = Nothing


        ' Component filter text is split on single spaces. With four parts, part 0 is the USP
        ' filter, part 2 the CID filter and part 3 the scale; any other count is read as CID in
        ' part 1 and scale in part 2, with no USP filter. Example: "a b c d/L" gives USP "a", CID
        ' "c" and scale "L". "/L" is checked before "/H", and text with neither leaves the scale
        ' unfiltered.
        If cboSelectedComponentFilter.Text <> MCONST_ROWSELECT_ALLCOMPS Then
            parts = cboSelectedComponentFilter.Text.Split(" "c)
            If parts.Length = 4 Then
                uspFilter = parts(0)
                cidFilter = parts(2)
                If parts(3).Contains("/L") Then
                    scaleFilter = "L"
                ElseIf parts(3).Contains("/H") Then
                    scaleFilter = "H"
                End If
            Else ' (Else must be length 3)
                cidFilter = parts(1)
                If parts(2).Contains("/L") Then
                    scaleFilter = "L"
                ElseIf parts(2).Contains("/H") Then
                    scaleFilter = "H"
                End If
            End If
        End If


        ' The row filter is an exact text match against the constants. Any other entry, such as
        ' the all-rows choice, falls to the last branch, which applies only the component filter.
        Dim selectedRowFilter As String = cboSelectedRowFilter.Text

        If selectedRowFilter = MCONST_ROWSELECT_ONLINE Then

            Dim selectedValue As Boolean = False
            Dim currentValue As Object = Nothing
            For Each dr As Xceed.Grid.DataRow In gcCalibrations.DataRows
                currentValue = dr.Cells(MCONST_CALCOLUMN_ONLINE).Value
                ' An empty ONLINE cell counts as online, while the offline branch needs an
                ' explicit False. A row with Nothing there therefore appears under the online
                ' filter and never under the offline one.
                selectedValue = ((currentValue Is Nothing) OrElse (CBool(currentValue) = True))

                selectedValue = selectedValue AndAlso DoesRowMatchUSPCIDSpan(dr, uspFilter, cidFilter, scaleFilter)

                dr.Visible = selectedValue
            Next

        ElseIf selectedRowFilter = MCONST_ROWSELECT_OFFLINE Then

            Dim selectedValue As Boolean = False
            Dim currentValue As Object = Nothing
            For Each dr As Xceed.Grid.DataRow In gcCalibrations.DataRows
                currentValue = dr.Cells(MCONST_CALCOLUMN_ONLINE).Value
                selectedValue = ((currentValue IsNot Nothing) AndAlso (CBool(currentValue) = False))

                selectedValue = selectedValue AndAlso DoesRowMatchUSPCIDSpan(dr, uspFilter, cidFilter, scaleFilter)


                dr.Visible = selectedValue
            Next

        ElseIf selectedRowFilter = MCONST_ROWSELECT_CONFLICTS Then

            ' The toggles are read once before the loop. A row is kept when any checked severity
            ' matches one of its conflicts, the same rule FindNextConflict_SelectOneConflictRow
            ' uses.
            Dim selectedValue As Boolean = False
            Dim tag As CalibrationRowTag = Nothing
            Dim showSerious As Boolean = ButtonShowSeriousConflicts.Checked
            Dim showWarning As Boolean = ButtonShowWarningConflicts.Checked
            Dim showInfo As Boolean = ButtonShowInfoConflicts.Checked

            For Each dr As Xceed.Grid.DataRow In gcCalibrations.DataRows
                selectedValue = False
                tag = TryCast(dr.Tag, CalibrationRowTag)
                If tag IsNot Nothing Then
                    If showSerious AndAlso tag.HasSeriousConflicts Then selectedValue = True
                    If showWarning AndAlso tag.HasWarningConflicts Then selectedValue = True
                    If showInfo AndAlso tag.HasInfoConflicts Then selectedValue = True
                End If

                selectedValue = selectedValue AndAlso DoesRowMatchUSPCIDSpan(dr, uspFilter, cidFilter, scaleFilter)

                dr.Visible = selectedValue
            Next

        ElseIf selectedRowFilter = MCONST_ROWSELECT_DUPLICATES Then

            Dim selectedValue As Boolean = False
            For Each dr As Xceed.Grid.DataRow In gcCalibrations.DataRows
                ' Any non-Nothing duplicate cell qualifies, whether True or False. This is looser
                ' than SetCalColumnVisibilities, which counts only True, so a row can be listed
                ' here while its duplicate columns are hidden.
                selectedValue = ((dr.Cells(MCONST_CALCOLUMN_ZERODUP).Value IsNot Nothing) OrElse (dr.Cells(MCONST_CALCOLUMN_SPANDUP).Value IsNot Nothing))

                selectedValue = selectedValue AndAlso DoesRowMatchUSPCIDSpan(dr, uspFilter, cidFilter, scaleFilter)

                dr.Visible = selectedValue
            Next

        Else

            For Each dr As Xceed.Grid.DataRow In gcCalibrations.DataRows
                dr.Visible = DoesRowMatchUSPCIDSpan(dr, uspFilter, cidFilter, scaleFilter)
            Next

        End If


        gcCalibrations.EndInit()
        IgnoreChanges_Decrement()
        UseWaitCursor = False
    End Sub


#End Region


#Region "Grid Current Row Changed"

    Private Sub gcConflicts_CurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gcConflicts.CurrentRowChanged
        ' Setting gcCalibrations.CurrentRow below fires gcCalibrations_CurrentRowChanged. The
        ' raised counter makes that handler exit, so the two handlers cannot bounce changes back
        ' and forth.
        If IgnoreChanges Then Exit Sub

        IgnoreChanges_Increment()

        Dim theRow As Xceed.Grid.Row = gcConflicts.CurrentRow
        Dim tag As ConflictRowTag = TryCast(theRow.Tag, ConflictRowTag)

        ' Only data rows drive the sync. For any other current row, the other grid's selection is
        ' left as it was.
        If TypeOf theRow Is Xceed.Grid.DataRow Then

            ' The old selection is cleared even if the conflict maps to no calibration rows, in
            ' which case nothing ends up selected.
            gcCalibrations.SelectedRows.Clear()

            Dim indexesToSelect As New List(Of Integer)

            If tag IsNot Nothing AndAlso tag.Conflict IsNot Nothing Then

                Dim cc As OneCalConflict = tag.Conflict

                ' The dictionary maps test objects to DataRows indexes, so it must be rebuilt
                ' whenever rows are added, removed or reordered. ContainsKey skips tests that have
                ' no row in the grid.
                If cc.TestSummary IsNot Nothing AndAlso calToGCIndexDict.ContainsKey(cc.TestSummary) Then
                    indexesToSelect.Add(calToGCIndexDict(cc.TestSummary))
                End If

                If cc.DuplicateTests IsNot Nothing Then
                    Dim idx As Integer
                    For Each dupTest As IDailyQAData In cc.DuplicateTests
                        If dupTest IsNot Nothing AndAlso calToGCIndexDict.ContainsKey(dupTest) Then
                            idx = calToGCIndexDict(dupTest)
                            ' Indexes are de-duplicated, so a test that is both the summary and
                            ' one of the duplicates is handled once.
                            If Not indexesToSelect.Contains(idx) Then indexesToSelect.Add(idx)
                        End If
                    Next
                End If

            End If

            Dim dr As Xceed.Grid.DataRow
            ' Every visible match is selected and made current in turn, so the last visible one
            ' ends as the current row. Hidden matches are neither selected nor made current.
            For Each index As Integer In indexesToSelect
                dr = gcCalibrations.DataRows(index)
                If dr.Visible Then
                    If dr.CanBeCurrent Then
                        gcCalibrations.CurrentRow = dr
                        gcCalibrations.CurrentRow.BringIntoView()
                    End If
                    If dr.CanBeSelected Then dr.IsSelected = True
                End If
            Next

        End If

        IgnoreChanges_Decrement()
    End Sub


    Private Sub gcCalibrations_CurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gcCalibrations.CurrentRowChanged
        If IgnoreChanges Then Exit Sub

        ' This is the mirror of gcConflicts_CurrentRowChanged: calibration row to conflict rows,
        ' guarded by the same shared counter.
        IgnoreChanges_Increment()

        Dim theRow As Xceed.Grid.Row = gcCalibrations.CurrentRow
        Dim tag As CalibrationRowTag = TryCast(theRow.Tag, CalibrationRowTag)

        If TypeOf theRow Is Xceed.Grid.DataRow Then

            gcConflicts.SelectedRows.Clear()

            Dim indexesToSelect As New List(Of Integer)

            If tag IsNot Nothing AndAlso tag.Conflicts IsNot Nothing Then

                Dim idx As Integer
                ' A calibration row can carry several conflicts. Each conflict found in
                ' conflictToGCIndexDict adds one conflict-grid index, with repeats dropped.
                For Each cc As OneCalConflict In tag.Conflicts
                    If cc IsNot Nothing AndAlso conflictToGCIndexDict.ContainsKey(cc) Then
                        idx = conflictToGCIndexDict(cc)
                        If Not indexesToSelect.Contains(idx) Then indexesToSelect.Add(idx)
                    End If
                Next

            End If

            Dim dr As Xceed.Grid.DataRow
            ' As in the other handler, the last visible conflict row becomes current, all visible
            ' matches are selected, and rows hidden by the severity toggles are skipped.
            For Each index As Integer In indexesToSelect
                dr = gcConflicts.DataRows(index)
                If dr.Visible Then
                    If dr.CanBeCurrent Then
                        gcConflicts.CurrentRow = dr
                        gcConflicts.CurrentRow.BringIntoView()
                    End If
                    If dr.CanBeSelected Then dr.IsSelected = True
                End If
            Next
        End If

        IgnoreChanges_Decrement()
    End Sub

#End Region

#Region "Tool Tips"

    ''' <summary>
    ''' The tooltip text comes from the cell's CellTag and depends on the three severity toggles. It
    ''' is set on the whole grid control, so only one tip exists at a time. If the sender is not a
    ''' DataCell or the tag is not a CellTag, the tip is cleared.
    ''' </summary>
    Private Sub DataCell_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim theCell As DataCell = DirectCast(sender, DataCell)

            ' A cell without a tag leaves the current tip as it is; DataCell_MouseLeave clears it.
            If theCell.Tag Is Nothing Then Exit Sub
            Dim cellTag As CellTag = DirectCast(theCell.Tag, CellTag)

            ToolTipForGrid.SetToolTip(gcCalibrations, cellTag.GetToolTip(Me.ButtonShowSeriousConflicts.Checked, Me.ButtonShowWarningConflicts.Checked, Me.ButtonShowInfoConflicts.Checked))
        Catch ex As Exception
            ToolTipForGrid.SetToolTip(gcCalibrations, "")
        End Try

    End Sub

    Private Sub DataCell_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        ToolTipForGrid.SetToolTip(gcCalibrations, "")
    End Sub

#End Region


    ''' <summary>
    ''' Decides per column whether an edit may start, and sets e.Cancel to block it. Columns not
    ''' listed in the Select Case stay editable. Any exception also cancels the edit, including one
    ''' raised for a row whose tag is not a CalibrationRowTag.
    ''' </summary>
    Private Sub DataCell_EnteringEdit(ByVal sender As Object, ByVal e As Xceed.Grid.EnteringEditEventArgs)
        Try
            Dim dc As DataCell = TryCast(sender, DataCell)
            Dim tag As CalibrationRowTag = TryCast(dc.ParentRow.Tag, CalibrationRowTag)

            Dim isInterference As Boolean = (tag.Calibration IsNot Nothing AndAlso tag.Calibration.IsInterferenceTest)
            ' This set also includes DP, which the CALTYPE column check in
            ' SetCalColumnVisibilities does not test.
            Dim isFlowComponent As Boolean = (tag.Calibration IsNot Nothing AndAlso tag.Calibration.ComponentType.HasValue AndAlso (tag.Calibration.ComponentType.Value = XmlMonPlan.ComponentTypeCodeType.FLOW OrElse tag.Calibration.ComponentType.Value = XmlMonPlan.ComponentTypeCodeType.GFFM OrElse tag.Calibration.ComponentType.Value = XmlMonPlan.ComponentTypeCodeType.OFFM OrElse tag.Calibration.ComponentType.Value = XmlMonPlan.ComponentTypeCodeType.DP))

            Dim allowEdit As Boolean = True
            Dim warning As String = ""

            Select Case dc.FieldName
                Case MCONST_CALCOLUMN_SPAN
                    If isInterference Then
                        allowEdit = False
                        warning = "This value is not editable for interference checks."
                    End If
                Case MCONST_CALCOLUMN_ZERODUP, MCONST_CALCOLUMN_SPANDUP
                    ' A duplicate flag can be edited only when the cell holds True or False, which
                    ' are the same rows the duplicates filter shows.
                    allowEdit = (dc.Value IsNot Nothing)
                    warning = "Only records with a duplicate injection can be marked for deletion."
                Case MCONST_CALCOLUMN_ZEROREF, MCONST_CALCOLUMN_ZEROTIME
                    allowEdit = (tag.Calibration IsNot Nothing AndAlso tag.Calibration.HasZeroInjectionRecord)
                    warning = "Values for missing calibration injections cannot be edited."
                    ' The interference check runs after the injection-record check and overrides
                    ' both its result and its message, so an interference row is always blocked
                    ' here with the interference text.
                    If isInterference Then
                        allowEdit = False
                        warning = "This value is not editable for interference checks."
                    End If
                Case MCONST_CALCOLUMN_SPANREF, MCONST_CALCOLUMN_SPANTIME
                    allowEdit = (tag.Calibration IsNot Nothing AndAlso tag.Calibration.HasUpscaleInjectionRecord)
                    warning = "Values for missing calibration injections cannot be edited."
                    If isInterference Then
                        allowEdit = False
                        warning = "This value is not editable for interference checks."
                    End If
                Case MCONST_CALCOLUMN_SPANCYL_VENDOR, MCONST_CALCOLUMN_SPANCYL_ID, MCONST_CALCOLUMN_SPANCYL_EXP _
                     , MCONST_CALCOLUMN_SPANCYL_GASTYPE
                    allowEdit = (tag.Calibration IsNot Nothing AndAlso tag.Calibration.HasUpscaleInjectionRecord)
                    warning = "Values for missing calibration injections cannot be edited."
                    ' Interference tests and flow components (FLOW, GFFM, OFFM, DP) both
                    ' block cylinder fields, and both get the flow-component message.
                    If isInterference OrElse isFlowComponent Then
                        allowEdit = False
                        warning = "This value is not editable for flow components."
                    End If
            End Select

            ' Once the user answers Cancel, CalBailOut stays True and later blocked edits are
            ' cancelled without a message. The edit is cancelled whether or not the box is shown.
            If Not allowEdit Then
                If Not CalBailOut Then
                    ' The hint is added after two line breaks, so the box reads: the reason, a
                    ' blank line, then the hint.
                    warning = String.Format("{0}{1}{1}Click Cancel if you do not want to see this message again.", warning, vbNewLine)
                    If MsgBox(warning, MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.Critical, Application.ProductName) = MsgBoxResult.Cancel Then
                        CalBailOut = True
                    End If
                End If
                e.Cancel = True
            End If

        Catch ex As Exception
            ' Any failure in the checks above blocks the edit silently, without the message box.
            e.Cancel = True
        End Try
    End Sub

End Class
