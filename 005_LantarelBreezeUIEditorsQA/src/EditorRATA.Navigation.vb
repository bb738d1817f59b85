' Keeps the RATA QA editor's toolbars and test grid in step with what the user is looking at. When
' the embedded Rata1 control reports a navigation change, one handler works out which add, delete
' and qualification buttons fit that node and applies them all at the end. The grid of tests feeds
' the selected row's test summary into Rata1, and the Next, Previous, Delete and Evaluate buttons
' move through, remove or re-display those rows. The three row-tag lists for imported, retrieved
' and created tests are shared state: QATests reads them and Delete removes from them.
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports Xceed.Grid
Imports Xceed.Grid.Collections
Imports Xceed.Utils

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class EditorRATA
    Inherits UserControl
    Implements IQATestEditor

#Region "Private Members"

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Works out every toolbar state in locals first and assigns them to the buttons only after the
    ''' Select Case. Each flag starts False and the add level starts at None, so a level that sets
    ''' nothing leaves its buttons disabled. A navigation level with no matching Case also disables
    ''' them all.
    ''' </summary>
    Private Sub Rata1_RATAElementNavigationChanged(ByVal sender As Object, ByVal e As RATA.RATAElementNaviationArgs) Handles Rata1.RATAElementNavigationChanged
        Dim enumAddNodeLevel As ElementAddLevelEnum = ElementAddLevelEnum.None

        Dim blnShowTestQual As Boolean = False
        Dim blnAddNode As Boolean = False
        Dim blnDeleteNode As Boolean = False
        Dim blnAddNode2 As Boolean = False
        Dim blnDeleteNode2 As Boolean = False
        Dim blnAddTestQual As Boolean = False
        Dim blnDeleteTestQual As Boolean = False
        Dim blnCalcLoadPercentages As Boolean = False

        Try
            Select Case e.NavigationLevel
                Case RATA.RATANavigationLevelEnum.RATAData
                    ' Both counts stay 0 when the element or its collections are Nothing, so a
                    ' missing collection counts as empty.
                    Dim intRATASummaryDataCount As Integer = 0
                    Dim intTestQualificationDataCount As Integer = 0

                    Dim ratdRATAData As RATAData = TryCast(e.RATAElement, RATAData)
                    If ratdRATAData IsNot Nothing Then
                        If ratdRATAData.RATASummaryData IsNot Nothing Then
                            intRATASummaryDataCount += ratdRATAData.RATASummaryData.Count
                        End If
                    End If

                    If e.TestSummaryData IsNot Nothing Then
                        If e.TestSummaryData.TestQualificationData IsNot Nothing Then
                            intTestQualificationDataCount += e.TestSummaryData.TestQualificationData.Count
                        End If
                    End If

                    enumAddNodeLevel = ElementAddLevelEnum.LoadRun

                    ' For FLOW systems, adding a summary is blocked once there is a test
                    ' qualification and one summary, or no qualification and three summaries. For
                    ' example, 0 qualifications and 2 summaries allows an add; 0 and 3 does not; 1
                    ' and 0 allows one.
                    Select Case e.MonitoringSystem.SystemTypeCode

                        Case SystemTypeCodeType.FLOW

                            blnDeleteNode = False

                            If intTestQualificationDataCount > 0 AndAlso intRATASummaryDataCount >= 1 Then
                                blnAddNode = False
                            ElseIf intTestQualificationDataCount = 0 AndAlso intRATASummaryDataCount >= 3 Then
                                blnAddNode = False
                            Else
                                blnAddNode = True
                            End If

                            blnShowTestQual = True

                            ' A qualification can be added only while none exists and there are at
                            ' most one summary. With 0 qualifications and 2 summaries, the FLOW
                            ' branch still allows a summary add but blocks the qualification add.
                            blnAddTestQual = (intTestQualificationDataCount = 0) AndAlso (intRATASummaryDataCount <= 1) 'REF: ECMPS Transaction Spec

                        Case Else
                            ' For other system types the test qualification buttons show only when
                            ' qualifications already exist, and a second summary can never be
                            ' added.
                            blnDeleteNode = False
                            blnAddNode = (intRATASummaryDataCount < 1)
                            If intTestQualificationDataCount > 0 Then
                                blnShowTestQual = True
                            End If
                            blnAddTestQual = False

                    End Select

                    blnAddNode2 = False
                    blnDeleteNode2 = False
                    ' Qualification delete is enabled only when exactly one qualification exists.
                    blnDeleteTestQual = (intTestQualificationDataCount = 1)

                Case RATA.RATANavigationLevelEnum.RATASummaryData
                    Dim intRATARunDataCount As Integer = 0

                    ' The selected summary has no direct link to its parent. The loop scans every
                    ' RATAData in the test summary for a summary list holding this element and
                    ' adds that list's size.
                    Dim ratdRATASummaryData As RATASummaryData = TryCast(e.RATAElement, RATASummaryData)
                    Dim ratdRATAData As RATAData = Nothing

                    Dim tsdTestSummaryData As TestSummaryData = e.TestSummaryData
                    If tsdTestSummaryData IsNot Nothing Then
                        If tsdTestSummaryData.Items IsNot Nothing Then
                            For Each objItem In tsdTestSummaryData.Items
                                ratdRATAData = TryCast(objItem, RATAData)
                                If ratdRATAData IsNot Nothing Then
                                    If ratdRATAData.RATASummaryData IsNot Nothing Then
                                        If ratdRATAData.RATASummaryData.Contains(ratdRATASummaryData) Then
                                            intRATARunDataCount += ratdRATAData.RATASummaryData.Count
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                    enumAddNodeLevel = ElementAddLevelEnum.LoadRun
                    blnAddNode = False
                    ' Delete needs more than one summary in the owning list, so the last summary
                    ' under a RATA cannot be removed here. If the same summary sat in two RATAData
                    ' lists, both sizes would be summed.
                    blnDeleteNode = (intRATARunDataCount > 1)
                    blnAddNode2 = False
                    blnDeleteNode2 = False
                    blnShowTestQual = False

                Case RATA.RATANavigationLevelEnum.RATARunData
                    ' At this level the element is the run list itself rather than a single run. A
                    ' failed cast leaves delete disabled, while add stays enabled.
                    Dim lviRATARunDataList As List(Of RATARunData) = TryCast(e.RATAElement, List(Of RATARunData))

                    enumAddNodeLevel = ElementAddLevelEnum.RunData

                    blnAddNode = True
                    blnDeleteNode = (lviRATARunDataList IsNot Nothing AndAlso lviRATARunDataList.Count > 0)

                    If e.MonitoringSystem IsNot Nothing AndAlso e.TestSummaryData IsNot Nothing Then
                        If e.MonitoringSystem.SystemTypeCode = SystemTypeCodeType.FLOW Then
                            'Check the method code to see if is in the list that requires process/source sampling
                            Dim ratsdRATASummaryData As RATASummaryData = Nothing
                            Dim tsdData As TestSummaryData = e.TestSummaryData
                            If tsdData IsNot Nothing Then
                                If tsdData.Items IsNot Nothing Then
                                    For Each objItem In tsdData.Items
                                        Dim ratdRATAData As RATAData = TryCast(objItem, RATAData)
                                        If ratdRATAData IsNot Nothing Then
                                            If ratdRATAData.RATASummaryData IsNot Nothing Then
                                                For Each ratsdSummary In ratdRATAData.RATASummaryData
                                                    ' Matches by reference, not by value, so only the
                                                    ' summary that owns this exact run list is found.
                                                    ' Both loops stop at the first match.
                                                    If ratsdSummary.RATARunData Is e.RATAElement Then
                                                        ratsdRATASummaryData = ratsdSummary
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                        If ratsdRATASummaryData IsNot Nothing Then Exit For
                                    Next
                                End If
                            End If

                            If ratsdRATASummaryData IsNot Nothing Then
                                ' Only the listed reference method codes switch the toolbar to the
                                ' traverse variant. For any other code the level stays RunData and
                                ' both secondary buttons keep their initial False.
                                Select Case ratsdRATASummaryData.ReferenceMethodCode
                                    Case RefMethodCodeType.Item2,
                                         RefMethodCodeType.Item2F,
                                         RefMethodCodeType.Item2G,
                                         RefMethodCodeType.Item2FH,
                                         RefMethodCodeType.Item2GH,
                                         RefMethodCodeType.Item2FJ,
                                         RefMethodCodeType.Item2GJ

                                    enumAddNodeLevel = ElementAddLevelEnum.RunDataWithTraverse
                                    ' The secondary add and delete buttons depend on Rata1's
                                    ' current sub-selection. Adding a traverse needs a selected
                                    ' flow run, and deleting needs a selected traverse.
                                    blnAddNode2 = (Not Rata1.SelectedFlowRATARunDataElement Is Nothing)
                                    blnDeleteNode2 = (Not Rata1.SelectedRATATraverseDataElement Is Nothing)

                                End Select
                            Else
                                ' No owning summary was found for this run list, so the traverse
                                ' buttons stay off.
                                blnAddNode2 = False
                                blnDeleteNode2 = False
                            End If
                        Else
                            blnAddNode2 = False
                            blnDeleteNode2 = False
                        End If
                    Else
                        blnAddNode2 = False
                        blnDeleteNode2 = False
                    End If

                    blnShowTestQual = False

                Case RATA.RATANavigationLevelEnum.TestQualicationData
                    Dim tqdTestQualificationData As TestQualificationData = TryCast(e.RATAElement, TestQualificationData)

                    enumAddNodeLevel = ElementAddLevelEnum.None
                    blnShowTestQual = True
                    blnAddTestQual = False
                    ' Qualification delete is always offered at this level. Primary and secondary
                    ' node buttons keep their initial False.
                    blnDeleteTestQual = True
                    ' Load percentage calculation is offered only for a qualification whose claim
                    ' code is SLC. A failed cast leaves it disabled.
                    blnCalcLoadPercentages = (tqdTestQualificationData IsNot Nothing AndAlso tqdTestQualificationData.TestClaimCode = TestClaimCodeType.SLC)

                Case RATA.RATANavigationLevelEnum.PGVPData
                    Dim tsdData As TestSummaryData = e.TestSummaryData

                    ' At this level the primary node buttons act on protocol gas rows and the
                    ' secondary ones on air emission testing rows. Each delete button is enabled
                    ' only when its list has entries.
                    enumAddNodeLevel = ElementAddLevelEnum.PGVPAETB
                    blnShowTestQual = False
                    blnAddTestQual = False
                    blnDeleteTestQual = True

                    ' Without a test summary there is nowhere to add rows, so all four node
                    ' buttons are turned off.
                    If tsdData IsNot Nothing Then
                        blnAddNode = True
                        blnAddNode2 = True
                        blnDeleteNode = (tsdData.ProtocolGasData IsNot Nothing AndAlso tsdData.ProtocolGasData.Count > 0)
                        blnDeleteNode2 = (tsdData.AirEmissionTestingData IsNot Nothing AndAlso tsdData.AirEmissionTestingData.Count > 0)
                    Else
                        blnAddNode = False
                        blnAddNode2 = False
                        blnDeleteNode = False
                        blnDeleteNode2 = False
                    End If
            End Select

            ' The add level and qualification display are set before the Enabled flags are
            ' applied.
            SetAddNodeToolBarDisplay(enumAddNodeLevel)
            SetAddTestQualToolBarDisplay(blnShowTestQual)

            tsbAddNode.Enabled = blnAddNode
            tsbDeleteNode.Enabled = blnDeleteNode
            tsbAddNode2.Enabled = blnAddNode2
            tsbDeleteNode2.Enabled = blnDeleteNode2
            tsbAddTestQual.Enabled = blnAddTestQual
            tsbDeleteTestQual.Enabled = blnDeleteTestQual
            ' These assignments come after the Select Case. If an exception is thrown above,
            ' control skips them and the buttons keep whatever state they had before this event.
            tsbCalcLoadPercentages.Enabled = blnCalcLoadPercentages

        Catch ex As Exception
            MsgBox("Error in processing RATA Navigation event:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0196", ex.Message)
        End Try

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Builds a new list on every call, in a fixed order: imported tests, then retrieved, then
    ''' created. Tags without a test summary are skipped. A tag held in more than one list
    ''' contributes its summary once per list.
    ''' </summary>
    Public ReadOnly Property QATests As List(Of TestSummaryData) Implements IQATestEditor.QATests
        Get
            Dim lstTestSummaryData As New List(Of TestSummaryData)
            Dim qtrtd As QAUI_RATA_RowTagData

            For Each qtrtd In mrtdImportedRATAs
                If qtrtd.TestSummary IsNot Nothing Then
                    lstTestSummaryData.Add(qtrtd.TestSummary)
                End If
            Next
            For Each qtrtd In mrtdRetrievedRATAs
                If qtrtd.TestSummary IsNot Nothing Then
                    lstTestSummaryData.Add(qtrtd.TestSummary)
                End If
            Next
            For Each qtrtd In mrtdCreatedRATAs
                If qtrtd.TestSummary IsNot Nothing Then
                    lstTestSummaryData.Add(qtrtd.TestSummary)
                End If
            Next

            Return lstTestSummaryData
        End Get
    End Property

#End Region

#Region " Datagrid Handling "

    ''' <summary>
    ''' Ignored while Evaluate is checked, because the grid then shows the conflict display and must
    ''' not reload Rata1. With no selected rows nothing changes at all. Only the first selected row
    ''' is used.
    ''' </summary>
    Private Sub xgcRATAs_SelectedRowsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles xgcRATAs.SelectedRowsChanged
        Try
            If tsbEvaluate.CheckState <> Windows.Forms.CheckState.Checked Then
                If xgcRATAs.SelectedRows.Count > 0 Then
                    Dim qtrtdRowTag As QAUI_RATA_RowTagData = TryCast(xgcRATAs.SelectedRows(0).Tag, QAUI_RATA_RowTagData)
                    If qtrtdRowTag IsNot Nothing Then
                        Rata1.QATestSummaryData = qtrtdRowTag.TestSummary
                        tsbEvaluate.Enabled = (qtrtdRowTag.TestSummary IsNot Nothing)
                        ' Calculation is enabled only when the row tag carries a MinuteLoadPID
                        ' value.
                        tsbCalcNode.Enabled = qtrtdRowTag.MinuteLoadPID.HasValue
                    Else
                        ' A row without a RATA row tag clears the editor and disables the
                        ' test-level and node buttons.
                        Rata1.QATestSummaryData = Nothing
                        tsbEvaluate.Enabled = False
                        tsbCalcNode.Enabled = False

                        'disable all the node buttons
                        SetAddNodeToolBarDisplay(ElementAddLevelEnum.None)
                        SetAddTestQualToolBarDisplay(False)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Error in processing selected row change event:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0197", ex.Message)
        End Try
    End Sub

