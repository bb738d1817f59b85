' Edits calibration rows in the calibrations grid, exports their conflicts to a text report, and
' saves pending edits. ShowEditorDialog collects the selected rows, runs the CalibrationEditor
' dialog, writes each returned value into the grid cell and records it as a CalEdit in
' mUnsavedEdits, keyed by calibration and field. CID, span and online edits are recorded when
' either the zero or the upscale injection record exists. Zero reference edits need the zero
' record, and upscale reference and cylinder edits need the upscale record. The Save and Rerun
' buttons commit pending control input, then call SaveAllEdits, which routes to a save path chosen
' by mDI.COMVersion. The conflict export writes a boxed header, then the serious and warning
' conflicts of each grid row.
Imports Lantarel.Breeze.ConflictCheck
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common.General

''' <remarks>
''' Notes: this code was based off of allowing editing of the raw calibration records
''' and cloned records.  In later releases, to be backward compatible and simple for users
''' we converted this to have calibration data be stored as two record types.
''' 
''' When a calibration needs to be edited, this code will translate to editing the
''' calibration record type as appropriate. eg. an edit to the CalVal results will
''' require editing values from both the raw calibration record and the cloned (fake) record.
'''  
''' If you make changes to this code, remember the code for making edits needs to 
''' handle editing the calibration values in both record types. 
''' 
''' </remarks>
Partial Friend Class EditorData
    Inherits System.Windows.Forms.UserControl


#Region " EVENTS "

#End Region

#Region " Constants "

    ' Calibrations treegrid columns

#End Region

#Region " Member Variables "

    'last folder user chose to use

#End Region

#Region " Methods - Private GUI "


    Private Sub ShowEditorDialog()

        ' Nothing is selected, so there is nothing to pass to the dialog; the user is told and the
        ' method ends before any dialog is built.
        If gcCalibrations.SelectedRows.Count = 0 Then
            MsgBox("Please select a calibration to edit.", MsgBoxStyle.Information, Application.ProductName)
            Exit Sub
        End If


        Dim selectedCals As New List(Of Lantarel.Breeze.DataImport.IDailyQAData)
        ' The dates are seeded with the extremes so that the first selected calibration replaces
        ' both. Afterwards they hold the earliest and latest RecordTime in the selection, which
        ' the title uses.
        Dim firstDataDate As Date = Date.MaxValue
        Dim lastDataDate As Date = Date.MinValue

        ' Only data rows whose tag carries a calibration are collected. Group or header rows in
        ' the selection are skipped silently, so selectedCals can be empty even when SelectedRows
        ' is not.
        For Each gr As Xceed.Grid.Row In gcCalibrations.SelectedRows
            If TypeOf gr Is Xceed.Grid.DataRow Then
                Dim tag As CalibrationRowTag = TryCast(CType(gr, Xceed.Grid.DataRow).Tag, CalibrationRowTag)
                If tag IsNot Nothing AndAlso tag.Calibration IsNot Nothing Then
                    selectedCals.Add(tag.Calibration)

                    If tag.Calibration.RecordTime < firstDataDate Then firstDataDate = tag.Calibration.RecordTime
                    If tag.Calibration.RecordTime > lastDataDate Then lastDataDate = tag.Calibration.RecordTime

                End If
            End If
        Next

        Dim title As String
        ' Example: one NOX calibration at 2:30 PM on March 5 gives "Daily test summary for NOX at
        ' 03/05 2:30 PM." Several calibrations that all share one RecordTime use the single-time
        ' form, and otherwise the earliest-to-latest range is shown.
        If selectedCals.Count = 1 Then
            title = String.Format("Daily test summary for {0} at {1:MM/dd h:mm tt}.", _
                                  selectedCals(0).ParamName, selectedCals(0).RecordTime)
        Else
            If firstDataDate = lastDataDate Then
                title = String.Format("Selected test summaries at {0:MM/dd h:mm tt}.", firstDataDate)
            Else
                title = String.Format("Selected test summaries from {0:MM/dd h:mm tt} to {1:MM/dd h:mm tt}.", firstDataDate, lastDataDate)
            End If
        End If


        Dim editorDlg As New CalibrationEditor()
        ' The dialog receives mUnsavedEdits along with the calibrations, so it can start from
        ' values already edited but not yet saved.
        editorDlg.PopulateDefaultEntries(selectedCals, mUnsavedEdits, title)
        editorDlg.ShowDialog(Me)
        If editorDlg Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error_, "BUICAL-0012", "Calibration Editor form was unloaded.")
            Exit Sub
        End If

        ' Only Cancel discards the dialog result. Any other DialogResult falls through and the
        ' dialog's changes are applied.
        Select Case editorDlg.DialogResult
            Case System.Windows.Forms.DialogResult.Cancel
                'No changes requested, exit form
                editorDlg.Dispose()
                Exit Sub
            Case Else
                'Changes were to be saved, continue on
        End Select

        'Get changes
        Dim editFields As CalibrationEditor.CalibrationFieldEdits = editorDlg.GetChanges()
        editorDlg.Dispose()
        ' The dialog is already disposed at this point. An empty or missing change set ends the
        ' method without touching the grid.
        If editFields Is Nothing OrElse editFields.Count = 0 Then
            editorDlg = Nothing
            Exit Sub
        End If


        Dim cell As Xceed.Grid.Cell = Nothing
        Dim rw As Xceed.Grid.DataRow = Nothing

        Dim newValueString As String = Nothing
        Dim origOrdinalValue As Object = Nothing

        Dim unsavedEd As CalEdit = Nothing

        ' This is reassigned for every calibration, because the fields that may be edited depend
        ' on each row's component type.
        Dim availEditableFlds As Generic.List(Of CalibrationEditor.CalibrationFieldEdits.CalEditField)

        'Loop thru the selected calibrations updating the cell values
        For Each calData As IDailyQAData In selectedCals

            'Which edit fields are allowed for this data row?
            availEditableFlds = Nothing
            ' A calibration with no component type, or one whose type has no entry in
            ' mAllowedEditsByComponentType, gets the fallback list below.
            If calData.ComponentType.HasValue Then
                If mAllowedEditsByComponentType.ContainsKey(calData.ComponentType.Value) Then
                    availEditableFlds = mAllowedEditsByComponentType(calData.ComponentType.Value)
                End If
            End If
            ' The fallback indexes the CO2 entry directly, so mAllowedEditsByComponentType must
            ' always contain a CO2 key or this line throws.
            If availEditableFlds Is Nothing Then
                'Default to only CID editable for unrecognized/unallowed component type
                availEditableFlds = mAllowedEditsByComponentType(ComponentTypeCodeType.CO2)
            End If

            ' calToGCIndexDict must map every selected calibration to its grid row index.
            ' BeginEdit here is paired with EndEdit at the bottom of the loop, so all cell changes
            ' for one row are applied as one row edit.
            rw = gcCalibrations.DataRows(calToGCIndexDict(calData))
            rw.BeginEdit()

            'Process CID
            If editFields.ContainsEdit(CalibrationEditor.CalibrationFieldEdits.CalEditField.CID) AndAlso _
               availEditableFlds.Contains(CalibrationEditor.CalibrationFieldEdits.CalEditField.CID) Then
                cell = rw.Cells(MCONST_CALCOLUMN_CID)

                ' An open in-cell editor is closed before the value is set from code, so the
                ' editor cannot hold a separate pending value for the cell.
                If cell.IsBeingEdited Then
                    cell.LeaveEdit(False)
                End If

                newValueString = editFields.Item(CalibrationEditor.CalibrationFieldEdits.CalEditField.CID)
                origOrdinalValue = cell.Value
                ' A blank cell is treated as an empty string so the text comparison below works.
                ' An empty new CID on a blank cell is then not counted as a change.
                If origOrdinalValue Is Nothing Then origOrdinalValue = ""

                If newValueString <> origOrdinalValue.ToString() Then

                    cell.Value = newValueString

                    MarkCellEdited(cell)

                    ' CID belongs to both record types, so the edit is recorded when either record
                    ' exists. Both blocks look up the same calibration and field key, so when both
                    ' records exist the second block finds the entry made by the first and sets
                    ' the same value again.
                    If calData.HasZeroInjectionRecord Then
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.CID) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.CID)
                        Else
                            unsavedEd = New CalEdit(CalEditField.CID)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newValueString
                    End If

                    If calData.HasUpscaleInjectionRecord Then
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.CID) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.CID)
                        Else
                            unsavedEd = New CalEdit(CalEditField.CID)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newValueString
                    End If

                End If

            End If


            'Process Instrument Span
            If editFields.ContainsEdit(CalibrationEditor.CalibrationFieldEdits.CalEditField.InstrumentSpan) AndAlso _
               availEditableFlds.Contains(CalibrationEditor.CalibrationFieldEdits.CalEditField.InstrumentSpan) Then
                cell = rw.Cells(MCONST_CALCOLUMN_SPAN)

                If cell.IsBeingEdited Then
                    cell.LeaveEdit(False)
                End If

                newValueString = editFields.Item(CalibrationEditor.CalibrationFieldEdits.CalEditField.InstrumentSpan)
                origOrdinalValue = cell.Value

                Dim newDecimal As Decimal
                ' Under VB precedence this reads: the new text parses AND ((the cell is numeric
                ' AND its value differs) OR the cell is empty). Example: a cell holding 100 with
                ' new text "100.0" parses to an equal value and is skipped. Text "abc" fails to
                ' parse and is skipped. Any parsable text is applied to an empty cell.
                If Decimal.TryParse(newValueString, newDecimal) AndAlso _
                   (IsNumeric(origOrdinalValue) AndAlso Not newDecimal = CDec(origOrdinalValue) OrElse origOrdinalValue Is Nothing) Then

                    ' The cell receives the parsed Decimal, not the raw text, so the grid and the
                    ' stored CalEdit hold the same typed value.
                    cell.Value = newDecimal

                    MarkCellEdited(cell)

                    ' Instrument span is handled like CID. It is recorded when either the zero or
                    ' the upscale injection record exists.
                    If calData.HasZeroInjectionRecord Then
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.InstrumentSpan) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.InstrumentSpan)
                        Else
                            unsavedEd = New CalEdit(CalEditField.InstrumentSpan)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newDecimal
                    End If

                    If calData.HasUpscaleInjectionRecord Then
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.InstrumentSpan) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.InstrumentSpan)
                        Else
                            unsavedEd = New CalEdit(CalEditField.InstrumentSpan)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newDecimal
                    End If

                End If

            End If

            'Process Online
            If editFields.ContainsEdit(CalibrationEditor.CalibrationFieldEdits.CalEditField.Online) AndAlso _
               availEditableFlds.Contains(CalibrationEditor.CalibrationFieldEdits.CalEditField.Online) Then
                cell = rw.Cells(MCONST_CALCOLUMN_ONLINE)

                If cell.IsBeingEdited Then
                    cell.LeaveEdit(False)
                End If

                newValueString = editFields.Item(CalibrationEditor.CalibrationFieldEdits.CalEditField.Online)
                origOrdinalValue = cell.Value

                Dim newBoolean As Boolean
                ' This uses the same parse-and-differ test as the decimal fields, but
                ' Boolean.TryParse only accepts the words True or False, in any letter case. Text
                ' such as "1" or "yes" fails and the field is left alone.
                If Boolean.TryParse(newValueString, newBoolean) AndAlso _
                   (IsNumeric(origOrdinalValue) AndAlso Not newBoolean = CBool(origOrdinalValue) OrElse origOrdinalValue Is Nothing) Then

                    cell.Value = newBoolean

                    MarkCellEdited(cell)

                    ' The online flag is recorded when either injection record exists, like CID
                    ' and span.
                    If calData.HasZeroInjectionRecord Then
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.Online) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.Online)
                        Else
                            unsavedEd = New CalEdit(CalEditField.Online)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newBoolean
                    End If

                    If calData.HasUpscaleInjectionRecord Then
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.Online) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.Online)
                        Else
                            unsavedEd = New CalEdit(CalEditField.Online)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newBoolean
                    End If

                End If

            End If

            'Process Zero Reference
            If editFields.ContainsEdit(CalibrationEditor.CalibrationFieldEdits.CalEditField.ZeroReference) AndAlso _
             availEditableFlds.Contains(CalibrationEditor.CalibrationFieldEdits.CalEditField.ZeroReference) Then
                ' The zero reference column is updated for any calibration whose component type
                ' allows the field. The pending edit below, however, is stored only when a zero
                ' injection record exists.
                cell = rw.Cells(MCONST_CALCOLUMN_ZEROREF)

                If cell.IsBeingEdited Then
                    cell.LeaveEdit(False)
                End If

                newValueString = editFields.Item(CalibrationEditor.CalibrationFieldEdits.CalEditField.ZeroReference)
                origOrdinalValue = cell.Value

                Dim newDecimal As Decimal
                If Decimal.TryParse(newValueString, newDecimal) AndAlso _
                   (IsNumeric(origOrdinalValue) AndAlso Not newDecimal = CDec(origOrdinalValue) OrElse origOrdinalValue Is Nothing) Then

                    cell.Value = newDecimal

                    MarkCellEdited(cell)

                    If calData.HasZeroInjectionRecord Then
                        ' The grid field ZeroReference is stored under the differently named
                        ' CalEditField.Zero_ReferenceValue, which is the key the save side sees.
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.Zero_ReferenceValue) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.Zero_ReferenceValue)
                        Else
                            unsavedEd = New CalEdit(CalEditField.Zero_ReferenceValue)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newDecimal
                    End If

                End If

            End If

            'Process Upscale Reference
            If editFields.ContainsEdit(CalibrationEditor.CalibrationFieldEdits.CalEditField.UpscaleReference) AndAlso _
               availEditableFlds.Contains(CalibrationEditor.CalibrationFieldEdits.CalEditField.UpscaleReference) Then
                ' This is the upscale counterpart of the zero reference block. It writes the span
                ' reference column and stores the edit only when an upscale injection record
                ' exists.
                cell = rw.Cells(MCONST_CALCOLUMN_SPANREF)

                If cell.IsBeingEdited Then
                    cell.LeaveEdit(False)
                End If

                newValueString = editFields.Item(CalibrationEditor.CalibrationFieldEdits.CalEditField.UpscaleReference)
                origOrdinalValue = cell.Value

                Dim newDecimal As Decimal
                If Decimal.TryParse(newValueString, newDecimal) AndAlso _
                   (IsNumeric(origOrdinalValue) AndAlso Not newDecimal = CDec(origOrdinalValue) OrElse origOrdinalValue Is Nothing) Then

                    cell.Value = newDecimal

                    MarkCellEdited(cell)

                    If calData.HasUpscaleInjectionRecord Then
                        ' The grid field UpscaleReference is stored under
                        ' CalEditField.Upscale_ReferenceValue.
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.Upscale_ReferenceValue) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.Upscale_ReferenceValue)
                        Else
                            unsavedEd = New CalEdit(CalEditField.Upscale_ReferenceValue)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newDecimal
                    End If

                End If

            End If

            'Process Cylinder Vendor
            If editFields.ContainsEdit(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderVender) AndAlso _
               availEditableFlds.Contains(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderVender) Then
                cell = rw.Cells(MCONST_CALCOLUMN_SPANCYL_VENDOR)

                If cell.IsBeingEdited Then
                    cell.LeaveEdit(False)
                End If

                newValueString = editFields.Item(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderVender)
                origOrdinalValue = cell.Value
                If origOrdinalValue Is Nothing Then origOrdinalValue = ""

                If newValueString <> origOrdinalValue.ToString() Then

                    cell.Value = newValueString

                    MarkCellEdited(cell)

                    ' Cylinder data exists only on the upscale injection, so a calibration with
                    ' only a zero record gets the grid change but no pending edit.
                    If calData.HasUpscaleInjectionRecord Then
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.CylinderVendor) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.CylinderVendor)
                        Else
                            unsavedEd = New CalEdit(CalEditField.CylinderVendor)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newValueString
                    End If

                End If

            End If

            'Process Cylinder ID
            If editFields.ContainsEdit(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderID) AndAlso _
               availEditableFlds.Contains(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderID) Then
                cell = rw.Cells(MCONST_CALCOLUMN_SPANCYL_ID)

                If cell.IsBeingEdited Then
                    cell.LeaveEdit(False)
                End If

                newValueString = editFields.Item(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderID)
                origOrdinalValue = cell.Value
                ' This uses the same null-to-empty text comparison as CID, so an empty new ID on a
                ' blank cell is not counted as a change.
                If origOrdinalValue Is Nothing Then origOrdinalValue = ""

                If newValueString <> origOrdinalValue.ToString() Then

                    cell.Value = newValueString

                    MarkCellEdited(cell)

                    If calData.HasUpscaleInjectionRecord Then
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.CylinderID) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.CylinderID)
                        Else
                            unsavedEd = New CalEdit(CalEditField.CylinderID)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newValueString
                    End If

                End If

            End If

            'Process Cylinder Gas Type Code
            If editFields.ContainsEdit(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderGasCode) AndAlso _
               availEditableFlds.Contains(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderGasCode) Then
                cell = rw.Cells(MCONST_CALCOLUMN_SPANCYL_GASTYPE)

                If cell.IsBeingEdited Then
                    cell.LeaveEdit(False)
                End If

                newValueString = editFields.Item(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderGasCode)
                origOrdinalValue = cell.Value
                If origOrdinalValue Is Nothing Then origOrdinalValue = ""

                If newValueString <> origOrdinalValue.ToString() Then

                    cell.Value = newValueString

                    MarkCellEdited(cell)

                    ' The gas type code edit is stored only with an upscale injection record, like
                    ' the other cylinder fields.
                    If calData.HasUpscaleInjectionRecord Then
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.CylinderGasTypeCode) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.CylinderGasTypeCode)
                        Else
                            unsavedEd = New CalEdit(CalEditField.CylinderGasTypeCode)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        unsavedEd.NewValue = newValueString
                    End If

                End If

            End If

            'Process Cylinder ExpirationDate
            Dim newDateTime As Date
            If editFields.ContainsEdit(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderExpiration) AndAlso _
               availEditableFlds.Contains(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderExpiration) Then
                cell = rw.Cells(MCONST_CALCOLUMN_SPANCYL_EXP)

                If cell.IsBeingEdited Then
                    cell.LeaveEdit(False)
                End If

                newValueString = editFields.Item(CalibrationEditor.CalibrationFieldEdits.CalEditField.CylinderExpiration)
                origOrdinalValue = cell.Value

                ' Precedence makes an empty new value pass on its own: empty OR (parses AND (cell
                ' is a date that differs, OR cell is empty)). Clearing the expiration is therefore
                ' applied even when the cell is already blank. A non-empty value must parse and
                ' differ to be applied.
                If String.IsNullOrEmpty(newValueString) OrElse _
                    Date.TryParse(newValueString, newDateTime) AndAlso _
                    (IsDate(origOrdinalValue) AndAlso Not newDateTime = CDate(origOrdinalValue) OrElse origOrdinalValue Is Nothing) Then

                    ' An empty entry clears the cell to Nothing rather than storing a default
                    ' date.
                    If String.IsNullOrEmpty(newValueString) Then
                        cell.Value = Nothing
                    Else
                        cell.Value = newDateTime
                    End If

                    MarkCellEdited(cell)

                    If calData.HasUpscaleInjectionRecord Then
                        If mUnsavedEdits.ContainsEdit(calData, CalEditField.CylinderExpiration) Then
                            unsavedEd = mUnsavedEdits.Item(calData, CalEditField.CylinderExpiration)
                        Else
                            unsavedEd = New CalEdit(CalEditField.CylinderExpiration)
                            mUnsavedEdits.Add(calData, unsavedEd)
                        End If
                        ' The pending edit mirrors the cell. Nothing means the expiration is
                        ' cleared, otherwise the parsed date is stored.
                        If String.IsNullOrEmpty(newValueString) Then
                            unsavedEd.NewValue = Nothing
                        Else
                            unsavedEd.NewValue = newDateTime
                        End If
                    End If

                End If

            End If

            ' This closes the row edit opened before the field blocks, so every cell change for
            ' this calibration is committed together.
            rw.EndEdit()

        Next

        editorDlg = Nothing

    End Sub

    Private Sub ButtonSaveConflicts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSaveConflicts.Click

        Dim filename As String = Nothing

        Try
            ' The dialog opens in the folder used last time and suggests a fixed file name, which
            ' the user can change.
            SaveConflictsFileDialog.InitialDirectory = mWorkFolder
            SaveConflictsFileDialog.FileName = "Conflicts-Calibration.txt"

            If SaveConflictsFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                filename = SaveConflictsFileDialog.FileName

                ' The file is written only after the user confirms with OK. Any failure while
                ' writing is handled by the Catch below.
                WriteConflictsToFile(filename)

                'remember folder user chose to use
                If IO.File.Exists(filename) Then
                    ' The folder is remembered only when the file now exists, so a failed or empty
                    ' write leaves mWorkFolder as it was.
                    mWorkFolder = IO.Directory.GetParent(filename).FullName
                End If
            End If

        Catch ex As Exception
            ' The error is both raised as a message and shown to the user. filename is still
            ' Nothing if the failure came before the dialog returned OK.
            MessageRaising.RaiseMessage(SeverityLevel.Error_, "BUICAL-0013", "Can't save conflicts to file.",
                                        New String() {ex.Message, "File=" & filename})
            MsgBox("Can't save conflicts to file. " & ex.Message, _
                   MsgBoxStyle.Information, Application.ProductName)
        End Try


    End Sub

    Private Sub WriteConflictsToFile(ByVal filename As String)

        ' CreateText creates the file, replacing any existing one, so each export starts from an
        ' empty file.
        Dim sw As IO.StreamWriter = IO.File.CreateText(filename)

        WriteConflictsToFile_Header(sw)

        For Each gridrow As Xceed.Grid.DataRow In gcCalibrations.DataRows
            Dim tag As CalibrationRowTag = TryCast(gridrow.Tag, CalibrationRowTag)
            Dim calData As IDailyQAData = Nothing
            Dim conflicts As CalConflictList = Nothing
            ' A row without a CalibrationRowTag keeps both values as Nothing and is skipped by the
            ' check below.
            If tag IsNot Nothing Then
                calData = tag.Calibration
                conflicts = tag.Conflicts
            End If


            If calData IsNot Nothing AndAlso conflicts IsNot Nothing Then

                ' Only rows with at least one serious or warning conflict get a block. Info-only
                ' rows are left out, which matches the header's note that info conflicts are not
                ' shown.
                If conflicts.CountOfSerious > 0 OrElse _
                 conflicts.CountOfWarnings > 0 Then 'added 7/23/2015 to show only error and warnings not info.

                    Dim calRecId As String = ""

                    ' Each block starts with the record time, parameter and CID. Example: 2:30 PM
                    ' on 2015-03-05 for NOX with CID 101 prints "2015/03/05 02:30 PM --NOX 101--
                    ' ", since hh pads the hour to two digits.
                    sw.WriteLine(String.Format("{0:yyyy/MM/dd hh:mm tt} --{1} {2}-- {3}", _
                                calData.RecordTime, calData.ParamName, calData.CID, calRecId))

                    For Each onec As OneCalConflict In conflicts
                        ' Serious conflicts are flagged with a leading " ** " and warnings are
                        ' indented to the same width. Any other severity is not written.
                        Select Case onec.Severity
                            Case CalConflictSeverity.Serious : sw.WriteLine(" ** " & onec.Desc)
                            Case CalConflictSeverity.Warning : sw.WriteLine("    " & onec.Desc)
                        End Select
                    Next

                    ' A blank line separates one calibration's block from the next.
                    sw.WriteLine()
                End If
            End If

        Next
        sw.WriteLine()
        ' The closing marker is written even when no row had conflicts, so the reader can tell the
        ' list is complete.
        sw.WriteLine("--END OF LIST--")

        ' Closing the writer flushes the buffered text to disk. Until this line the file may be
        ' empty or partial.
        sw.Close()
        sw = Nothing

    End Sub

    Private Sub WriteConflictsToFile_Header(ByVal sw As IO.StreamWriter)

        'Count msg lines and figure out longest length while doing so
        Dim msgLines(7 - 1) As String

        ' There are seven header lines. They are collected first so the widest one can set the
        ' width of the star box.
        msgLines(0) = String.Format("{0} - Calibration Conflicts", Application.ProductName)

        Dim txt As String = ""
        ' The label is singular for a simplex plan and plural otherwise. The loop then joins every
        ' ID but the last with ", ".
        If mMP.IsSimplex_() Then
            txt = "Unit: "
        Else
            txt = "Units/Stacks/Pipes: "
        End If
        For i As Integer = 0 To mMP.UnitsStacksPipes_.Length - 2
            txt &= mMP.UnitsStacksPipes_(i).ID_ & ", "
        Next
        ' This indexes the last entry directly, so UnitsStacksPipes_ must hold at least one entry.
        ' Example: IDs CS1, 1 and 2 give "Units/Stacks/Pipes: CS1, 1, 2".
        txt &= mMP.UnitsStacksPipes_(mMP.UnitsStacksPipes_.Length - 1).ID_

        msgLines(1) = String.Format("  ORIS {0} ({1})  ", mMP.ORISCode, txt)
        msgLines(2) = String.Format(" Generated {0} ", Date.Now().ToString)
        msgLines(3) = ""
        ' The header counts come from mConflicts, the overall conflict totals, while the body
        ' lists conflicts from each grid row's tag.
        msgLines(4) = String.Format("{0} serious conflicts", mConflicts.CountOfSerious)
        msgLines(5) = String.Format("{0} warning conflicts", mConflicts.CountOfWarnings)
        msgLines(6) = String.Format("{0} info conflicts (not shown)", mConflicts.CountOfInfo)

        Dim longestMsgLine As Integer = 0
        For i As Integer = 0 To msgLines.Length - 1
            If msgLines(i) IsNot Nothing AndAlso msgLines(i).Length > longestMsgLine Then
                longestMsgLine = msgLines(i).Length
            End If
        Next i

        ' The width is the longest line plus 6, for the "** " prefix and the " **" suffix.
        ' Example: a longest line of 40 characters gives 46 stars, and each padded body line is
        ' also 46 characters wide.
        Dim stars As String = New String("*"c, longestMsgLine + 6)

        sw.WriteLine(stars)
        For i As Integer = 0 To msgLines.Length - 1
            sw.Write("** ")
            sw.Write(msgLines(i).PadRight(longestMsgLine))
            sw.WriteLine(" **")
        Next
        sw.WriteLine(stars)

        sw.WriteLine("NOTE:  all dates/times are standard time; the DAHS is not allowed to use daylight savings time.")
        sw.WriteLine()
    End Sub

    Private Sub ButtonRerun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRerun.Click
        ' ValidateChildren commits any value still being typed into a control before the pending
        ' edits are checked.
        Me.ValidateChildren()
        Dim cancel As Boolean
        ' With askUserFirst set to True the user may choose Cancel. In that case no recheck is
        ' raised. Answering No discards the edits and still triggers the recheck.
        SaveAllEdits(True, cancel)
        If Not cancel Then RaiseEvent RecheckConflictsClicked(Me, New EventArgs())
    End Sub

    Private Sub ButtonSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSave.Click
        Me.ValidateChildren()
        Dim cancel As Boolean
        ' Save does not prompt, so cancel never becomes True here and its value is ignored.
        SaveAllEdits(False, cancel)
    End Sub

    ''' <summary>
    ''' Saves the entries in the mUnsaveEdits database
    ''' </summary>
    ''' <param name="askUserFirst">If True, puts up a pop-up dlg asking the user if they want to save their unsaved edits.</param>
    Private Sub SaveAllEdits(Optional ByVal askUserFirst As Boolean = False, Optional ByRef cancel As Boolean = False)

        cancel = False

        ' With no pending edits the method does nothing and cancel stays False.
        If mUnsavedEdits.HasEdits() Then

            If askUserFirst Then
                Dim res As MsgBoxResult = MsgBox("Do you want to save your changes?", _
                                                 MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNoCancel, _
                                                 Application.ProductName)
                If res = MsgBoxResult.Cancel Then
                    cancel = True
                    Exit Sub
                ElseIf res = MsgBoxResult.No Then
                    ' Answering No throws away every pending edit without saving. The grid cells
                    ' keep their edited values and styling.
                    mUnsavedEdits.Clear()
                    Exit Sub
                End If
            End If

            Me.UseWaitCursor = True
            ' The IgnoreChanges increment and decrement bracket the save and must stay paired.
            Me.IgnoreChanges_Increment()

            Dim saveSucceeded As Boolean = SaveCalEdits()

            Me.IgnoreChanges_Decrement()
            Me.UseWaitCursor = False
            ' A failed save only warns the user. Pending edits are not cleared here.
            If Not saveSucceeded Then
                MsgBox("Some records may not have been saved.", MsgBoxStyle.OkOnly, Application.ProductName)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows an unsaved change in a cell: bold text in mEditedColor. A cell already bold keeps
    ''' its font.
    ''' </summary>
    Private Sub MarkCellEdited(ByVal cell As Xceed.Grid.Cell)
        cell.ForeColor = mEditedColor
        ' The Font(prototype, style) constructor replaces the whole style with Bold, so an italic
        ' or underlined cell loses those styles when it is marked.
        If Not cell.Font.Bold Then cell.Font = New Drawing.Font(cell.Font, FontStyle.Bold)
    End Sub

    Private Function SaveCalEdits() As Boolean

        ' Without a data-import connection there is nothing to save to, and this is reported as a
        ' failure.
        If mDI Is Nothing Then Return False

        ' The save path is chosen by the COM wrapper version: version 1.0 uses the Access database
        ' path and version 2.0 uses the DI wrapper path.
        Select Case mDI.COMVersion
            Case COMWrapperVersion.eDIWrapperv1_0 : Return SaveCalEdits_AccessDB()

            Case COMWrapperVersion.eDIWrapperv2_0 : Return SaveCalEdits_DIWrapper()

        End Select

        ' Any other wrapper version matches neither Case and is reported as a failed save.
        Return False

    End Function


#End Region

End Class
