Imports Lantarel.Common.General
Imports lantarel.breeze.xmlMonPlan
Imports lantarel.breeze.general
Imports lantarel.breeze.xmlQACert
Imports lantarel.breeze.emissionsMain
Imports lantarel.breeze.qaCertMain
Imports Xceed.Grid


Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class EditorRATA
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Handles the add button. The type of the element being viewed decides what is created: a run,
    ''' a gas cylinder, or an operating level summary.
    ''' </summary>
    Private Sub tsbAddNode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbAddNode.Click
        'Add a new run, PGVP, or summary data element, depending on the what the active tree node is set to

        'Get the current node
        Dim lobjCurrentViewedData As Object = Rata1.ViewedTestSummaryElement
        Dim lobjRATATestSummary As TestSummaryData = Rata1.QATestSummaryData

        ' Both the test summary and the viewed element are needed to choose what to add. Missing
        ' either raises a message and changes nothing.
        If lobjRATATestSummary Is Nothing OrElse lobjCurrentViewedData Is Nothing Then
            RaiseMessage(SeverityLevel.Error, "BUIQA-0099", "Unable to determine data type to add node to.")
        Else

            Try

                ' For run and cylinder lists, a row still being edited must pass validation before
                ' a row is added. A failed validation stops the add.
                If TypeOf lobjCurrentViewedData Is List(Of RATARunData) Then
                    'We're adding a new run to the list

                    'Make sure the any current edit is commited
                    If Not Rata1.ValidateCurrentRowEdit() Then Exit Sub

                    Dim lobjRunDataList As List(Of RATARunData) = TryCast(lobjCurrentViewedData, List(Of RATARunData))

                    'Determine last dates in list
                    Dim lobjLastBeginDate As DateTime? = Nothing
                    Dim lobjLastEndDate As DateTime? = Nothing
                    ' With an empty list, both dates stay empty.
                    If lobjRunDataList IsNot Nothing AndAlso lobjRunDataList.Count > 0 Then
                        lobjLastBeginDate = lobjRunDataList.Item(lobjRunDataList.Count - 1).BeginDate
                        lobjLastEndDate = lobjRunDataList.Item(lobjRunDataList.Count - 1).EndDate
                    End If

                    'Get the associated RATASummaryData element
                    Dim lobjSummaryData As RATASummaryData = Nothing
                    For Each lrecItem As Object In lobjRATATestSummary.Items
                        Dim lrecData As RATAData = TryCast(lrecItem, RATAData)
                        If lrecData IsNot Nothing Then
                            For Each lrecSummaryData As RATASummaryData In lrecData.RATASummaryData
                                ' The comparison uses Is, so the summary must hold this same list
                                ' instance; a list with equal contents would not match.
                                If lrecSummaryData.RATARunData Is lobjRunDataList Then
                                    lobjSummaryData = lrecSummaryData
                                    Exit For
                                End If
                            Next
                        End If

                        ' Exit For in the inner loop leaves only that loop, so the outer loop
                        ' needs this second check to stop once the summary is found.
                        If lobjSummaryData IsNot Nothing Then Exit For
                    Next

                    'Add a run data element to the selected list
                    If lobjSummaryData Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BUIQA-0100", "Unable to determine summary data to add node to.")
                        Exit Sub
                    Else
                        Dim lobjNewRunData As New RATARunData

                        ' Integer.MaxValue is larger than any real run number, so the new run is
                        ' never numbered before an existing one when the list is ordered.
                        lobjNewRunData.RunNumber = Integer.MaxValue
                        ' The new run starts with the last run's dates and blank hours and
                        ' minutes, so the summary values do not change. On an empty list the dates
                        ' stay empty.
                        lobjNewRunData.BeginDate = lobjLastBeginDate
                        lobjNewRunData.BeginHour = ""
                        lobjNewRunData.BeginMinute = ""
                        lobjNewRunData.EndDate = lobjLastEndDate
                        lobjNewRunData.EndHour = ""
                        lobjNewRunData.EndMinute = ""
                        lobjNewRunData.RATAReferenceValue_ = Nothing
                        lobjNewRunData.GrossUnitLoad_ = Nothing
                        lobjNewRunData.RunStatusCode = RunStatusCodeType.NOTUSED

                        'Add a flow rata run data to the element if needed
                        Select Case lobjSummaryData.ReferenceMethodCode
                            ' Only these flow reference methods get a flow run child, with every
                            ' value empty. Other methods leave FlowRATARunData unset.
                            Case RefMethodCodeType.M2H, RefMethodCodeType.M2F, _
                                RefMethodCodeType.M2FH, RefMethodCodeType.M2G, _
                                RefMethodCodeType.M2GH, RefMethodCodeType.Item2FJ, _
                                RefMethodCodeType.Item2GJ, RefMethodCodeType.Item2J, _
                                RefMethodCodeType.Item2

                                Dim lobjFlowRunData As New FlowRATARunData
                                lobjFlowRunData.NumberOfTraversePoints_ = Nothing
                                lobjFlowRunData.BarometricPressure_ = Nothing
                                lobjFlowRunData.StaticStackPressure_ = Nothing
                                lobjFlowRunData.PercentCO2_ = Nothing
                                lobjFlowRunData.PercentO2_ = Nothing
                                lobjFlowRunData.PercentMoisture_ = Nothing
                                lobjFlowRunData.DryMolecularWeight_ = Nothing
                                lobjFlowRunData.WetMolecularWeight_ = Nothing
                                lobjFlowRunData.AvgVelocityWithoutWallEffects_ = Nothing
                                lobjFlowRunData.AverageVelocityWithWallEffects_ = Nothing
                                lobjFlowRunData.CalculatedWAF_ = Nothing
                                lobjFlowRunData.AverageStackFlowRate_ = Nothing

                                lobjNewRunData.FlowRATARunData = lobjFlowRunData
                        End Select

                        'Add the new rata run data and call the ordering procedure
                        lobjRunDataList.Add(lobjNewRunData)
                        ' Add appends the run at the end, so the list is reordered before it is
                        ' shown.
                        DataPrep_RATA.OrderRATARunDataList(lobjRunDataList)

                        'The begin and end values are the same as the last row in the list, no need to worry abount recalculating the RATA summary data
                        'since no values were changed or added.

                        'Make sure the delete node button is enabled
                        tsbDeleteNode.Enabled = True

                        'Update the display
                        Rata1.RefreshActiveDisplay()
                        ' The data-edited handler is called directly so that adding a run is
                        ' handled the same way as a user edit.
                        Rata1_DataEdited(Me, New EventArgs)

                    End If

                ElseIf TypeOf lobjCurrentViewedData Is List(Of ProtocolGasData) Then
                    'We have to be adding a new Cylinder data node to the RATA - perpare a new node and add it

                    'Make sure the any current edit is commited
                    If Not Rata1.ValidateCurrentRowEdit() Then Exit Sub

                    Dim lobjProtocolGasDatas As List(Of ProtocolGasData) = TryCast(lobjCurrentViewedData, List(Of ProtocolGasData))

                    Dim lobjCylinderData As New ProtocolGasData
                    lobjCylinderData.CylinderIdentifier = ""
                    lobjCylinderData.VendorIdentifier = ""
                    lobjCylinderData.ExpirationDate_ = Nothing
                    ' The gas type starts empty.
                    lobjCylinderData.GasTypeCode = String.Empty

                    'Add the new cylinder data
                    lobjProtocolGasDatas.Add(lobjCylinderData)

                    'Make sure the delete node button is enabled
                    tsbDeleteNode.Enabled = True

                    'Update the display
                    Rata1.RefreshActiveDisplay()

                ElseIf TypeOf lobjCurrentViewedData Is RATAData Then

                    'Validate before we start altering any data
                    If Not Rata1.ValidateChildren() Then Exit Sub

                    'We have to be adding a new monitor system to the RATA - prepare a new node and add it
                    'Here for now we're going to do some of the same calculations as is currently done in the massive RATA QA Status grid

                    Dim lobjCurrentRATAData As RATAData = TryCast(lobjCurrentViewedData, RATAData)

                    'Retrieve the associated unit stack pipe
                    Dim lobjUnitStackPipe As IUnitStackPipe = mmpMonPlan.FindUnitStackPipe_(lobjRATATestSummary.USPID)
                    ' With no unit stack pipe in the plan, nothing is added and no message is
                    ' raised.
                    If lobjUnitStackPipe Is Nothing Then Exit Sub

                    Dim lobjCurrentMonitorSystem As MonitoringSystemData = lobjUnitStackPipe.FindMonSystem_(lobjRATATestSummary.MonitoringSystemID)

                    Dim lobjCurrentLoadData As MonitoringLoadData = Nothing
                    ' Load data is looked up at the test's end time. Without one, the last date
                    ' and time in the quarter is used instead.
                    If lobjRATATestSummary.EndDateTime_.HasValue Then
                        lobjCurrentLoadData = lobjUnitStackPipe.FindMonitorLoad_(lobjRATATestSummary.EndDateTime_.Value)
                    Else
                        lobjCurrentLoadData = lobjUnitStackPipe.FindMonitorLoad_(memmInputs.LastDateTimeInQuarter)
                    End If

                    Dim lobjSummaryData As New RATASummaryData

                    If lobjCurrentLoadData IsNot Nothing Then

                        'Query the unit load levels derived from the load.  See if we can help the user determine which level needs to be addressed
                        Dim lobjDerivedUnitLoadLevels As New List(Of OperatingLevelCodeType)
                        ' These are the levels already present on this RATA node. Each is listed
                        ' once, however many summaries share it.
                        For Each lrecSummaryData As RATASummaryData In lobjCurrentRATAData.RATASummaryData
                            If Not lobjDerivedUnitLoadLevels.Contains(lrecSummaryData.OperatingLevelCode) Then
                                lobjDerivedUnitLoadLevels.Add(lrecSummaryData.OperatingLevelCode)
                            End If
                        Next

                        Dim lnumNormalLevel As OperatingLevelCodeType? = Nothing
                        Dim lnumSecondLevel As OperatingLevelCodeType? = Nothing
                        ' Normal is kept when the load data has no normal level code of H, M or L,
                        ' because the selection block below is skipped.
                        Dim lnumOperationLevel As OperatingLevelCodeType = OperatingLevelCodeType.Normal

                        Select Case lobjCurrentLoadData.NormalLevelCode
                            Case LevelCodeType.H : lnumNormalLevel = OperatingLevelCodeType.High
                            Case LevelCodeType.M : lnumNormalLevel = OperatingLevelCodeType.Mid
                            Case LevelCodeType.L : lnumNormalLevel = OperatingLevelCodeType.Low
                        End Select

                        Select Case lobjCurrentLoadData.SecondLevelCode
                            Case LevelCodeType.H : lnumSecondLevel = OperatingLevelCodeType.High
                            Case LevelCodeType.M : lnumSecondLevel = OperatingLevelCodeType.Mid
                            Case LevelCodeType.L : lnumSecondLevel = OperatingLevelCodeType.Low
                        End Select

                        ' The level is picked in three steps: the normal level if no summary has
                        ' it yet, else the second level if no summary has it, else the first
                        ' non-Normal enum value, in ascending underlying value, that no summary
                        ' uses. Example: normal H and second M, with H already present, gives M.
                        ' If every level is taken, the value stays Normal.
                        If lnumNormalLevel IsNot Nothing Then
                            'normal level defined
                            If Not lobjDerivedUnitLoadLevels.Contains(lnumNormalLevel.Value) Then
                                'normal level not represented, add as level
                                lnumOperationLevel = lnumNormalLevel.Value
                            ElseIf lnumSecondLevel IsNot Nothing AndAlso Not lobjDerivedUnitLoadLevels.Contains(lnumSecondLevel.Value) Then
                                'second level not present, add as level
                                lnumOperationLevel = lnumSecondLevel.Value
                            Else
                                'find the first level not represented
                                Dim lnumTestLevel As OperatingLevelCodeType
                                For Each lnumTestLevel In System.Enum.GetValues(GetType(OperatingLevelCodeType))
                                    If lnumTestLevel <> OperatingLevelCodeType.Normal AndAlso Not lobjDerivedUnitLoadLevels.Contains(lnumTestLevel) Then
                                        lnumOperationLevel = lnumTestLevel
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        'Set the Operating level
                        lobjSummaryData.OperatingLevelCode = lnumOperationLevel

                    Else
                        lobjSummaryData.OperatingLevelCode = OperatingLevelCodeType.Normal
                    End If

                    lobjSummaryData.AverageGrossUnitLoad_ = Nothing

                    If Not lobjCurrentMonitorSystem Is Nothing Then
                        ' The reference method is defaulted from the system type. Unlisted types,
                        ' or no system found, give None.
                        Select Case lobjCurrentMonitorSystem.SystemTypeCode
                            Case SystemTypeCodeType.NOX
                                lobjSummaryData.ReferenceMethodCode = RefMethodCodeType.Item7E3A
                            Case SystemTypeCodeType.CO2, SystemTypeCodeType.O2
                                lobjSummaryData.ReferenceMethodCode = RefMethodCodeType.M3A
                            Case SystemTypeCodeType.FLOW
                                lobjSummaryData.ReferenceMethodCode = RefMethodCodeType.M2
                            Case SystemTypeCodeType.NOXC
                                lobjSummaryData.ReferenceMethodCode = RefMethodCodeType.M7E 'M7, M7A, M7C or M7E
                            Case SystemTypeCodeType.SO2
                                lobjSummaryData.ReferenceMethodCode = RefMethodCodeType.M6C 'M6C or M6
                            Case SystemTypeCodeType.H2O, SystemTypeCodeType.H2OM
                                lobjSummaryData.ReferenceMethodCode = RefMethodCodeType.M4
                            Case Else
                                lobjSummaryData.ReferenceMethodCode = RefMethodCodeType.None
                        End Select
                    Else
                        lobjSummaryData.ReferenceMethodCode = RefMethodCodeType.None
                    End If

                    ' Every calculated result starts empty, with APS set to No. The recalculation
                    ' below fills in what the runs support.
                    lobjSummaryData.MeanCEMValue_ = Nothing
                    lobjSummaryData.MeanRATAReferenceValue_ = Nothing
                    lobjSummaryData.MeanDifference_ = Nothing
                    lobjSummaryData.StandardDeviationDifference_ = Nothing
                    lobjSummaryData.ConfidenceCoefficient_ = Nothing
                    lobjSummaryData.TValue_ = Nothing
                    lobjSummaryData.APSIndicator = XmlQACert.IndicatorType.No
                    lobjSummaryData.RelativeAccuracy_ = Nothing
                    lobjSummaryData.BiasAdjustmentFactor_ = Nothing
                    lobjSummaryData.CO2OrO2ReferenceMethodCode = CO2OrO2ReferenceMethodType.None
                    lobjSummaryData.StackDiameter_ = Nothing
                    lobjSummaryData.StackArea_ = Nothing
                    lobjSummaryData.NumberOfTraversePoints_ = Nothing
                    lobjSummaryData.CalculatedWAF_ = Nothing
                    lobjSummaryData.DefaultWAF_ = Nothing

                    'Add to current rata node
                    lobjCurrentRATAData.RATASummaryData.Add(lobjSummaryData)

                    'Recalculate all RATAData items, including the new one
                    DataPrep_RATA.RecalculateRATAData(lobjCurrentMonitorSystem, lobjCurrentLoadData, lobjCurrentRATAData, mmpMonPlan.ReportsOzoneSeasonOnly_, False)

                    'Recalc the test summary rata
                    DataPrep_RATA.RecalulateTestSummaryForRATA(lobjRATATestSummary)
                    'Set the test summary app to update data on completion
                    Rata1.QATestSummaryData = lobjRATATestSummary

                Else
                    'We must be adding a new level to the RATASummaryData
                    RaiseMessage(SeverityLevel.Error, "BUIQA-0101", "Unable to determine data type to add node to.")
                End If

                'Update the conflict display as needed
                If tsbEvaluate.Checked Then LoadConflictGrid()

            Catch ex As Exception
                ' Errors are shown to the user and also raised as a message, so they reach both
                ' the screen and the message list.
                MsgBox("Error in processing add node click event:  " & ex.Message, MsgBoxStyle.Critical)
                RaiseMessage(SeverityLevel.Error, "BUIQA-0202", ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Handles the delete button. The selected run or cylinder is removed from the viewed list, or
    ''' the viewed summary is removed from its RATA item. Run and summary deletions then recalculate
    ''' the results.
    ''' </summary>
    Private Sub tsbDeleteNode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbDeleteNode.Click
        'Delete the node and all associated children
        'If a RATARunData element then delete just the run and re-average the editor grid

        'Get the current node
        Dim lobjCurrentViewedData As Object = Rata1.ViewedTestSummaryElement
        Dim lobjRATATestSummary As TestSummaryData = Rata1.QATestSummaryData

        ' Both the test summary and the viewed element are needed to choose what to delete.
        ' Missing either raises a message and changes nothing.
        If lobjRATATestSummary Is Nothing OrElse lobjCurrentViewedData Is Nothing Then
            RaiseMessage(SeverityLevel.Error, "BUIQA-0102", "Unable to determine data type to delete node from.")
        Else

            Try

                'Retrieve the associated unit stack pipe
                Dim lobjUnitStackPipe As IUnitStackPipe = mmpMonPlan.FindUnitStackPipe_(lobjRATATestSummary.USPID)
                ' With no unit stack pipe in the plan, nothing is deleted and no message is
                ' raised.
                If lobjUnitStackPipe Is Nothing Then Exit Sub
                Dim lobjCurrentMonitorSystem As MonitoringSystemData = lobjUnitStackPipe.FindMonSystem_(lobjRATATestSummary.MonitoringSystemID)

                'Determining the last DateTime of the test prior to deletion.
                Dim lobjLastDateTimeOfTest As DateTime? = Nothing
                Dim lobjCurrentLoadData As MonitoringLoadData = Nothing


                'Is the data a republished data set?
                Dim lblnContainsRepublishedData As Boolean = False
                ' The republished flag is set if any qualification record claims Republished.
                ' OrElse keeps it true once it is set.
                If lobjRATATestSummary.TestQualificationData Is Nothing = False Then

                    For Each lobjTestQualificationData As TestQualificationData In lobjRATATestSummary.TestQualificationData
                        lblnContainsRepublishedData = lblnContainsRepublishedData OrElse lobjTestQualificationData.TestClaimCode = TestClaimCodeType.NLE
                    Next

                End If

                If TypeOf lobjCurrentViewedData Is List(Of RATARunData) Then
                    'We're deleting a run from the list

                    'get the selected run data
                    Dim lobjRunDataList As List(Of RATARunData) = TryCast(lobjCurrentViewedData, List(Of RATARunData))
                    Dim lobjSelectedRunData As RATARunData = Rata1.SelectedRATARunDataElement

                    ' A run can only be deleted when the viewed list and a selected run are both
                    ' present.
                    If lobjRunDataList Is Nothing OrElse lobjSelectedRunData Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BUIQA-0103", "Unable to determine data types for run data deletion.")
                        Exit Sub
                    Else
                        'Remove the run from the list
                        If lobjRunDataList.Contains(lobjSelectedRunData) Then
                            lobjRunDataList.Remove(lobjSelectedRunData)
                        Else
                            RaiseMessage(SeverityLevel.Error, "BUIQA-0104", "Cannot delete item from collection, item not found.")
                        End If

                        'Determining the last run's end Date
                        'load the current load data and attached parent data and list
                        For Each lobjRunData As RATARunData In lobjRunDataList
                            If lobjLastDateTimeOfTest.HasValue Then
                                If lobjRunData.EndDateTime_.HasValue AndAlso lobjRunData.EndDateTime_ > lobjLastDateTimeOfTest Then
                                    lobjLastDateTimeOfTest = lobjRunData.EndDateTime_
                                End If
                            Else
                                lobjLastDateTimeOfTest = lobjRunData.EndDateTime_
                            End If
                        Next

                        'Load the data from the last endDateTime
                        If lobjLastDateTimeOfTest Is Nothing Then
                            lobjLastDateTimeOfTest = memmInputs.LastDateTimeInQuarter
                        End If

                        ' The load is looked up from the runs left after the deletion, not from
                        ' the deleted run.
                        lobjCurrentLoadData = lobjUnitStackPipe.FindMonitorLoad_(lobjLastDateTimeOfTest.Value)

                        'Find the rata data and summary data elements
                        Dim lobjSummaryData As RATASummaryData = Nothing
                        Dim lobjRATAData As RATAData = Nothing
                        For Each lrecData As Object In lobjRATATestSummary.Items
                            Dim lobjItemRATAData As RATAData = TryCast(lrecData, RATAData)
                            If lobjItemRATAData IsNot Nothing AndAlso lobjItemRATAData.RATASummaryData IsNot Nothing Then
                                For Each lrecSummaryData As RATASummaryData In lobjItemRATAData.RATASummaryData
                                    If lrecSummaryData.RATARunData Is lobjRunDataList Then
                                        lobjSummaryData = lrecSummaryData
                                        lobjRATAData = lobjItemRATAData
                                        Exit For
                                    ElseIf lobjSummaryData IsNot Nothing Then
                                        'the list union has been completed, exit for each loop
                                        Exit For
                                    End If
                                Next
                            End If
                            If lobjSummaryData IsNot Nothing Then
                                'we've found the SummaryData, exit the for each loop
                                Exit For
                            End If
                        Next

                        'Recalculate
                        DataPrep_RATA.OrderRATARunDataList(lobjRunDataList)
                        DataPrep_RATA.RecalculateRATASummaryData(lobjCurrentMonitorSystem, lobjSummaryData)
                        DataPrep_RATA.RecalculateRATAData(lobjCurrentMonitorSystem, lobjCurrentLoadData, lobjRATAData, mmpMonPlan.ReportsOzoneSeasonOnly_, lblnContainsRepublishedData)
                        DataPrep_RATA.RecalulateTestSummaryForRATA(lobjRATATestSummary)

                        'If the deleted node has no children, then remove the delete button
                        If lobjRunDataList.Count = 0 Then tsbDeleteNode.Enabled = False

                        'Update the display
                        Rata1.RefreshActiveDisplay()
                        Rata1_DataEdited(Me, New EventArgs)
                    End If

                ElseIf TypeOf lobjCurrentViewedData Is List(Of ProtocolGasData) Then
                    'We have to be deleting a cylinder data from the list of node-level PGVP elements

                    'get the selected run data
                    Dim lobjCylinderDataList As List(Of ProtocolGasData) = TryCast(lobjCurrentViewedData, List(Of ProtocolGasData))
                    Dim lobjSelectedCylinderData As ProtocolGasData = Rata1.SelectedPGVPDataElement

                    ' A cylinder can only be deleted when the viewed list and a selected cylinder
                    ' are both present.
                    If lobjCylinderDataList Is Nothing OrElse lobjSelectedCylinderData Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BUIQA-0129", "Unable to determine data types for cylinder data deletion.")
                        Exit Sub
                    Else
                        'Remove the run from the list
                        If lobjCylinderDataList.Contains(lobjSelectedCylinderData) Then
                            lobjCylinderDataList.Remove(lobjSelectedCylinderData)
                        Else
                            RaiseMessage(SeverityLevel.Error, "BUIQA-0130", "Cannot delete item from collection, item not found.")
                        End If

                        'If the deleted node has no children, then remove the delete button
                        If lobjCylinderDataList.Count = 0 Then tsbDeleteNode.Enabled = False

                        'Update the display
                        Rata1.RefreshActiveDisplay()
                    End If

                ElseIf TypeOf lobjCurrentViewedData Is RATASummaryData Then

                    'get the data attached to the selected node
                    Dim lobjSummaryData As RATASummaryData = TryCast(lobjCurrentViewedData, RATASummaryData)

                    'Determining the last run's end Date
                    'load the current load data and attached parent data and list
                    Dim lobjRataData As RATAData = Nothing
                    For Each lrecData As Object In lobjRATATestSummary.Items
                        Dim lobjItemRATAData As RATAData = TryCast(lrecData, RATAData)
                        If lobjItemRATAData IsNot Nothing AndAlso lobjItemRATAData.RATASummaryData IsNot Nothing Then
                            'find and remove the summary data from the list
                            If lobjItemRATAData.RATASummaryData.Contains(lobjSummaryData) Then
                                'Remove the run from the list
                                lobjItemRATAData.RATASummaryData.Remove(lobjSummaryData)
                                lobjRataData = lobjItemRATAData

                                'Do not exit from both for-each loops, the search for the last run date may be in a later rata element
                            End If

                            'Find the latest run end date
                            For Each lobjSummary As RATASummaryData In lobjItemRATAData.RATASummaryData
                                If lobjSummary IsNot Nothing AndAlso lobjSummary.RATARunData IsNot Nothing Then
                                    'load the current load data and attached parent data and list
                                    For Each lobjRunData As RATARunData In lobjSummary.RATARunData
                                        If lobjLastDateTimeOfTest.HasValue Then
                                            If lobjRunData.EndDateTime_.HasValue AndAlso lobjRunData.EndDateTime_ > lobjLastDateTimeOfTest Then
                                                lobjLastDateTimeOfTest = lobjRunData.EndDateTime_
                                            End If
                                        Else
                                            lobjLastDateTimeOfTest = lobjRunData.EndDateTime_
                                        End If
                                    Next

                                End If
                            Next

                        End If
                    Next

                    'Load the data from the last endDateTime
                    If lobjLastDateTimeOfTest Is Nothing Then
                        lobjLastDateTimeOfTest = memmInputs.LastDateTimeInQuarter
                    End If

                    lobjCurrentLoadData = lobjUnitStackPipe.FindMonitorLoad_(lobjLastDateTimeOfTest.Value)

                    'Recalculate
                    DataPrep_RATA.RecalculateRATAData(lobjCurrentMonitorSystem, lobjCurrentLoadData, lobjRataData, mmpMonPlan.ReportsOzoneSeasonOnly_, lblnContainsRepublishedData)
                    DataPrep_RATA.RecalulateTestSummaryForRATA(lobjRATATestSummary)
                    Rata1.QATestSummaryData = lobjRATATestSummary

                Else
                    'We must be deleting a level from the RATASummaryData or a RATA node
                    RaiseMessage(SeverityLevel.Error, "BUIQA-0105", "Unable to determine data type to delete node from.")
                End If

                'Update the conflict display as needed
                If tsbEvaluate.Checked Then LoadConflictGrid()

            Catch ex As Exception
                MsgBox("Error in processing delete node click event:  " & ex.Message, MsgBoxStyle.Critical)
                RaiseMessage(SeverityLevel.Error, "BUIQA-0203", ex.Message)
            End Try

        End If

    End Sub

End Class
End Namespace
