Option Strict On

Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlQACert
Imports QACertMain = Lantarel.Breeze.QACertMain
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.UI.Editors.QA

    Partial Public Class RATA
        Inherits System.Windows.Forms.UserControl
        Implements IQATestDataView


#Region "Class Level Variables"

#End Region


#Region "Controls"

#End Region


#Region "Public Method (Refresher)"

        ''' <summary>
        ''' The first checked ToolStripButton decides which section is refreshed, by the type of its
        ''' Tag. If no button is checked, nothing happens.
        ''' </summary>
        Public Sub RefreshActiveDisplay()

            'Retrieve the active toggled node, then based upon the base object, 
            'refresh the display.
            Dim tsbtnActive As ToolStripButton = Nothing
            For Each itm As ToolStripItem In tsNodeNavigation.Items
                Dim tsbtnItem As ToolStripButton = TryCast(itm, ToolStripButton)
                If tsbtnItem IsNot Nothing Then
                    If tsbtnItem.Checked Then
                        tsbtnActive = tsbtnItem
                        Exit For
                    End If
                End If
            Next

            If tsbtnActive IsNot Nothing Then
                Try
                    If TypeOf tsbtnActive.Tag Is RATAData Then
                        DisplayTestSummary(TryCast(tsbtnActive.Tag, RATAData))

                    ElseIf TypeOf tsbtnActive.Tag Is RATASummaryData Then
                        DisplayRATASummary(TryCast(tsbtnActive.Tag, RATASummaryData))


                    ElseIf TypeOf tsbtnActive.Tag Is List(Of RATARunData) Then
                        ' A Nothing list means a full load through DisplayRATARunData. Otherwise
                        ' the existing grid is reconciled against mLoadedRATAList: matched rows
                        ' are updated in place, rows with no match are removed, and runs with no
                        ' row are appended.
                        If mLoadedRATAList Is Nothing Then
                            DisplayRATARunData(TryCast(tsbtnActive.Tag, List(Of RATARunData)))
                        Else
                            'Just refresh the rows if they are still present in the list...
                            'Empty list means the user SHOULD be prompted to import
                            'data...but, the call to import data should be handled
                            Dim rowFocus As Xceed.Grid.DataRow = Nothing

                            'While I'm sure that somehow the following scenario is possible...I'm going to try to set the flag anyway to 
                            'prevent anything from accessing the xceedRunGrid.HeaderRow(0) while it's in the xceedRunGrid.DataRows collection.

                            If mLoadedRATAList.Count > 0 Then
                                ' The "no runs" text row sits in HeaderRows only while the list is
                                ' empty. It is taken out here and added back below when the count
                                ' drops to 0.
                                If xceedRunGrid.HeaderRows.Contains(mNoRunDataRow) Then
                                    xceedRunGrid.HeaderRows.Remove(mNoRunDataRow)
                                End If
                            End If

                            Dim rowSearch As Xceed.Grid.DataRow = Nothing
                            ' Rows that don't match are only collected here and removed after the
                            ' loop, so DataRows is never changed while it is being enumerated.
                            Dim lstNonMatches As New List(Of Xceed.Grid.DataRow)
                            ' This working copy shrinks as runs are matched to rows. Whatever is
                            ' left afterwards has no row yet and is appended below, while
                            ' mLoadedRATAList itself stays whole for the Contains checks.
                            Dim lstLoadedRATAList As New List(Of RATARunData)
                            Dim blnRunWasSelected As Boolean = False

                            'If the update is performed on a node that is something OTHER than the parent of the child level
                            'grid object, then I will not want to select the first child row!!!


                            For Each dtaRATA As RATARunData In mLoadedRATAList
                                lstLoadedRATAList.Add(dtaRATA)
                            Next


                            For Each rowSearch In xceedRunGrid.DataRows

                                Dim RATARun As RATARunData = TryCast(rowSearch.Tag, RATARunData)

                                If RATARun IsNot Nothing Then
                                    ' A matched row keeps its grid row. Only its cells are
                                    ' rewritten and the edit ended, so the row itself is not
                                    ' rebuilt.
                                    If mLoadedRATAList.Contains(RATARun) Then
                                        'We have a match, update the data row in the Grid.
                                        SetDataRowCells(rowSearch, RATARun)
                                        rowSearch.EndEdit()

                                        'listing is accounted for, now remove it from the loaded list so we have an easy count of "unused"
                                        lstLoadedRATAList.Remove(RATARun)

                                        Dim dgdFlowGrid As Xceed.Grid.DetailGrid = Nothing
                                        Dim dgdTraverseGrid As Xceed.Grid.DetailGrid = Nothing

                                        Dim FlowRATARun As FlowRATARunData
                                        Dim rowFlowSearch As Xceed.Grid.DataRow = Nothing

                                        FlowRATARun = RATARun.FlowRATARunData

                                        ' Only the first detail grid is used for flow data, and
                                        ' only its first row is compared. This code keeps at most
                                        ' one flow row per run.
                                        If rowSearch.DetailGrids.Count > 0 Then
                                            dgdFlowGrid = rowSearch.DetailGrids(0)
                                        End If

                                        If dgdFlowGrid IsNot Nothing Then
                                            If dgdFlowGrid.DataRows.Count > 0 Then
                                                rowFlowSearch = dgdFlowGrid.DataRows(0)
                                            End If

                                            If FlowRATARun Is Nothing AndAlso rowFlowSearch IsNot Nothing Then
                                                'There is no Flow run information, but there is an empty detail level node here on the grid, and it needs to be removed.
                                                rowFlowSearch.Tag = Nothing
                                                dgdFlowGrid.DataRows.Remove(rowFlowSearch)

                                            ElseIf FlowRATARun IsNot Nothing Then
                                                'Flow RATA run data is present in XML for this level...

                                                'If there is not a detail node, then I need to add one.
                                                If rowFlowSearch Is Nothing Then
                                                    ' A newly added flow row moves focus to its parent
                                                    ' run row rather than to the new detail row.
                                                    rowFlowSearch = dgdFlowGrid.DataRows.AddNew
                                                    rowFocus = rowSearch
                                                    blnRunWasSelected = False
                                                Else
                                                    ' An existing flow row carries its selection state
                                                    ' forward. A row just added to the grid counts as
                                                    ' unselected.
                                                    blnRunWasSelected = rowFlowSearch.IsSelected
                                                End If

                                                rowFlowSearch.Tag = FlowRATARun
                                                SetDataRowCells(rowFlowSearch, FlowRATARun)
                                                rowFlowSearch.EndEdit()

                                                If rowFlowSearch.DetailGrids.Count > 0 Then
                                                    dgdTraverseGrid = rowFlowSearch.DetailGrids(0)
                                                End If
                                            End If
                                        End If

                                        'The Flow's detail grid, if "set", contains information from the FlowRataTraverseDataType.
                                        If FlowRATARun IsNot Nothing AndAlso dgdTraverseGrid IsNot Nothing Then
                                            Dim TraverseData As RATATraverseData = Nothing
                                            Dim rowTraverseSearch As Xceed.Grid.DataRow = Nothing
                                            Dim lstNonMatchesTraverse As New List(Of Xceed.Grid.DataRow)
                                            Dim lstLoadedRATATraverseList As New List(Of RATATraverseData)

                                            If FlowRATARun.RATATraverseData IsNot Nothing Then
                                                For Each dtaTraverse As RATATraverseData In FlowRATARun.RATATraverseData
                                                    lstLoadedRATATraverseList.Add(dtaTraverse)
                                                Next
                                            End If

                                            For Each rowTraverseSearch In dgdTraverseGrid.DataRows

                                                'NOTE: DirectCast will fail if the underlying tag object is not set!
                                                TraverseData = TryCast(rowTraverseSearch.Tag, RATATraverseData)

                                                If TraverseData IsNot Nothing Then
                                                    ' A traverse row is kept only while its data is
                                                    ' still in the flow run's list. Rows whose data left
                                                    ' the model, and rows with no tag, are queued for
                                                    ' removal.
                                                    If FlowRATARun.RATATraverseData IsNot Nothing AndAlso FlowRATARun.RATATraverseData.Contains(TraverseData) Then
                                                        'We have a match, update the data row in the Grid.
                                                        SetDataRowCells(rowTraverseSearch, TraverseData)
                                                        rowTraverseSearch.EndEdit()

                                                        'listing is accounted for, now remove it from the loaded list so we have an easy count of "unused"
                                                        lstLoadedRATATraverseList.Remove(TraverseData)
                                                    Else
                                                        'Not a match, but there is data present.  The row should be safe to remove now.
                                                        lstNonMatchesTraverse.Add(rowTraverseSearch)
                                                    End If
                                                Else
                                                    'Tag object was empty...this row should be ok to be removed now.
                                                    lstNonMatchesTraverse.Add(rowTraverseSearch)
                                                End If

                                            Next

                                            For Each rowTraverseSearch In lstNonMatchesTraverse
                                                rowTraverseSearch.Tag = Nothing
                                                ' When the last traverse row goes, the grid is
                                                ' cleared instead of removing one row, and focus
                                                ' moves up to the parent run row.
                                                If dgdTraverseGrid.DataRows.Count = 1 AndAlso dgdTraverseGrid.DataRows(0) Is rowTraverseSearch Then
                                                    dgdTraverseGrid.DataRows.Clear()
                                                    rowFocus = rowSearch
                                                    blnRunWasSelected = False
                                                Else

                                                    ' The index of a selected traverse row is kept so
                                                    ' the selection can move to the row that takes its
                                                    ' place. For example, with 4 rows and index 3
                                                    ' selected, removing it leaves 3 rows, so index 3 is
                                                    ' clamped to 2.
                                                    Dim intRunIndex As Integer? = Nothing

                                                    If rowTraverseSearch.IsSelected Then
                                                        intRunIndex = dgdTraverseGrid.DataRows.IndexOf(rowTraverseSearch)

                                                    End If

                                                    dgdTraverseGrid.DataRows.Remove(rowTraverseSearch)

                                                    dgdTraverseGrid.EndInit()                                               'Repaint grid


                                                    ' A negative or missing index means no traverse row
                                                    ' was selected, so focus is left as it was.
                                                    If intRunIndex IsNot Nothing AndAlso intRunIndex.Value >= 0 Then
                                                        If intRunIndex.Value >= dgdTraverseGrid.DataRows.Count Then
                                                            'again, the one that was selected was too far, so select the last row.
                                                            intRunIndex = dgdTraverseGrid.DataRows.Count - 1
                                                        End If
                                                        rowFocus = dgdTraverseGrid.DataRows(intRunIndex.Value)
                                                        blnRunWasSelected = True
                                                    End If

                                                End If
                                            Next

                                            ' Traverse entries still on the pending list have no
                                            ' row yet. Each is appended, and focus ends on the
                                            ' last one added.
                                            For Each TraverseData In lstLoadedRATATraverseList
                                                'Add Traverse prRowID...but straight up, since these are not "edited" and can only be added via the "importer".

                                                rowTraverseSearch = dgdTraverseGrid.DataRows.AddNew
                                                rowTraverseSearch.Tag = TraverseData
                                                SetDataRowCells(rowTraverseSearch, TraverseData)
                                                rowTraverseSearch.EndEdit()
                                                rowFocus = rowTraverseSearch
                                                blnRunWasSelected = True
                                            Next
                                        End If

                                    Else
                                        'Not a match, but there is data present.  The row should be safe to remove now.
                                        lstNonMatches.Add(rowSearch)
                                    End If

                                Else
                                    'Tag object was empty...this row should be ok to be removed now.
                                    lstNonMatches.Add(rowSearch)
                                End If

                            Next

                            For Each rowSearch In lstNonMatches
                                rowSearch.Tag = Nothing
                                ' When the only run row is the one being removed, the grid is
                                ' cleared instead of removed from.
                                If xceedRunGrid.DataRows.Count = 1 AndAlso xceedRunGrid.DataRows(0) Is rowSearch Then
                                    xceedRunGrid.DataRows.Clear()
                                Else
                                    xceedRunGrid.DataRows.Remove(rowSearch)
                                End If
                            Next

                            ' Runs still on the pending list are appended in list order. Focus
                            ' ends on the last appended run, with blnRunWasSelected cleared.
                            For Each RATARun As RATARunData In lstLoadedRATAList

                                'Add RATA run...so far, we have no connection 
                                'necessary between the lstLoaded expected objects and the actual objects, 
                                'we can just create one newline within the grid after the other for
                                'each RATARun left on the list...in order, since the list is in order.

                                'PROBLEM!!!
                                'We should not need to traverse through anything else!
                                'We were not able to remove one item out of the XML for 
                                'the expectation here that freshly imported objects are already in order!!!
                                'Just add all items remaining; they should be recently imported RATA runs
                                rowSearch = xceedRunGrid.DataRows.AddNew

                                'Set the contained tag object to reference the RATARunData object.
                                rowSearch.Tag = RATARun

                                'Also, set all the appropriate cells to contain data accordingly!
                                SetDataRowCells(rowSearch, RATARun)
                                rowSearch.EndEdit()
                                rowFocus = rowSearch
                                blnRunWasSelected = False

                                ' The flow detail row and its traverse rows are built only when
                                ' the run row already has a detail grid to hold them.
                                If RATARun.FlowRATARunData IsNot Nothing Then

                                    'Check for detail grid
                                    If rowSearch.DetailGrids.Count > 0 Then

                                        Dim dgdFlowGrid As Xceed.Grid.DetailGrid = rowSearch.DetailGrids(0)
                                        Dim FlowRATARun As FlowRATARunData = RATARun.FlowRATARunData

                                        'There is no tag object set here...BUT, there should be!
                                        rowSearch = dgdFlowGrid.DataRows.AddNew

                                        rowSearch.Tag = FlowRATARun

                                        'Also, set all the appropriate cells to contain data accordingly!
                                        SetDataRowCells(rowSearch, FlowRATARun)

                                        'And don't let me forget...make sure it is not selected.
                                        rowSearch.IsSelected = False

                                        'End the edit
                                        rowSearch.EndEdit()


                                        'If there is data here, add it!
                                        If FlowRATARun.RATATraverseData IsNot Nothing Then

                                            If rowSearch.DetailGrids.Count > 0 Then
                                                Dim dgdTraverseGrid As Xceed.Grid.DetailGrid = rowSearch.DetailGrids(0)

                                                For Each TraverseData As RATATraverseData In FlowRATARun.RATATraverseData
                                                    If TraverseData IsNot Nothing Then

                                                        rowSearch = dgdTraverseGrid.DataRows.AddNew

                                                        'Set the item tag to contain our TraverseData object
                                                        rowSearch.Tag = TraverseData

                                                        'Also, set all the appropriate cells to contain data accordingly!
                                                        SetDataRowCells(rowSearch, TraverseData)

                                                        'And don't let me forget...make sure it is not selected.
                                                        rowSearch.IsSelected = False

                                                        'End the edit
                                                        rowSearch.EndEdit()

                                                    End If
                                                Next
                                            End If
                                        End If

                                    End If
                                End If

                            Next

                            ' With no runs at all, the text row is put back as the grid's
                            ' placeholder, and no run selection is attempted.
                            If mLoadedRATAList.Count = 0 Then
                                'Add the textrow for NO Run Data...bugcheck to be sure
                                'it's not already in our collection
                                If Not xceedRunGrid.HeaderRows.Contains(mNoRunDataRow) Then
                                    xceedRunGrid.HeaderRows.Add(mNoRunDataRow)
                                End If

                            ElseIf rowFocus IsNot Nothing Then
                                ' Each pass deselects the first selected row. The loop relies on
                                ' that shrinking SelectedRows, so only rowFocus ends up selected.
                                While Me.xceedRunGrid.SelectedRows.Count > 0
                                    Me.xceedRunGrid.SelectedRows(0).IsSelected = False
                                End While
                                If rowFocus.CanBeSelected Then
                                    rowFocus.IsSelected = True
                                End If


                            ElseIf Not blnRunWasSelected AndAlso Me.xceedRunGrid.SelectedRows.Count = 0 Then
                                'Select the last one.
                                'This should not be caused if we have selected anything before 
                                'if all of the data was re-added to the grid again
                                rowSearch = Me.xceedRunGrid.DataRows(Me.xceedRunGrid.DataRows.Count - 1)
                                If rowSearch.CanBeSelected Then
                                    rowSearch.IsSelected = True
                                End If
                            End If

                        End If

                    ElseIf TypeOf tsbtnActive.Tag Is TestQualificationData Then
                        DisplayTestQualification(TryCast(tsbtnActive.Tag, TestQualificationData))

                    ElseIf TypeOf tsbtnActive.Tag Is List(Of XmlQACert.ProtocolGasData) Then
                        ' keepLooking starts as every protocol gas record in the model. Records
                        ' already shown in the grid are struck off, so what remains after
                        ' LoadPGVPData are the newly added records.
                        Dim keepLooking As New List(Of XmlQACert.ProtocolGasData)
                        For Each Data As XmlQACert.ProtocolGasData In mtsdTestData.ProtocolGasData
                            keepLooking.Add(Data)
                        Next
                        Dim rowToSelect As Xceed.Grid.DataRow
                        Dim keepLookingForThese As New List(Of XmlQACert.ProtocolGasData)
                        ' The selected row index is read before LoadPGVPData runs. After the
                        ' reload it is the only way to put the selection back.
                        Dim idx As Integer = -1  'used to maintian same selected row in grids when a new record is added or an existing record is deleted
                        For Each row As Xceed.Grid.DataRow In Me.xgcPGVP.DataRows
                            Dim tag As XmlQACert.ProtocolGasData = TryCast(row.Tag, XmlQACert.ProtocolGasData)
                            If tag IsNot Nothing Then
                                keepLookingForThese.Add(tag)
                                If row.IsSelected Then
                                    idx = Me.xgcPGVP.DataRows.IndexOf(row)
                                End If
                                If keepLooking.Contains(tag) Then
                                    keepLooking.Remove(tag)
                                End If
                            End If
                        Next

                        Call LoadPGVPData(mtsdTestData.ProtocolGasData)

                        rowToSelect = Nothing
                        'Using a keeper list here because of data cloning exceptions in Xceed's grid datarows and tags! No need to believe me, just really try it!
                        If keepLooking.Count > 0 Then
                            For Each row As Xceed.Grid.DataRow In Me.xgcPGVP.DataRows
                                Dim tag As XmlQACert.ProtocolGasData = TryCast(row.Tag, XmlQACert.ProtocolGasData)
                                If tag IsNot Nothing Then
                                    ' When several new records are present, the last matching row
                                    ' in grid order is the one selected.
                                    If keepLooking.Contains(tag) Then
                                        rowToSelect = row
                                    End If
                                End If
                            Next
                        Else
                            ' With no new records, the previous index is reused and clamped to the
                            ' last row. For example, if index 2 of 3 was selected and that record
                            ' was deleted, 2 rows remain and index 1 is selected.
                            If idx >= 0 AndAlso Me.xgcPGVP.DataRows.Count > 0 Then
                                'This block of code deals with a deleted record from the table...in this situation, the Remove method will not catch this change, so the logic can not be used above
                                If idx > Me.xgcPGVP.DataRows.Count - 1 Then
                                    rowToSelect = Me.xgcPGVP.DataRows(Me.xgcPGVP.DataRows.Count - 1)
                                Else
                                    rowToSelect = Me.xgcPGVP.DataRows(idx)
                                End If
                            Else
                                rowToSelect = Nothing
                            End If
                        End If
                        ' After a selection is chosen, every other row is deselected first and the
                        ' chosen row is scrolled into view.
                        If rowToSelect IsNot Nothing Then
                            While Me.xgcPGVP.SelectedRows.Count > 0
                                Me.xgcPGVP.SelectedRows.Item(0).IsSelected = False
                            End While
                            If rowToSelect.CanBeSelected Then
                                rowToSelect.IsSelected = True
                            End If
                            rowToSelect.BringIntoView()
                        End If


                        ' The same approach as the protocol gas grid, applied to the air emission
                        ' testing records in xgcAETB.
                        Dim keepLookingAETB As New List(Of AirEmissionTestingData)
                        For Each Data As AirEmissionTestingData In mtsdTestData.AirEmissionTestingData
                            keepLookingAETB.Add(Data)
                        Next
                        Dim rowToSelectAETB As Xceed.Grid.DataRow
                        Dim keepLookingForTheseAETB As New List(Of AirEmissionTestingData)
                        Dim idxAETB As Integer = -1  'used to maintian same selected row in grids when a new record is added or an existing record is deleted
                        For Each row As Xceed.Grid.DataRow In Me.xgcAETB.DataRows
                            Dim tag As AirEmissionTestingData = TryCast(row.Tag, AirEmissionTestingData)
                            If tag IsNot Nothing Then
                                keepLookingForTheseAETB.Add(tag)
                                If row.IsSelected Then
                                    idxAETB = Me.xgcAETB.DataRows.IndexOf(row)
                                End If
                                If keepLookingAETB.Contains(tag) Then
                                    keepLookingAETB.Remove(tag)
                                End If
                            End If
                        Next

                        ' Selection state and the list of records already shown are captured
                        ' above, before LoadAETBData runs.
                        Call LoadAETBData(mtsdTestData.AirEmissionTestingData)

                        rowToSelectAETB = Nothing
                        'Using a keeper list here because of data cloning exceptions in Xceed's grid datarows and tags! No need to believe me, just really try it!
                        If keepLookingAETB.Count > 0 Then
                            For Each row As Xceed.Grid.DataRow In Me.xgcAETB.DataRows
                                Dim tag As AirEmissionTestingData = TryCast(row.Tag, AirEmissionTestingData)
                                If tag IsNot Nothing Then
                                    If keepLookingAETB.Contains(tag) Then
                                        rowToSelectAETB = row
                                    End If
                                End If
                            Next
                        Else
                            If idxAETB >= 0 AndAlso Me.xgcAETB.DataRows.Count > 0 Then
                                'This block of code deals with a deleted record from the table...in this situation, the Remove method will not catch this change, so the logic can not be used above
                                If idxAETB > Me.xgcAETB.DataRows.Count - 1 Then
                                    rowToSelectAETB = Me.xgcAETB.DataRows(Me.xgcAETB.DataRows.Count - 1)
                                Else
                                    rowToSelectAETB = Me.xgcAETB.DataRows(idxAETB)
                                End If
                            Else
                                rowToSelectAETB = Nothing
                            End If
                        End If
                        If rowToSelectAETB IsNot Nothing Then
                            While Me.xgcAETB.SelectedRows.Count > 0
                                Me.xgcAETB.SelectedRows.Item(0).IsSelected = False
                            End While
                            If rowToSelectAETB.CanBeSelected Then
                                rowToSelectAETB.IsSelected = True
                            End If
                            rowToSelectAETB.BringIntoView()
                        End If

                    End If
                Catch ex As Exception
                    ' Any exception aborts the rest of the refresh. It is both shown to the user
                    ' and raised with its message code.
                    MsgBox("Error in processing display refresh:  " & ex.Message, MsgBoxStyle.Critical)
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0154", ex.Message)
                End Try

            End If

        End Sub

