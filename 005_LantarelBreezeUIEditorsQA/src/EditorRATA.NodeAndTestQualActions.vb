' Toolbar handlers for a RATA test editor that add and remove child records under the test summary
' element shown in Rata1, add and remove test qualifications, and start a background calculation
' of run loads. Most handlers read Rata1.ViewedTestSummaryElement and Rata1.QATestSummaryData and
' branch on the runtime type of the viewed element to decide which list to change. After a change
' they update Rata1 and, when tsbEvaluate is checked, reload the conflict grid. The load
' calculation disables the toolbar, registers a BackgroundWorker in mBackGroundWorkers and passes
' it the run list, mdiDIWrapper and a parameter ID. The worker averages one-minute values over
' each run's time window and writes them into GrossUnitLoad_.
Option Explicit On
Option Strict On

Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.XmlMonPlan.MonitoringPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports Xceed.Grid
Imports System.ComponentModel
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Breeze.QACertMain.DataPrep_RATA


Namespace Lantarel.Breeze.UI.Editors.QA

    Partial Public Class EditorRATA
        Inherits System.Windows.Forms.UserControl
        Implements IQATestEditor

#Region " Member Variables "

#End Region

#Region " Methods "

        ''' <summary>
        ''' Adds a child record for the viewed element. When the protocol gas list is shown, it
        ''' appends an AETB entry to the test summary. When the run list is shown, it appends a
        ''' traverse to the selected flow run. Any other element type changes nothing, but the
        ''' conflict grid may still reload.
        ''' </summary>
        Private Sub tsbAddNode2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbAddNode2.Click

            Dim oParentDataObject As Object = Rata1.ViewedTestSummaryElement
            Dim oTestSummary As TestSummaryData = Rata1.QATestSummaryData

            ' Both values are needed: the viewed element decides which list grows, and the summary
            ' owns the AETB list.
            If oTestSummary Is Nothing OrElse oParentDataObject Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0131", "Unable to determine data type to add node to.")
                Exit Sub
            End If

            Try
                If TypeOf oParentDataObject Is List(Of ProtocolGasData) Then
                    ' The pending grid row edit is validated first. If validation fails, nothing
                    ' is added, so a bad row is never committed along with the new node.
                    If Not Rata1.ValidateCurrentRowEdit() Then
                        Exit Sub
                    End If

                    Dim oAETBData As New AirEmissionTestingData
                    Dim oRefAETBData As AirEmissionTestingData = Nothing
                    ' The last existing AETB entry serves as a template, so the body name, contact
                    ' details and provider carry over to the new entry. With no earlier entry
                    ' these fields start empty, and the qualified individual fields are blank in
                    ' both cases.
                    If oTestSummary.AirEmissionTestingData IsNot Nothing AndAlso oTestSummary.AirEmissionTestingData.Count > 0 Then
                        oRefAETBData = oTestSummary.AirEmissionTestingData.Item(oTestSummary.AirEmissionTestingData.Count - 1)
                    End If

                    If oRefAETBData IsNot Nothing Then
                        oAETBData.AETBName = oRefAETBData.AETBName
                        oAETBData.AETBEmail = oRefAETBData.AETBEmail
                        oAETBData.AETBPhoneNumber = oRefAETBData.AETBPhoneNumber
                        oAETBData.ProviderName = oRefAETBData.ProviderName
                        oAETBData.ProviderEmail = oRefAETBData.ProviderEmail
                    Else
                        oAETBData.AETBName = ""
                        oAETBData.AETBEmail = ""
                        oAETBData.AETBPhoneNumber = ""
                        oAETBData.ProviderName = ""
                        oAETBData.ProviderEmail = ""
                    End If
                    oAETBData.QIFirstName = ""
                    oAETBData.QIMiddleInitial = ""
                    oAETBData.QILastName = ""
                    ' The exam date defaults to the first day of the current year, built from
                    ' DateTime.Now.Year with month 1 and day 1.
                    oAETBData.ExamDate = New Date(DateTime.Now.Year, 1, 1)

                    ' The list is created on demand, so the first add also works on a summary that
                    ' has never held AETB data.
                    If oTestSummary.AirEmissionTestingData Is Nothing Then oTestSummary.AirEmissionTestingData = New List(Of AirEmissionTestingData)
                    oTestSummary.AirEmissionTestingData.Add(oAETBData)

                    ' After the Add the count is at least one, so this line always enables the
                    ' delete button.
                    tsbDeleteNode2.Enabled = (oTestSummary.AirEmissionTestingData.Count > 0)

                    Rata1.RefreshActiveDisplay()

                ElseIf TypeOf oParentDataObject Is List(Of RATARunData) Then

                    ' Traverses belong to the flow run selected in the grid, not to the run list
                    ' itself. Without a selected run there is nothing to attach the traverse to.
                    Dim oFlowRunData As FlowRATARunData = Rata1.SelectedFlowRATARunDataElement

                    If oFlowRunData Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0116", "Unable to deteremine flow data to add traverse to.")
                        Exit Sub
                    End If

                    If Not Rata1.ValidateCurrentRowEdit() Then
                        Exit Sub
                    End If

                    Dim oNewData As New RATATraverseData
                    Dim oLastData As RATATraverseData = Nothing

                    ' These are the defaults for a run with no traverses yet: an empty probe ID,
                    ' the PRANDT1 probe type, an inclined manometer, and empty nullables for the
                    ' coefficient, the last probe date and the wall point count.
                    Dim sProbeID As String = ""
                    Dim eProbeTypeCode As ProbeTypeCodeType = ProbeTypeCodeType.PRANDT1
                    Dim ePressureMeasureCode As PressureMeasureCodeType = PressureMeasureCodeType.InclinedMan
                    Dim dVelCoeff As Nullable(Of Decimal) = New Nullable(Of Decimal)
                    Dim dLastProbeDate As Nullable(Of Date) = New Nullable(Of Date)
                    Dim dNumWallPoints As Nullable(Of Decimal) = New Nullable(Of Decimal)

                    ' Probe settings are copied from the last traverse, so repeated traverses with
                    ' the same probe need no re-entry. Measured values are not copied.
                    If oFlowRunData.RATATraverseData IsNot Nothing AndAlso oFlowRunData.RATATraverseData.Count > 0 Then
                        oLastData = oFlowRunData.RATATraverseData.Item(oFlowRunData.RATATraverseData.Count - 1)
                        With oLastData
                            sProbeID = .ProbeID
                            eProbeTypeCode = .ProbeTypeCode
                            ePressureMeasureCode = .PressureMeasureCode
                            dVelCoeff = .VelocityCalibrationCoefficient_
                            dLastProbeDate = .LastProbeDate_
                            dNumWallPoints = .NumberWallEffectsPoints_
                        End With
                    End If

                    ' Measured and calculated values start as empty nullables, and the point is
                    ' marked as not used (N).
                    With oNewData
                        .ProbeID = sProbeID
                        .ProbeTypeCode = eProbeTypeCode
                        .PressureMeasureCode = ePressureMeasureCode
                        .MethodTraversePointID = ""
                        .VelocityCalibrationCoefficient_ = dVelCoeff
                        .LastProbeDate_ = dLastProbeDate
                        .AvgVelDiffPressure_ = New Nullable(Of Decimal)
                        .AvgSquareVelDiffPressure_ = New Nullable(Of Decimal)
                        .TStackTemperature_ = New Nullable(Of Decimal)
                        .PointUsedIndicator = XmlQACert.IndicatorType.N
                        .NumberWallEffectsPoints_ = dNumWallPoints
                        .YawAngle_ = New Nullable(Of Decimal)
                        .PitchAngle_ = New Nullable(Of Decimal)
                        .CalculatedVelocity_ = New Nullable(Of Decimal)
                        .ReplacementVelocity_ = New Nullable(Of Decimal)
                    End With

                    If oFlowRunData.RATATraverseData Is Nothing Then oFlowRunData.RATATraverseData = New List(Of RATATraverseData)
                    oFlowRunData.RATATraverseData.Add(oNewData)

                    ' The delete button follows the grid's current traverse selection, read before
                    ' the display refresh, not the size of the list.
                    tsbDeleteNode2.Enabled = (Rata1.SelectedRATATraverseDataElement IsNot Nothing)

                    Rata1.RefreshActiveDisplay()

                    ' The DataEdited handler is called directly, so adding a traverse triggers the
                    ' same follow-up work as a user edit. The AETB branch does not do this.
                    Rata1_DataEdited(Me, New EventArgs())

                End If

                ' The conflict grid is rebuilt only in evaluation mode, which keeps the shown
                ' conflicts in step with the changed data.
                If tsbEvaluate.Checked Then LoadConflictGrid()
            Catch ex As Exception
                ' If the exception happens after the Add, the new item is already in the list when
                ' this message appears.
                MsgBox("Error in processing add node click event:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0204", ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Mirrors the add handler. It removes the selected AETB entry from the test summary, or
        ''' the selected traverse from the selected flow run, depending on the viewed element.
        ''' </summary>
        Private Sub tsbDeleteNode2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbDeleteNode2.Click

            Dim oParentDataObject As Object = Rata1.ViewedTestSummaryElement
            Dim oTestSummary As TestSummaryData = Rata1.QATestSummaryData

            If oTestSummary Is Nothing OrElse oParentDataObject Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0132", "Unable to determine data type to delete node from.")
                Exit Sub
            End If

            Try

                If TypeOf oParentDataObject Is List(Of ProtocolGasData) Then
                    Dim oAETBList As List(Of AirEmissionTestingData) = oTestSummary.AirEmissionTestingData
                    Dim oAETBData As AirEmissionTestingData = Rata1.SelectedAETBDataElement

                    If oAETBList Is Nothing OrElse oAETBData Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0133", "Unable to determine data types for AETB data deletion.")
                        Exit Sub
                    End If

                    ' The selected entry is removed only if it is in the summary's list. Otherwise
                    ' an error is raised, but the display still refreshes.
                    If oAETBList.Contains(oAETBData) Then
                        oAETBList.Remove(oAETBData)
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0134", "Cannot delete item from colleciton, item not found.")
                    End If

                    ' The button is disabled only when the list becomes empty. Otherwise its state
                    ' is left as it was.
                    If oAETBList.Count = 0 Then tsbDeleteNode2.Enabled = False

                    Rata1.RefreshActiveDisplay()

                ElseIf TypeOf oParentDataObject Is List(Of RATARunData) Then

                    Dim oFlowRunData As FlowRATARunData = Rata1.SelectedFlowRATARunDataElement
                    Dim ofSelectedData As RATATraverseData = Rata1.SelectedRATATraverseDataElement

                    If oFlowRunData Is Nothing OrElse ofSelectedData Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0117", "Unable to determine data type for traverse data deletion.")
                        Exit Sub
                    End If

                    ' If the list is missing or does not hold the selection, the handler stops
                    ' before the refresh and before the DataEdited notification.
                    If oFlowRunData.RATATraverseData Is Nothing OrElse oFlowRunData.RATATraverseData.Contains(ofSelectedData) = False Then
                        MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0118", "Cannot delete item from collection, item not found.")
                        Exit Sub
                    End If

                    oFlowRunData.RATATraverseData.Remove(ofSelectedData)

                    Rata1.RefreshActiveDisplay()

                    ' The edit notification runs after the refresh, and the delete button then
                    ' follows whether a traverse is still selected.
                    Rata1_DataEdited(Me, New EventArgs)

                    tsbDeleteNode2.Enabled = (Not Rata1.SelectedRATATraverseDataElement Is Nothing)

                End If

                If tsbEvaluate.Checked Then LoadConflictGrid()
            Catch ex As Exception
                MsgBox("Error in processing delete node click event:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0205", ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Appends a blank SLC qualification to the test summary. For flow systems it then moves
        ''' the RATA frequency codes 4QTRS and ALTSL to 2QTRS, and finally hands the summary back to
        ''' Rata1.
        ''' </summary>
        Private Sub tsbAddTestQual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbAddTestQual.Click
            Dim oTestSummary As TestSummaryData = Rata1.QATestSummaryData

            If oTestSummary Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0106", "Unable to determine data type to delete node from.")
                Exit Sub
            End If

            Try

                Dim oTestQualToAdd As New TestQualificationData

                ' The new qualification uses claim code SLC. All dates and load percentages are
                ' left empty for the user to fill in.
                With oTestQualToAdd
                    .TestClaimCode = TestClaimCodeType.SLC
                    .BeginDate_ = New Nullable(Of Date)
                    .EndDate_ = New Nullable(Of Date)
                    .HighLoadPercentage_ = New Nullable(Of Decimal)
                    .MidLoadPercentage_ = New Nullable(Of Decimal)
                    .LowLoadPercentage_ = New Nullable(Of Decimal)
                End With

                oTestSummary.TestQualificationData.Add(oTestQualToAdd)

                '   Check for annual frequencies that now must be seiged.

                Dim oUSP As IUnitStackPipe = mmpMonPlan.FindUnitStackPipe_(oTestSummary.USPID)
                ' The system is found in two steps: first the unit, stack or pipe by the summary's
                ' USPID in mmpMonPlan, then the monitoring system by MonitoringSystemID. If either
                ' is missing, no frequency codes change.
                Dim oSys As MonitoringSystemData = Nothing
                If oUSP IsNot Nothing Then oSys = oUSP.FindMonSystem_(oTestSummary.MonitoringSystemID)

                If oSys IsNot Nothing Then
                    ' Only flow systems are adjusted. For example, a RATAData item with 4QTRS or
                    ' ALTSL becomes 2QTRS, and any other code stays as it is. Items that are not
                    ' RATAData are skipped by the TryCast.
                    Select Case oSys.SystemTypeCode
                        Case SystemTypeCodeType.Flow
                            For Each dataElement As Object In oTestSummary.Items
                                Dim oRATAData As RATAData = TryCast(dataElement, RATAData)
                                If oRATAData Is Nothing Then Continue For
                                Select Case oRATAData.RATAFrequencyCode
                                    Case RATAFrequencyCodeType.Item4QTRS, RATAFrequencyCodeType.ALTSL
                                        oRATAData.RATAFrequencyCode = RATAFrequencyCodeType.Item2QTRS
                                    Case Else
                                        'do nothing
                                End Select
                            Next
                        Case Else
                            'do nothing
                    End Select
                End If

                ' This runs after the frequency changes, so Rata1 receives the summary in its
                ' final state.
                Rata1.QATestSummaryData = oTestSummary

                If tsbEvaluate.Checked Then LoadConflictGrid()
            Catch ex As Exception
                MsgBox("Error in processing add qualification click event:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0206", ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Removes one qualification, then recalculates every RATAData item against the monitoring
        ''' system, the load and whether an SLC qualification remains.
        ''' </summary>
        Private Sub tsbDeleteTestQual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbDeleteTestQual.Click

            Dim oParentDataObject As Object = Rata1.ViewedTestSummaryElement
            Dim oTestSummary As TestSummaryData = Rata1.QATestSummaryData


            If oTestSummary Is Nothing OrElse oParentDataObject Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0107", "Unable to determine data type to delete node from.")
                Exit Sub
            End If

            Try

                ' When the RATA data itself is viewed rather than a qualification, the first
                ' qualification in the list is removed. A missing or empty list is left alone.
                If TypeOf oParentDataObject Is RATAData Then
                    If oTestSummary.TestQualificationData IsNot Nothing AndAlso oTestSummary.TestQualificationData.Count > 0 Then
                        oTestSummary.TestQualificationData.RemoveAt(0)
                    End If
                ElseIf TypeOf oParentDataObject Is TestQualificationData Then
                    Dim oTestQualRef As TestQualificationData = TryCast(oParentDataObject, TestQualificationData)
                    If oTestQualRef IsNot Nothing AndAlso oTestSummary.TestQualificationData IsNot Nothing AndAlso oTestSummary.TestQualificationData.Contains(oTestQualRef) Then
                        oTestSummary.TestQualificationData.Remove(oTestQualRef)
                    End If
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0108", "Unable to determine data type to delete node from.")
                End If

                '   If there are any remain annual test quals (this could be handled automatically because of new grid upon qual calcs,
                '       but for now will handle manually), the analyzer will throw a fit and force a reload.
                '   Let's help them out by reverting their annual RATA frequency codes for least of either 3 quarters or every four quarters IF
                '       the USPs monitoring system\load are not annual code.

                Dim bHasAnnualQualification As Boolean = False
                ' The load is looked up at the summary's end date and time. If there is none,
                ' memmInputs.LastDateTimeInQuarter is used instead. Both the system and the load
                ' stay Nothing when no unit, stack or pipe is found.
                Dim oUSP As IUnitStackPipe = mmpMonPlan.FindUnitStackPipe_(oTestSummary.USPID)
                Dim oSys As MonitoringSystemData = Nothing
                Dim oLoad As MonitoringLoadData = Nothing
                If oUSP IsNot Nothing Then
                    oSys = oUSP.FindMonSystem_(oTestSummary.MonitoringSystemID)
                    If oTestSummary.EndDateTime_.HasValue Then
                        oLoad = oUSP.FindMonitorLoad_(oTestSummary.EndDateTime_.Value)
                    Else
                        oLoad = oUSP.FindMonitorLoad_(memmInputs.LastDateTimeInQuarter)
                    End If
                End If

                ' Without a system, nothing is recalculated. The annual flag becomes true only for
                ' flow systems with at least one remaining SLC qualification. For example, two
                ' remaining qualifications with one of them SLC give true, and non-flow systems
                ' always pass false.
                If oSys IsNot Nothing Then
                    Select Case oSys.SystemTypeCode
                        Case SystemTypeCodeType.Flow
                            If oTestSummary.TestQualificationData IsNot Nothing Then
                                For Each oTestQual As TestQualificationData In oTestSummary.TestQualificationData
                                    bHasAnnualQualification = (bHasAnnualQualification OrElse oTestQual.TestClaimCode = TestClaimCodeType.SLC)
                                Next
                            End If
                        Case Else
                            'do nothing
                    End Select

                    ' Each RATAData item goes to DataPrep_RATA.RecalculateRATAData with the
                    ' system, the load (which may be Nothing), the plan's ozone-season-only flag
                    ' and the annual flag.
                    For Each dataElement As Object In oTestSummary.Items
                        Dim oRATAData As RATAData = TryCast(dataElement, RATAData)
                        If oRATAData Is Nothing Then Continue For
                        DataPrep_RATA.RecalculateRATAData(oSys, oLoad, oRATAData, mmpMonPlan.ReportsOzoneSeasonOnly_, bHasAnnualQualification)
                    Next
                End If

                Rata1.QATestSummaryData = oTestSummary

                If tsbEvaluate.Checked Then LoadConflictGrid()

            Catch ex As Exception
                MsgBox("Error in processing delete qualification click event:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0207", ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Starts a background computation of gross unit load for each run from one-minute data.
        ''' This happens only when the run list is the viewed element.
        ''' </summary>
        Private Sub tsbCalcNode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbCalcNode.Click

            Dim oParentDataObject As Object = Rata1.ViewedTestSummaryElement
            Dim oTestSummary As TestSummaryData = Rata1.QATestSummaryData

            ' Unlike the other handlers, this one exits silently when data is missing.
            If oTestSummary Is Nothing OrElse oParentDataObject Is Nothing Then Exit Sub

            Try

                If TypeOf oParentDataObject Is List(Of RATARunData) Then
                    Dim oRunData As List(Of RATARunData) = TryCast(Rata1.ViewedTestSummaryElement, List(Of RATARunData))

                    ' An empty run list has no windows to average, so no worker is started.
                    If oRunData Is Nothing OrElse oRunData.Count = 0 Then
                        Exit Sub
                    End If

                    If Not Rata1.ValidateCurrentRowEdit() Then
                        Exit Sub
                    End If

                    Dim iPID As Nullable(Of Integer)

                    ' The one-minute load parameter ID comes from grid rows tagged with this test
                    ' summary. Rows with no tag or tagged with another summary are skipped, and if
                    ' several rows match, the last one wins.
                    For Each oGridRow As Xceed.Grid.DataRow In xgcRATAs.DataRows
                        Dim oRowTag As QAUI_RATA_RowTagData = TryCast(oGridRow.Tag, QAUI_RATA_RowTagData)
                        If oRowTag Is Nothing OrElse oRowTag.TestSummary IsNot oTestSummary Then Continue For
                        iPID = oRowTag.MinuteLoadPID
                    Next

                    ' With no parameter ID, the handler returns before any control is disabled.
                    If iPID.HasValue = False Then
                        '   No 1 minute data - do nothing
                        Exit Sub
                    End If

                    '   Disable user interaction with the Breeze UI (user may still be able to switch back to MDI main and initiate a save, 
                    '       but this will enable to thread to take place (and user will be warned during save).

                    Me.UseWaitCursor = True
                    ' These controls stay disabled while the worker runs. If an exception occurs
                    ' before the worker starts, the catch block below turns them back on.
                    tsbCalcNode.Enabled = False

                    tsbNext.Enabled = False
                    tsbPrevious.Enabled = False
                    tsbCreate.Enabled = False
                    tsbDelete.Enabled = False
                    tsbLoad.Enabled = False
                    tsbSave.Enabled = False
                    tsbEvaluate.Enabled = False
                    tspbDataProgress.Visible = True
                    tsbDataCancel.Visible = True

                    '   start new thread to populate run loads
                    Dim oBGWorker As New BackgroundWorker()
                    oBGWorker.WorkerReportsProgress = True
                    oBGWorker.WorkerSupportsCancellation = True

                    ' The worker is tracked in mBackGroundWorkers, and all handlers, including the
                    ' cancel button click, are attached before RunWorkerAsync so no event is
                    ' missed.
                    mBackGroundWorkers.Add(oBGWorker)

                    AddHandler oBGWorker.DoWork, AddressOf BGW_PopulateRunLoadsMain
                    AddHandler oBGWorker.RunWorkerCompleted, AddressOf BGW_PopulateRunLoadsComplete
                    AddHandler oBGWorker.ProgressChanged, AddressOf BGW_PopulateRunLoadsProgress
                    AddHandler tsbDataCancel.Click, AddressOf BGW_PopulateRunLoadsCancel

                    ' The argument bundles the viewed run list, mdiDIWrapper and the parameter ID,
                    ' so the worker's only inputs are these values.
                    Dim oBGWData As New BGW_PopulateRunLoadArgs(oRunData, mdiDIWrapper, iPID)
                    oBGWorker.RunWorkerAsync(oBGWData)
                End If

            Catch ex As Exception
                MsgBox("Error in processing load calculation click event:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.SevereError, "BUIQA-0208", ex.Message)

                tsbDataCancel.Visible = False
                tspbDataProgress.Visible = False
                tsbEvaluate.Enabled = True
                tsbDelete.Enabled = True
                tsbCreate.Enabled = True
                ' Load and save are restored only when mUsesCeDAR5 is set. The other buttons are
                ' enabled unconditionally.
                tsbLoad.Enabled = mUsesCeDAR5
                tsbSave.Enabled = mUsesCeDAR5
                tsbPrevious.Enabled = True
                tsbNext.Enabled = True
                tsbCalcNode.Enabled = True

                Me.UseWaitCursor = False
            End Try

        End Sub

        ''' <summary>
        ''' Runs on the worker thread. It averages the parameter's one-minute values over each run's
        ''' window, reports progress, and writes each average into that run's GrossUnitLoad_.
        ''' </summary>
        Private Sub BGW_PopulateRunLoadsMain(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            Dim oThisBGW As BackgroundWorker = TryCast(sender, BackgroundWorker)
            Dim oThisData As BGW_PopulateRunLoadArgs = TryCast(e.Argument, BGW_PopulateRunLoadArgs)

            ' A missing input, a DI setup that is not ready or an unknown parameter ends the work
            ' with a Nothing result, and no run is changed.
            If oThisBGW Is Nothing OrElse oThisData Is Nothing Then
                e.Result = Nothing
                Exit Sub
            End If

            Dim oRunDataList As List(Of RATARunData) = oThisData.RunDataList
            Dim oDIWrapper As DIWrapper = oThisData.DI
            Dim iPID As Nullable(Of Integer) = oThisData.PID

            If oRunDataList Is Nothing OrElse oDIWrapper Is Nothing OrElse iPID.HasValue = False Then
                e.Result = Nothing
                Exit Sub
            End If

            If oDIWrapper.SetupIsOK = False OrElse oDIWrapper.Param_DoesExist(iPID.Value) = False Then
                e.Result = Nothing
                Exit Sub
            End If

            Dim iTotalNumberOfRuns As Integer = oRunDataList.Count
            Dim iCurrentRunNumber As Integer = 0

            ' Averages are collected first and applied after the loop. Runs missing a begin or end
            ' time get no entry, so their load is not touched.
            Dim oRunFlaggedDataNVGList As New Dictionary(Of RATARunData, Nullable(Of Decimal))

            For Each oRun As RATARunData In oRunDataList
                If oThisBGW.CancellationPending = False Then
                    If oRun.BeginDateTime_.HasValue AndAlso oRun.EndDateTime_.HasValue Then
                        Dim dtLowerDateTime As Date
                        Dim dtUpperDateTime As Date

                        ' The bounds are ordered so the lower one is always earlier. For example,
                        ' a begin of 10:30 and an end of 10:00 give a 10:00 to 10:30 window.
                        If oRun.BeginDateTime_.Value <= oRun.EndDateTime_.Value Then
                            dtLowerDateTime = oRun.BeginDateTime_.Value
                            dtUpperDateTime = oRun.EndDateTime_.Value
                        Else
                            dtLowerDateTime = oRun.EndDateTime_.Value
                            dtUpperDateTime = oRun.BeginDateTime_.Value
                        End If

                        oRunFlaggedDataNVGList.Add(oRun, Get1MinuteAverageForPeriod(oDIWrapper, iPID.Value, dtLowerDateTime, dtUpperDateTime))
                    End If

                    ' The counter also advances for runs without times, so progress covers the
                    ' whole list.
                    iCurrentRunNumber += 1

                    ' Dividing by the total plus one keeps the in-loop reports below 100. With
                    ' three runs they are CInt(100/4)=25, 50 and 75, and the final report is 100.
                    oThisBGW.ReportProgress(CInt((iCurrentRunNumber * 100) / (iTotalNumberOfRuns + 1)))
                Else
                    ' Once cancellation is pending, each remaining iteration only flags the event
                    ' as cancelled. Averages collected before that point are still written to
                    ' their runs below.
                    e.Cancel = True
                    e.Result = Nothing
                End If
            Next

            For Each oRun As RATARunData In oRunFlaggedDataNVGList.Keys
                oRun.GrossUnitLoad_ = oRunFlaggedDataNVGList.Item(oRun)
            Next

            oThisBGW.ReportProgress(100)

            ' The run list is wrapped as the result for the completion handler, which runs after
            ' the loads have been written.
            e.Result = New BGW_PopulateRunLoadResults(oRunDataList)

        End Sub

#End Region

    End Class
End Namespace