#End Region

#Region " Toolbar Implementations "

    Private Sub tsbNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNext.Click


        ' The cast runs outside the Try, and a current row that is not a DataRow makes the button
        ' do nothing.
        Dim currentRow As DataRow = TryCast(xgcRATAs.CurrentRow, DataRow)

        Try
            If currentRow IsNot Nothing Then
                ' Rata1 must validate first, so invalid entries keep the user on the current test.
                If Rata1.ValidateChildren() Then
                    Dim index As Integer = xgcRATAs.DataRows.IndexOf(currentRow)
                    ' On the last row the button does nothing; there is no wrap to the first row.
                    If index < xgcRATAs.DataRows.Count - 1 Then
                        ' The old row is deselected before the next is selected, so only one row
                        ' stays selected and SelectedRowsChanged loads the new test.
                        currentRow.IsSelected = False
                        currentRow = xgcRATAs.DataRows(index + 1)
                        If currentRow.CanBeSelected Then currentRow.IsSelected = True
                        If currentRow.CanBeCurrent Then xgcRATAs.CurrentRow = currentRow
                        currentRow.BringIntoView()
                    End If

                End If
            End If
        Catch ex As Exception
            MsgBox("Error in processing next row click event:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0198", ex.Message)
        End Try
    End Sub

    Private Sub tsbPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrevious.Click
        Dim currentRow As DataRow = TryCast(xgcRATAs.CurrentRow, DataRow)

        Try
            If currentRow IsNot Nothing Then
                If Rata1.ValidateChildren() Then
                    Dim index As Integer = xgcRATAs.DataRows.IndexOf(currentRow)
                    ' Mirrors Next: nothing happens on the first row or when Rata1 fails
                    ' validation.
                    If index > 0 Then
                        currentRow.IsSelected = False
                        currentRow = xgcRATAs.DataRows(index - 1)
                        If currentRow.CanBeSelected Then currentRow.IsSelected = True
                        If currentRow.CanBeCurrent Then xgcRATAs.CurrentRow = currentRow
                        currentRow.BringIntoView()
                    End If

                End If
            End If
        Catch ex As Exception
            MsgBox("Error in processing previous row click event:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0199", ex.Message)
        End Try

    End Sub

    Private Sub tsbEvaluate_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tsbEvaluate.CheckStateChanged
        Try
            ' Entering evaluation remembers the selected test, hides the navigation and file
            ' buttons, and rebuilds the grid as a conflict display. Leaving it rebuilds the test
            ' grid and reselects the remembered test.
            If tsbEvaluate.CheckState = CheckState.Checked Then

                mtsdTestToCheck = Nothing

                ' Setting Checked to False re-raises this handler in its unchecked branch. The
                ' test grid is rebuilt there, and nothing is reselected because mtsdTestToCheck
                ' was just cleared.
                If Rata1.ValidateChildren() = False Then
                    tsbEvaluate.Checked = False
                    Exit Sub
                End If

                tsbNext.Enabled = False
                tsbPrevious.Enabled = False

                tsbNext.Visible = False
                tsbPrevious.Visible = False
                ToolStripSeparator2.Visible = False
                ToolStripSeparator3.Visible = False
                tsbCreate.Visible = False
                tsbDelete.Visible = False
                tsbLoad.Visible = False
                tsbSave.Visible = False

                Me.tslRATAs.Text = "Evaluation"

                Dim qtrtd As QAUI_RATA_RowTagData = Nothing
                ' Only the first selected row is remembered. With no RATA row tag there, nothing
                ' is reselected on leaving evaluation.
                If xgcRATAs.SelectedRows.Count > 0 Then qtrtd = TryCast(xgcRATAs.SelectedRows(0).Tag, QAUI_RATA_RowTagData)
                If qtrtd IsNot Nothing Then
                    mtsdTestToCheck = qtrtd.TestSummary
                Else
                    mtsdTestToCheck = Nothing
                End If
                ' The grid layout must be switched before loading, because LoadConflictGrid fills
                ' the conflict display.
                InitializeRATAGrid(GridDisplay.RATAConflict)
                LoadConflictGrid()
            Else
                InitializeRATAGrid(GridDisplay.RATATest)
                LoadTestGrid()

                ' Each deselection drops the row from SelectedRows, so the loop ends once the
                ' collection is empty.
                Do While xgcRATAs.SelectedRows.Count > 0
                    xgcRATAs.SelectedRows.Item(0).IsSelected = False
                Loop

                If mtsdTestToCheck IsNot Nothing Then
                    Dim selectedRow As Row
                    Dim blnFound As Boolean = False
                    Dim intIndex As Integer = 0

                    'Select the test entry to check
                    Do While blnFound = False AndAlso intIndex < xgcRATAs.DataRows.Count
                        selectedRow = xgcRATAs.DataRows(intIndex)
                        Dim qtrtd As QAUI_RATA_RowTagData = TryCast(xgcRATAs.DataRows(intIndex).Tag, QAUI_RATA_RowTagData)
                        ' The remembered test is matched by reference. Because the button is
                        ' already unchecked at this point, selecting the row raises
                        ' SelectedRowsChanged, which loads that test back into Rata1.
                        If qtrtd.TestSummary Is mtsdTestToCheck Then
                            blnFound = True
                            If selectedRow.CanBeSelected Then selectedRow.IsSelected = True
                            If selectedRow.CanBeCurrent Then xgcRATAs.CurrentRow = selectedRow
                            selectedRow.BringIntoView()
                        Else
                            intIndex += 1
                        End If
                    Loop
                End If

                tsbNext.Enabled = True
                tsbPrevious.Enabled = True
                ToolStripSeparator2.Visible = True
                ToolStripSeparator3.Visible = True

                tsbNext.Visible = True
                tsbPrevious.Visible = True
                tsbCreate.Visible = True
                tsbDelete.Visible = True
                ' Load and Save are shown only when mUsesCeDAR5 is set, both here and in the error
                ' path.
                tsbLoad.Visible = mUsesCeDAR5
                tsbSave.Visible = mUsesCeDAR5

                Me.tslRATAs.Text = "RATAs"
            End If
        Catch ex As Exception
            MsgBox("Error in processing evalution click event:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0200", ex.Message)

            ' The error path restores the same normal-mode toolbar, so a failure in either branch
            ' does not leave navigation hidden. The grid may still show whichever display was last
            ' initialized.
            tsbNext.Enabled = True
            tsbPrevious.Enabled = True
            ToolStripSeparator2.Visible = True
            ToolStripSeparator3.Visible = True

            tsbNext.Visible = True
            tsbPrevious.Visible = True
            tsbCreate.Visible = True
            tsbDelete.Visible = True
            tsbLoad.Visible = mUsesCeDAR5
            tsbSave.Visible = mUsesCeDAR5

            Me.tslRATAs.Text = "RATAs"
        End Try
    End Sub

    Private Sub tsbDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDelete.Click
        Dim currentRow As DataRow = TryCast(xgcRATAs.CurrentRow, DataRow)

        Try
            If currentRow IsNot Nothing Then
                Dim index As Integer = xgcRATAs.DataRows.IndexOf(currentRow)

                Dim qtrtd As QAUI_RATA_RowTagData = TryCast(currentRow.Tag, QAUI_RATA_RowTagData)

                ' The tag is removed from whichever of the three lists holds it, so QATests no
                ' longer reports the test. This happens before the database prompt, so answering
                ' No still drops the test from this editor.
                If mrtdImportedRATAs.Contains(qtrtd) Then mrtdImportedRATAs.Remove(qtrtd)
                If mrtdRetrievedRATAs.Contains(qtrtd) Then mrtdRetrievedRATAs.Remove(qtrtd)
                If mrtdCreatedRATAs.Contains(qtrtd) Then mrtdCreatedRATAs.Remove(qtrtd)

                Dim qa As QARecordWrapper = Nothing

                If qtrtd IsNot Nothing AndAlso qtrtd.TestSummary IsNot Nothing AndAlso qtrtd.TestSummary.Tag IsNot Nothing Then
                    qa = TryCast(qtrtd.TestSummary.Tag, QARecordWrapper)
                End If
                ' The database prompt appears only when the test summary's Tag is a
                ' QARecordWrapper. A failed database delete is reported, but the row is still
                ' removed from the grid.
                If qa IsNot Nothing Then
                    If MsgBox("Delete RATA from the database also?", MsgBoxStyle.YesNo, My.Application.Info.ProductName) = MsgBoxResult.Yes Then
                        If mdiDIWrapper.DeleteQATest(qa) = False Then
                            MsgBox("Errors occurrred in deleting the RATA test from the database.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                        End If
                    End If
                End If


                xgcRATAs.DataRows.Remove(currentRow)
                ' Deleting the last row reloads the test grid instead of selecting anything.
                If xgcRATAs.DataRows.Count = 0 Then
                    LoadTestGrid()
                Else
                    ' After removal, the old index points to the row that followed the deleted
                    ' one. For example, deleting index 2 of 5 leaves 4 rows, and 2 < 3 selects the
                    ' former index 3. Deleting index 4 of 5 fails the test, so the new last row,
                    ' index 3, is selected.
                    If index < xgcRATAs.DataRows.Count - 1 Then
                        currentRow = xgcRATAs.DataRows(index)
                        If currentRow.CanBeSelected Then currentRow.IsSelected = True
                        If currentRow.CanBeCurrent Then xgcRATAs.CurrentRow = currentRow
                        currentRow.BringIntoView()
                    Else
                        currentRow = xgcRATAs.DataRows(xgcRATAs.DataRows.Count - 1)
                        If currentRow.CanBeSelected Then currentRow.IsSelected = True
                        If currentRow.CanBeCurrent Then xgcRATAs.CurrentRow = currentRow
                        currentRow.BringIntoView()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Error in processing delete test click event:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0201", ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