#End Region


#Region "Test Qualification"


        Private Sub chkGracePeriod_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGracePeriod.Validated
            'If grid visiblity is such that the input object is visible,
            'then update the underlying model in memory and raise the
            'data edited event.

            If Me.pnlTestOverview.Visible Then
                If Me.mtsdTestData IsNot Nothing Then
                    Dim blnExecuteChange As Boolean = False
                    ' This placeholder is always overwritten by one of the two branches below.
                    Dim typGracePeriodIndicator As IndicatorType = IndicatorType.Blank
                    Try
                        If Me.chkGracePeriod.Checked Then
                            ' A write happens only when the indicator actually differs.
                            ' Re-clicking to the same value therefore never sets mblnEdited or
                            ' raises DataEdited.
                            blnExecuteChange = mtsdTestData.GracePeriodIndicator <> IndicatorType.Yes
                            typGracePeriodIndicator = IndicatorType.Yes
                        Else
                            blnExecuteChange = mtsdTestData.GracePeriodIndicator <> IndicatorType.No
                            typGracePeriodIndicator = IndicatorType.No
                        End If

                        If blnExecuteChange = True Then
                            mtsdTestData.GracePeriodIndicator = typGracePeriodIndicator
                            mblnEdited = True
                            RaiseEvent DataEdited(Me, New System.EventArgs)
                        End If

                    Catch ex As Exception
                        MsgBox("Error in validating grace period indicator:  " & ex.Message, MsgBoxStyle.Critical)
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0155", ex.Message)
                    End Try
                End If
            End If

        End Sub

        Private Sub chkGracePeriod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGracePeriod.Click
            ' A click commits the checkbox state at once instead of waiting for the control to
            ' lose focus.
            chkGracePeriod_Validated(Me, New System.EventArgs)
        End Sub


        Private Sub cmbFrequency_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbFrequency.Validating

            Dim strFreq As String

            Try
                strFreq = Me.cmbFrequency.Text
                ' Empty text is checked against the name of enum value 0. A leading digit gets the
                ' "Item" prefix, because enum member names cannot start with a digit. The
                ' Substring call is reached only when the text is non-empty.
                If String.IsNullOrEmpty(Me.cmbFrequency.Text) Then
                    strFreq = RATAFrequencyCodeType.Blank.ToString
                ElseIf IsNumeric(Me.cmbFrequency.Text.Substring(0, 1)) Then
                    'The XSD decremented the case transition down by one with the leading alpha characters in the enumeration list! 
                    'Value validation will likely fail now.
                    strFreq = "Item" & Me.cmbFrequency.Text
                End If

                ' Enum.IsDefined with a string compares member names exactly, case included, so
                ' the text must spell the member name as declared.
                If Not [Enum].IsDefined(GetType(RATAFrequencyCodeType), strFreq) Then
                    'If the combo box had a fake value in it, remove it and prompt the user
                    MsgBox(String.Format("{0} is not a valid frequency code.", Me.cmbFrequency.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    ' Cancelling keeps focus in the combo box, so the invalid text cannot be left
                    ' behind by tabbing away.
                    e.Cancel = True
                End If
            Catch ex As Exception
                MsgBox("Error in validating RATA frequency:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0156", ex.Message)
            Finally

            End Try

        End Sub

        Private Sub cmbFrequency_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFrequency.Validated

            If Me.pnlTestOverview.Visible Then
                If Me.mtsdTestData IsNot Nothing Then
                    Dim rataData As RATAData = Nothing

                    Try

                        ' The frequency is stored on the RATAData of the checked navigation
                        ' button, not on mtsdTestData. The loop has no Exit For, so the last
                        ' checked button with a RATAData tag wins.
                        For Each tsitem As ToolStripItem In Me.tsNodeNavigation.Items
                            Dim tsbtn As ToolStripButton = TryCast(tsitem, ToolStripButton)
                            If tsbtn IsNot Nothing AndAlso tsbtn.Checked Then
                                rataData = TryCast(tsbtn.Tag, RATAData)
                            End If
                        Next
                        ' Nothing is written when the active section is not the test summary.
                        If rataData Is Nothing Then Exit Sub

                        Dim blnExecuteChange As Boolean = False
                        Dim strRATAFrequency As String = Me.cmbFrequency.Text
                        If String.IsNullOrEmpty(strRATAFrequency) Then
                            strRATAFrequency = RATAFrequencyCodeType.Blank.ToString
                        ElseIf IsNumeric(strRATAFrequency.Substring(0, 1)) Then
                            'The XSD decremented the case transition down by one with the leading alpha characters in the enumeration list! 
                            'Value validation will likely fail now.
                            strRATAFrequency = "Item" & strRATAFrequency
                        End If

                        'The default value for RATAFrequencyCode, could 
                        'be set to frequency value 0...but, if I leave the code
                        'less than optimal as-is, then it is at least handled safely here...
                        Dim rtFrequency As RATAFrequencyCodeType = RATAFrequencyCodeType.Blank

                        If [Enum].IsDefined(GetType(RATAFrequencyCodeType), strRATAFrequency) Then

                            rtFrequency = CType([Enum].Parse(GetType(RATAFrequencyCodeType), strRATAFrequency), RATAFrequencyCodeType)

                            blnExecuteChange = rataData.RATAFrequencyCode <> rtFrequency
                        Else
                            'If the combo box had a fake value in it, set it explicitly to zero
                            blnExecuteChange = rataData.RATAFrequencyCode <> RATAFrequencyCodeType.Blank
                        End If


                        If blnExecuteChange = True Then
                            rataData.RATAFrequencyCode = rtFrequency
                            mblnEdited = True
                            RaiseEvent DataEdited(Me, New System.EventArgs)
                        End If

                    Catch ex As Exception
                        MsgBox("Error in validating RATA frequency:  " & ex.Message, MsgBoxStyle.Critical)
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0157", ex.Message)
                    Finally

                    End Try

                End If
            End If

        End Sub

        Private Sub cmbFrequency_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFrequency.SelectedIndexChanged
            ' A selection from the list commits at once instead of waiting for the control to lose
            ' focus.
            cmbFrequency_Validated(Me, New System.EventArgs)
        End Sub

        Private Sub cmbLoadCO2O2Ref_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbLoadCO2O2Ref.Validating
            Try
                If Me.cmbLoadCO2O2Ref.Text <> "" Then
                    ' A non-empty text that maps to value 0 is rejected, so value 0 can never be
                    ' chosen by typing. Empty text is accepted without a lookup.
                    If QACertMain.QACertMainCommon.DiluentRefMethodEnumFromFriendlyText(Me.cmbLoadCO2O2Ref.Text) = CO2OrO2ReferenceMethodType.Blank Then
                        'If the combo box had a fake value in it, remove it and prompt the user
                        MsgBox(String.Format("{0} is not a valid diluent reference code.", Me.cmbLoadCO2O2Ref.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                        e.Cancel = True
                    End If

                End If
            Catch ex As Exception
                MsgBox("Error in validating CO2/O2 reference:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0158", ex.Message)
            Finally

            End Try

        End Sub


#End Region


    End Class
End Namespace
