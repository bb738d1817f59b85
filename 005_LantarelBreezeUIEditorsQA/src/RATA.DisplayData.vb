' Loads the RATA test data held in mtsdTestData into this editor's navigation strip, text boxes
' and Xceed grids. SetNavigationBar builds one button per navigable piece of data and stores that
' object in the button's Tag; every button shares the same CheckStateChanged and Click handlers.
' DisplayTestSummary, DisplayRATASummary, DisplayRATARunData and LoadPGVPData each take a
' parameter of the type stored in one kind of Tag. DisplayRATARunData rebuilds a three-level grid
' of run rows, flow rows and traverse rows, records the list in mLoadedRATAList, and then runs the
' selection handler. DisplayFlowRunData and DisplayTraverseData have the InitializingDetailGrid
' signature and fill a detail grid from its parent row's Tag. mblnReadOnly controls which summary
' fields can be edited.
Imports Lantarel.Breeze.XmlQACert
Imports Xceed.Grid

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl

    'Holds onto the test summary data

    Private Sub SetNavigationBar()
        ' SuspendLayout is paired with the ResumeLayout at the end, so the strip is laid out once
        ' rather than after every Add.
        tsNodeNavigation.SuspendLayout()

        'Cleans up the events before clear or GC will occur
        Dim tsbButton As ToolStripButton
        ' Only ToolStripButtons had handlers attached. Separators fail the TryCast and are
        ' skipped.
        For Each tsiItem As ToolStripItem In tsNodeNavigation.Items
            tsbButton = TryCast(tsiItem, ToolStripButton)
            If tsbButton IsNot Nothing Then
                RemoveHandler tsbButton.CheckStateChanged, AddressOf NavigationNodeCheckState_Changed
                RemoveHandler tsbButton.Click, AddressOf NavigationNodeButton_Click
            End If
        Next

        ' The strip is rebuilt from scratch, and the order of Add calls below sets the order of
        ' the buttons.
        tsNodeNavigation.Items.Clear()

        Dim tsbSummary As ToolStripButton

        ' With data, the order is as follows. For each item there is a Test Summary button, then a
        ' summary button and a data button for each load level. After that come one Qualification
        ' button per qualification entry and one gas/tester button. Every button is followed by a
        ' separator.
        If mtsdTestData IsNot Nothing Then
            For Each ocpTests As Object In mtsdTestData.Items
                tsbSummary = New ToolStripButton
                ' An item that is not RATAData still gets a Test Summary button, but its Tag is
                ' Nothing and no level buttons follow it.
                Dim ratData As XmlQACert.RATAData = TryCast(ocpTests, XmlQACert.RATAData)
                tsbSummary.Text = "Test Summary"
                tsbSummary.ToolTipText = "Test Summary"
                'make sure not to confuse the compound graphic
                tsbSummary.CheckState = CheckState.Unchecked
                tsbSummary.DisplayStyle = ToolStripItemDisplayStyle.Text
                tsbSummary.Tag = ratData
                AddHandler tsbSummary.CheckStateChanged, AddressOf NavigationNodeCheckState_Changed
                AddHandler tsbSummary.Click, AddressOf NavigationNodeButton_Click
                tsNodeNavigation.Items.Add(tsbSummary)
                tsNodeNavigation.Items.Add(New ToolStripSeparator)

                If ratData IsNot Nothing Then
                    ' The level count picks the labels. With two or more summaries, each label
                    ' includes that level's operating-level name so the pairs can be told apart.
                    ' With exactly one summary, the fixed run labels are used.
                    Dim numLevels As Integer = ratData.RATASummaryData.Count
                    Dim tsbLoadSummary As ToolStripButton

                    Dim tsbLoadData As ToolStripButton
                    For Each rateSumm As RATASummaryData In ratData.RATASummaryData

                        tsbLoadSummary = New ToolStripButton
                        If numLevels > 1 Then
                            ' The first enum name of the level code fills the placeholder in the
                            ' format constant.
                            tsbLoadSummary.Text = String.Format(MCONST_LOADSUMM_FORMAT, Lantarel.Common.General.FirstEnumName(rateSumm.OperatingLevelCode))
                            tsbLoadSummary.ToolTipText = tsbLoadSummary.Text
                        Else
                            tsbLoadSummary.Text = MCONST_RUNSUMM_FORMAT
                            tsbLoadSummary.ToolTipText = tsbLoadSummary.Text
                        End If
                        'make sure not to confuse the compound graphic
                        tsbLoadSummary.CheckState = CheckState.Unchecked
                        tsbLoadSummary.DisplayStyle = ToolStripItemDisplayStyle.Text
                        ' The summary button carries the RATASummaryData itself, which is the
                        ' parameter type of DisplayRATASummary.
                        tsbLoadSummary.Tag = rateSumm
                        AddHandler tsbLoadSummary.CheckStateChanged, AddressOf NavigationNodeCheckState_Changed
                        AddHandler tsbLoadSummary.Click, AddressOf NavigationNodeButton_Click
                        tsNodeNavigation.Items.Add(tsbLoadSummary)
                        tsNodeNavigation.Items.Add(New ToolStripSeparator)

                        tsbLoadData = New ToolStripButton
                        If numLevels > 1 Then
                            tsbLoadData.Text = String.Format(MCONST_LOADDATA_FORMAT, Lantarel.Common.General.FirstEnumName(rateSumm.OperatingLevelCode))
                            tsbLoadData.ToolTipText = tsbLoadData.Text
                        Else
                            tsbLoadData.Text = MCONST_RUNDATA_FORMAT
                            tsbLoadData.ToolTipText = tsbLoadData.Text
                        End If
                        'make sure not to confuse the compound graphic
                        tsbLoadData.CheckState = CheckState.Unchecked
                        tsbLoadData.DisplayStyle = ToolStripItemDisplayStyle.Text
                        ' The data button carries the summary's run list rather than the summary.
                        ' This matches the List(Of RATARunData) that DisplayRATARunData takes and
                        ' later matches by reference.
                        tsbLoadData.Tag = rateSumm.RATARunData
                        AddHandler tsbLoadData.CheckStateChanged, AddressOf NavigationNodeCheckState_Changed
                        AddHandler tsbLoadData.Click, AddressOf NavigationNodeButton_Click
                        tsNodeNavigation.Items.Add(tsbLoadData)
                        tsNodeNavigation.Items.Add(New ToolStripSeparator)
                    Next

                End If
            Next

            ' All Qualification buttons share one label, so only their Tags distinguish them.
            For Each testQual As TestQualificationData In mtsdTestData.TestQualificationData
                Dim tsbTestQualData As New ToolStripButton()

                tsbTestQualData.Text = "Qualification"
                tsbTestQualData.ToolTipText = tsbTestQualData.Text
                tsbTestQualData.CheckState = CheckState.Unchecked
                tsbTestQualData.DisplayStyle = ToolStripItemDisplayStyle.Text
                tsbTestQualData.Tag = testQual
                AddHandler tsbTestQualData.CheckStateChanged, AddressOf NavigationNodeCheckState_Changed
                AddHandler tsbTestQualData.Click, AddressOf NavigationNodeButton_Click
                tsNodeNavigation.Items.Add(tsbTestQualData)
                tsNodeNavigation.Items.Add(New ToolStripSeparator)
            Next

            ' Exactly one gas/tester button is added whenever test data exists. It carries the
            ' whole ProtocolGasData list, the type LoadPGVPData takes.
            Dim tsbProtocolGasData As New ToolStripButton()

            tsbProtocolGasData.Text = "Gas Cylinder Info / Stack Tester Qualifications"
            tsbProtocolGasData.ToolTipText = tsbProtocolGasData.Text
            tsbProtocolGasData.CheckState = CheckState.Unchecked
            tsbProtocolGasData.DisplayStyle = ToolStripItemDisplayStyle.Text
            tsbProtocolGasData.Tag = mtsdTestData.ProtocolGasData
            AddHandler tsbProtocolGasData.CheckStateChanged, AddressOf NavigationNodeCheckState_Changed
            AddHandler tsbProtocolGasData.Click, AddressOf NavigationNodeButton_Click
            tsNodeNavigation.Items.Add(tsbProtocolGasData)
            tsNodeNavigation.Items.Add(New ToolStripSeparator)
        Else

            ' Without test data the strip holds a single Test Summary button with a Nothing Tag
            ' and no separator.
            tsbSummary = New ToolStripButton
            tsbSummary.Text = "Test Summary"
            tsbSummary.ToolTipText = "Test Summary"
            'make sure not to confuse the compound graphic
            tsbSummary.CheckState = CheckState.Unchecked
            tsbSummary.DisplayStyle = ToolStripItemDisplayStyle.Text
            tsbSummary.Tag = Nothing
            AddHandler tsbSummary.CheckStateChanged, AddressOf NavigationNodeCheckState_Changed
            AddHandler tsbSummary.Click, AddressOf NavigationNodeButton_Click
            tsNodeNavigation.Items.Add(tsbSummary)

        End If

        ' Applies the layout deferred by SuspendLayout.
        tsNodeNavigation.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Header fields come from mtsdTestData, while the four RATA fields come from the rataData
    ''' parameter. A Nothing rataData therefore blanks only those four boxes, but a Nothing
    ''' mtsdTestData blanks everything, even if rataData is supplied.
    ''' </summary>
    Private Sub DisplayTestSummary(ByVal rataData As XmlQACert.RATAData)

        If mtsdTestData IsNot Nothing Then

            txtUSPID.Text = mtsdTestData.USPID

            txtMID.Text = mtsdTestData.MonitoringSystemID
            txtTestNumber.Text = mtsdTestData.TestNumber

            'Handle an empty enum case
            If mtsdTestData.TestReasonCode = TestReasonCodeType.Blank Then
                cmbTestReason.Text = ""
            Else
                cmbTestReason.Text = Lantarel.Common.General.FirstEnumName(mtsdTestData.TestReasonCode)
            End If

            'Handle an empty enum case
            If mtsdTestData.TestResultCode = TestSummaryTestResultCodeType.Blank Then
                txtTestResult.Text = ""
            Else
                txtTestResult.Text = Lantarel.Common.General.FirstEnumName(mtsdTestData.TestResultCode)
            End If


            ' The begin and end times are nullable. Missing values show as empty, and present
            ' values use the current culture's default DateTime text.
            If mtsdTestData.BeginDateTime_.HasValue Then
                txtBeginTime.Text = mtsdTestData.BeginDateTime_.Value.ToString
            Else
                txtBeginTime.Text = ""
            End If

            If mtsdTestData.EndDateTime_.HasValue Then
                txtEndTime.Text = mtsdTestData.EndDateTime_.Value.ToString
            Else
                txtEndTime.Text = ""
            End If

            ' Only IndicatorType.Yes checks the box. Any other indicator value leaves it
            ' unchecked.
            chkGracePeriod.Checked = (mtsdTestData.GracePeriodIndicator = IndicatorType.Yes)
            txtComment.Text = mtsdTestData.TestComment

            If rataData IsNot Nothing Then
                txtLoadLevelCount.Text = rataData.NumberOfLoadLevels

                txtRelativeAccuracy.Text = rataData.RelativeAccuracy

                'Handle an empty enum case
                If rataData.RATAFrequencyCode = Nothing Then
                    cmbFrequency.Text = ""
                Else
                    ' An enum name starting with "Item", in any letter case, has those four
                    ' characters removed before display. For example, a name of the form Item4X
                    ' would show as 4X. Other names are shown unchanged.
                    If Lantarel.Common.General.FirstEnumName(rataData.RATAFrequencyCode).ToUpper.StartsWith("ITEM") Then
                        cmbFrequency.Text = Lantarel.Common.General.FirstEnumName(rataData.RATAFrequencyCode).Remove(0, 4)
                    Else
                        cmbFrequency.Text = Lantarel.Common.General.FirstEnumName(rataData.RATAFrequencyCode)
                    End If
                End If

                txtBAF.Text = rataData.OverallBiasAdjustmentFactor


            Else
                ' The test exists but no RATA item was given, so only the load-level fields are
                ' cleared.
                txtLoadLevelCount.Text = ""
                txtRelativeAccuracy.Text = ""
                cmbFrequency.Text = ""
                txtBAF.Text = ""
            End If

        Else

            ' No test data at all: every field in the summary panel is reset, including the RATA
            ' ones.
            txtUSPID.Text = ""

            txtMID.Text = ""
            txtTestNumber.Text = ""
            cmbTestReason.Text = ""
            txtTestResult.Text = ""
            txtBeginTime.Text = ""
            txtEndTime.Text = ""
            chkGracePeriod.Checked = False
            txtComment.Text = ""
            txtLoadLevelCount.Text = ""
            txtRelativeAccuracy.Text = ""
            cmbFrequency.Text = ""
            txtBAF.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Fills the load-level panel from one summary and sets which CO2/O2 and stack fields can be
    ''' edited. A Nothing summary blanks the panel.
    ''' </summary>
    Private Sub DisplayRATASummary(ByVal rataSummary As RATASummaryData)

        If rataSummary IsNot Nothing Then

            ' The operating level uses the plain first enum name, while the reference method codes
            ' below go through UserFriendlyEnumText.
            cmbLoadOpLevel.Text = Lantarel.Common.General.FirstEnumName(rataSummary.OperatingLevelCode)

            txtLoadAvgLoad.Text = rataSummary.AverageGrossUnitLoad

            ' A zero (default) reference method code is shown as empty.
            If rataSummary.ReferenceMethodCode = Nothing Then
                cmbLoadRefMethod.Text = ""
            Else
                cmbLoadRefMethod.Text = QACertMain.QACertMainCommon.UserFriendlyEnumText(rataSummary.ReferenceMethodCode)
            End If

            txtLoadCEMValue.Text = rataSummary.MeanCEMValue
            txtLoadRATAValue.Text = rataSummary.MeanRATAReferenceValue
            txtLoadDiff.Text = rataSummary.MeanDifference
            txtLoadStdDeviation.Text = rataSummary.StandardDeviationDifference
            txtLoadConfidenceCoef.Text = rataSummary.ConfidenceCoefficient
            txtLoadTValue.Text = rataSummary.TValue
            chkLoadAPS.Checked = (rataSummary.APSIndicator = IndicatorType.Yes)
            txtLoadRelativeAccuracy.Text = rataSummary.RelativeAccuracy
            txtLoadBAF.Text = rataSummary.BiasAdjustmentFactor

            Select Case rataSummary.ReferenceMethodCode
                ' The CO2/O2 reference and stack diameter/area are editable only for these
                ' reference methods, and only when the control is not read-only. Any other code
                ' locks them regardless of mblnReadOnly. This list is kept apart from the one in
                ' DisplayRATARunData, which also takes M2H, so a change to one does not reach the
                ' other.
                Case RefMethodCodeType.Item2F, RefMethodCodeType.Item2G, RefMethodCodeType.Item2FH _
                        , RefMethodCodeType.Item2GH, RefMethodCodeType.Item2FJ _
                        , RefMethodCodeType.Item2GJ, RefMethodCodeType.Item2J
                    ' Editability is set before the values are written, so the Text assignments
                    ' below run whatever the lock state is.
                    cmbLoadCO2O2Ref.Enabled = Not mblnReadOnly
                    txtLoadStackDiam.ReadOnly = mblnReadOnly
                    txtLoadStackArea.ReadOnly = mblnReadOnly
                Case Else
                    cmbLoadCO2O2Ref.Enabled = False
                    txtLoadStackDiam.ReadOnly = True
                    txtLoadStackArea.ReadOnly = True

            End Select

            ' The CO2/O2 code is checked against its explicit Blank member, not against Nothing.
            If rataSummary.CO2OrO2ReferenceMethodCode = CO2OrO2ReferenceMethodType.Blank Then
                cmbLoadCO2O2Ref.Text = ""
            Else
                cmbLoadCO2O2Ref.Text = QACertMain.QACertMainCommon.UserFriendlyEnumText(rataSummary.CO2OrO2ReferenceMethodCode)
            End If

            txtLoadStackDiam.Text = rataSummary.StackDiameter
            txtLoadStackArea.Text = rataSummary.StackArea
            txtLoadTraversePoints.Text = rataSummary.NumberOfTraversePoints
            txtLoadCalcWAF.Text = rataSummary.CalculatedWAF
            txtLoadDefaultWAF.Text = rataSummary.DefaultWAF

        Else
            ' Only the values are cleared here. The Enabled and ReadOnly state left by the last
            ' non-empty summary stays as it was.
            cmbLoadOpLevel.Text = ""
            txtLoadAvgLoad.Text = ""
            cmbLoadRefMethod.Text = ""
            txtLoadCEMValue.Text = ""
            txtLoadRATAValue.Text = ""
            txtLoadDiff.Text = ""
            txtLoadStdDeviation.Text = ""
            txtLoadConfidenceCoef.Text = ""
            txtLoadTValue.Text = ""
            chkLoadAPS.Checked = False
            txtLoadRelativeAccuracy.Text = ""
            txtLoadBAF.Text = ""

            cmbLoadCO2O2Ref.Text = ""
            txtLoadStackDiam.Text = ""
            txtLoadStackArea.Text = ""
            txtLoadTraversePoints.Text = ""
            txtLoadCalcWAF.Text = ""
            txtLoadDefaultWAF.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Tears down all three grid levels, decides whether flow columns are needed, rebuilds the rows
    ''' from the run list, and selects the last run.
    ''' </summary>
    Private Sub DisplayRATARunData(ByVal rataData As List(Of XmlQACert.RATARunData))
        Dim grdRow As Xceed.Grid.DataRow = Nothing
        Dim grdFlowRow As Xceed.Grid.DataRow


        'Xceed Reverse engineer
        xceedRunGrid.HeaderRows.Clear()

        'Clear out the Flow Detail grid rows (and maybe X rows)
        For Each grdRow In xceedRunGrid.DataRows
            ' Tags are cleared at every nesting level before the rows are dropped, so removed rows
            ' no longer hold the data objects.
            grdRow.Tag = Nothing
            'For the flow detail grid
            If grdRow.DetailGrids IsNot Nothing AndAlso grdRow.DetailGrids.Count > 0 Then
                For Each grdFlowRow In grdRow.DetailGrids(0).DataRows
                    grdFlowRow.Tag = Nothing
                    'For the Over Grid
                    If grdFlowRow.DetailGrids IsNot Nothing AndAlso grdFlowRow.DetailGrids.Count > 0 Then
                        For Each grdTraverseRow As Xceed.Grid.DataRow In grdFlowRow.DetailGrids(0).DataRows
                            grdTraverseRow.Tag = Nothing
                        Next
                        ' The traverse template is cleared and the detail grids refreshed before
                        ' the flow grid's own rows are removed below.
                        grdFlowRow.DetailGrids(0).DetailGridTemplates.Clear()
                        grdFlowRow.DetailGrids(0).UpdateDetailGrids()
                    End If

                    'For the Under Grid
                    If grdFlowRow.DetailGrids.Count > 0 Then
                        grdFlowRow.DetailGrids(0).DataRows.Clear()
                    End If

                Next

                'For the Under Grid
                If grdRow.DetailGrids.Count > 0 Then
                    grdRow.DetailGrids(0).DataRows.Clear()
                    grdRow.DetailGrids(0).DetailGridTemplates.Clear()
                    grdRow.DetailGrids(0).UpdateDetailGrids()
                End If
            End If
        Next

        'For the Over Grid
        xceedRunGrid.DataRows.Clear()
        ' Clearing the templates and calling UpdateDetailGrids leaves no detail layout behind, so
        ' SetupGridColumns builds the layout afresh on every call.
        xceedRunGrid.DetailGridTemplates.Clear()

        xceedRunGrid.UpdateDetailGrids()

        ' The run list does not carry its reference method. The flag is therefore found by
        ' searching mtsdTestData for the summary that owns this exact list.
        Dim blnHasCO2O2 As Boolean = False

        If rataData IsNot Nothing Then

            For Each ocpRATA As Object In mtsdTestData.Items
                Dim rata As RATAData = TryCast(ocpRATA, RATAData)
                If rata IsNot Nothing Then
                    For Each summary As RATASummaryData In rata.RATASummaryData
                        ' Is compares references, so a list that is not the summary's own instance
                        ' never matches and leaves the flag False. This list includes M2H, unlike
                        ' the list in DisplayRATASummary.
                        If summary.RATARunData Is rataData Then
                            Select Case summary.ReferenceMethodCode
                                Case RefMethodCodeType.Item2F, RefMethodCodeType.Item2G, RefMethodCodeType.Item2FH _
                                        , RefMethodCodeType.Item2GH, RefMethodCodeType.Item2FJ, RefMethodCodeType.M2H _
                                        , RefMethodCodeType.Item2J, RefMethodCodeType.Item2GJ
                                    blnHasCO2O2 = True
                            End Select
                        End If
                        ' Once a match is found, both loops stop early.
                        If blnHasCO2O2 Then
                            Exit For
                        End If
                    Next

                End If
                If blnHasCO2O2 Then
                    Exit For
                End If
            Next
        End If

        'Xceed reverse engineer line
        SetupGridColumns(blnHasCO2O2)


        ' Each run gets one top-level row. Flow and traverse rows are filled here only when the
        ' CO2/O2 flag chose the flow layout.
        If rataData IsNot Nothing AndAlso rataData.Count > 0 Then

            For Each ocrData As RATARunData In rataData
                'Load up the grids for the current load level
                grdRow = xceedRunGrid.DataRows.AddNew()

                'Xceed reverse engineer line
                grdRow.Tag = ocrData
                ' The Tag is set before SetDataRowCells, and EndEdit commits the new row to the
                ' grid.
                SetDataRowCells(grdRow, ocrData)
                grdRow.EndEdit()

                If blnHasCO2O2 Then
                    ' FlowRATARunData is a single object, so each run has at most one flow row.
                    If ocrData.FlowRATARunData IsNot Nothing Then
                        If grdRow.DetailGrids.Count > 0 Then
                            Dim grdRataGrid As DetailGrid = grdRow.DetailGrids(0)
                            Dim objRATARun As FlowRATARunData = ocrData.FlowRATARunData
                            ' The detail header height is fitted to its header text before rows
                            ' are added.
                            grdRataGrid.HeaderRows(0).Height = grdRataGrid.HeaderRows(0).GetFittedHeight(AutoHeightMode.Header)

                            grdFlowRow = grdRataGrid.DataRows.AddNew()

                            'Xceed reverse engineer line
                            grdFlowRow.Tag = objRATARun
                            SetDataRowCells(grdFlowRow, objRATARun)
                            ' Detail rows are left unselected so that only the top-level selection
                            ' made below drives the selection handler.
                            grdFlowRow.IsSelected = False
                            grdFlowRow.EndEdit()

                            If objRATARun.RATATraverseData IsNot Nothing Then
                                If grdFlowRow.DetailGrids.Count > 0 Then

                                    Dim grdTraverseGrid As DetailGrid = grdFlowRow.DetailGrids(0)
                                    grdTraverseGrid.HeaderRows(0).Height = grdTraverseGrid.HeaderRows(0).GetFittedHeight(AutoHeightMode.Header)

                                    Dim grdTraverseRow As Xceed.Grid.DataRow
                                    For Each ocoTraverse As RATATraverseData In objRATARun.RATATraverseData
                                        ' Nothing entries in the traverse list are skipped here.
                                        If ocoTraverse IsNot Nothing Then
                                            grdTraverseRow = grdTraverseGrid.DataRows.AddNew
                                            'Xceed reverse engineer part 2
                                            grdTraverseRow.Tag = ocoTraverse
                                            SetDataRowCells(grdTraverseRow, ocoTraverse)
                                            grdTraverseRow.IsSelected = False
                                            grdTraverseRow.EndEdit()
                                        End If
                                    Next
                                End If
                            End If

                        End If 'End handling the Over Detail grid
                    End If
                End If
            Next

            'Selects only the last row, so the last row of RATA data shows on the Data Grid
            For idxRow As Integer = 0 To xceedRunGrid.DataRows.Count - 2
                ' Every row except the last is deselected. With one row the range is 0 To -1 and
                ' the loop does not run.
                xceedRunGrid.DataRows(idxRow).IsSelected = False
            Next
            ' For example, with three runs, rows 0 and 1 are deselected and row 2 is selected (if
            ' selectable) and scrolled into view.
            grdRow = xceedRunGrid.DataRows(xceedRunGrid.DataRows.Count - 1)
            If grdRow.CanBeSelected Then
                grdRow.IsSelected = True
            End If
            grdRow.BringIntoView()

        Else
            ' An empty or Nothing list shows the placeholder header row. The HeaderRows.Clear at
            ' the start of the next call removes it.
            xceedRunGrid.HeaderRows.Add(mNoRunDataRow)
        End If
        ' Records the list now on display, Nothing included, for use elsewhere in the class.
        mLoadedRATAList = rataData
        ' The handler is called directly so the dependent display refreshes even when rebuilding
        ' the grid raised no selection change, as with an empty grid.
        xceedRunGrid_SelectedRowsChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Fills a flow detail grid when it initializes. The flow object is read from the parent run
    ''' row's Tag, so a Tag that is not RATARunData, or a run without flow data, leaves the grid
    ''' empty. At most one row is added.
    ''' </summary>
    Private Sub DisplayFlowRunData(ByVal sender As Object, ByVal e As Xceed.Grid.InitializingDetailGridEventArgs)
        Dim grdDetailGrid As Xceed.Grid.DetailGrid = e.Grid
        Dim grdDataRow As Xceed.Grid.DataRow

        Dim rataRun As RATARunData = TryCast(e.Grid.ParentDataRow.Tag, RATARunData)
        Dim flowRun As FlowRATARunData = Nothing
        If rataRun IsNot Nothing Then
            flowRun = rataRun.FlowRATARunData
        End If


        If flowRun IsNot Nothing Then
            grdDataRow = grdDetailGrid.DataRows.AddNew
            'Xceed reverse engineer part 2
            grdDataRow.Tag = flowRun
            SetDataRowCells(grdDataRow, flowRun)
            grdDataRow.EndEdit()
        End If


    End Sub

    ''' <summary>
    ''' Fills a traverse detail grid from the FlowRATARunData in its parent row's Tag, adding one
    ''' row per list entry in list order. Unlike the eager fill in DisplayRATARunData, Nothing
    ''' entries are not skipped here.
    ''' </summary>
    Private Sub DisplayTraverseData(ByVal sender As Object, ByVal e As Xceed.Grid.InitializingDetailGridEventArgs)
        Dim grdDetailGrid As Xceed.Grid.DetailGrid = e.Grid
        Dim grdDataRow As Xceed.Grid.DataRow

        Dim flowRun As FlowRATARunData = TryCast(e.Grid.ParentDataRow.Tag, FlowRATARunData)
        Dim traverseData As List(Of XmlQACert.RATATraverseData) = Nothing
        If flowRun IsNot Nothing Then
            traverseData = flowRun.RATATraverseData
        End If

        If traverseData IsNot Nothing Then
            For Each ocoTraverse As RATATraverseData In traverseData
                grdDataRow = grdDetailGrid.DataRows.AddNew
                'Xceed reverse engineer part 2
                grdDataRow.Tag = ocoTraverse
                SetDataRowCells(grdDataRow, ocoTraverse)
                grdDataRow.EndEdit()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Refills the gas cylinder grid using the same clear, rebuild and select-last pattern as the
    ''' run grid, but without detail levels or BringIntoView.
    ''' </summary>
    Private Sub LoadPGVPData(ByVal pgvpData As List(Of XmlQACert.ProtocolGasData))
        Dim grdDataRow As Xceed.Grid.DataRow = Nothing

        'Xceed reverse engineer
        xgcPGVP.HeaderRows.Clear()

        For Each grdDataRow In xgcPGVP.DataRows
            'Release the old data before clearing the rows
            grdDataRow.Tag = Nothing

        Next

        ' Rows are removed only after their Tags have been released in the loop above.
        xgcPGVP.DataRows.Clear()


        ' A Nothing list and an empty list are treated alike: both show the placeholder row.
        If pgvpData IsNot Nothing AndAlso pgvpData.Count > 0 Then

            For Each ocpPGVP As ProtocolGasData In pgvpData


                grdDataRow = xgcPGVP.DataRows.AddNew()

                'Xceed reverse engineer
                grdDataRow.Tag = ocpPGVP
                SetDataRowCells(grdDataRow, ocpPGVP)
                grdDataRow.EndEdit()
            Next

            'Selects only the last row, so the last row of RATA data shows on the Data Grid
            For idxRow As Integer = 0 To xgcPGVP.DataRows.Count - 2
                ' Leaves only the last gas row eligible to stay selected.
                xgcPGVP.DataRows(idxRow).IsSelected = False
            Next
            ' The last row is selected only if the grid allows it, and it is not scrolled into
            ' view.
            grdDataRow = xgcPGVP.DataRows(xgcPGVP.DataRows.Count - 1)
            If grdDataRow.CanBeSelected Then
                grdDataRow.IsSelected = True
            End If
        Else

            ' The placeholder is removed again by the HeaderRows.Clear at the start of the next
            ' load.
            xgcPGVP.HeaderRows.Add(mNoPGVPDataRow)
        End If

    End Sub

    ''' <summary>
    ''' Refills the air emission testing grid with the same clear, rebuild and select-last steps as
    ''' LoadPGVPData, using mNoAETBDataRow as its empty placeholder.
    ''' </summary>
    Private Sub LoadAETBData(ByVal aetbData As List(Of XmlQACert.AirEmissionTestingData))
        Dim grdDataRow As Xceed.Grid.DataRow = Nothing

        'Xceed reverse engineer
        xgcAETB.HeaderRows.Clear()

        For Each grdDataRow In xgcAETB.DataRows
            'Release the old data before clearing the rows
            grdDataRow.Tag = Nothing

        Next

        ' Clearing after the Tag loop ensures no detached row still references an
        ' AirEmissionTestingData.
        xgcAETB.DataRows.Clear()


        If aetbData IsNot Nothing AndAlso aetbData.Count > 0 Then

            For Each ocpAETB As AirEmissionTestingData In aetbData


                grdDataRow = xgcAETB.DataRows.AddNew()

                'Xceed reverse engineer
                grdDataRow.Tag = ocpAETB
                SetDataRowCells(grdDataRow, ocpAETB)
                grdDataRow.EndEdit()
            Next

            'Selects only the last row, so the last row of RATA data shows on the Data Grid
            For idxRow As Integer = 0 To xgcAETB.DataRows.Count - 2
                ' As in the other grids, only the final row keeps its selection, so the most
                ' recent entry is the selected one.
                xgcAETB.DataRows(idxRow).IsSelected = False
            Next
            grdDataRow = xgcAETB.DataRows(xgcAETB.DataRows.Count - 1)
            If grdDataRow.CanBeSelected Then
                grdDataRow.IsSelected = True
            End If

        Else

            ' An empty or Nothing list shows this grid's own placeholder header row instead of
            ' data rows.
            xgcAETB.HeaderRows.Add(mNoAETBDataRow)
        End If

    End Sub


End Class
End Namespace
