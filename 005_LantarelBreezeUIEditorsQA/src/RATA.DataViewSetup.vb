' Loads a RATA QA test and its monitoring plan into the editor, and prepares the control's lists,
' grid editors and cylinder grid. The MonitorPlan setter, the QATestSummaryData setter and Setup
' share one sequence: store the inputs, hide the displays, call SetSystemData, rebuild the
' reference-method list from mmsdSystem, rebuild the navigation bar, show the first navigation
' item according to the type of its Tag, then call NavigationNodeButton_Click. Each of these paths
' also clears mLoadedRATAList. The two paths that load test data reload the PGVP and AETB grids,
' enable the control only when a test is present, and clear mblnEdited last. The constructor
' builds the grid editors before the PGVP columns that use them. ReadOnly switches the input
' controls and most grid columns in one pass.
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General
Imports Xceed.Grid

Namespace Lantarel.Breeze.UI.Editors.QA

Partial Public Class RATA
    Inherits UserControl
    Implements IQATestDataView


#Region "Scoped Variables"

    ''' <summary>
    ''' Hidden from the designer's property grid. The setter reloads the displays for the new plan.
    ''' It leaves mtsdTestData, Enabled, mblnEdited and the PGVP/AETB grids as they were.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property MonitorPlan() As MonitoringPlan Implements IQATestDataView.MonitorPlan
        Get
            Return mmpMonPlan
        End Get
        Set(ByVal value As MonitoringPlan)
            HideDisplays()
            mmpMonPlan = value
            'MODIFY the following method if other screen
            '  controls must be set with system data
            SetSystemData()

            ' This call builds its list from mmsdSystem, so it comes after SetSystemData here and
            ' in the other two load paths. When there is no system, the reference-method list is
            ' left empty.
            InitializeReferenceMethodComboBox()

            ' rebuild navigation bar
            SetNavigationBar()

            ' pick first navigation node
            Dim tstpNodeChoice As ToolStripItem = Nothing

            mLoadedRATAList = Nothing

            ' With an empty navigation bar, tstpNodeChoice stays Nothing. The test summary is then
            ' shown with no data, and NavigationNodeButton_Click receives Nothing as its sender.
            If tsNodeNavigation.Items.Count > 0 Then
                tstpNodeChoice = tsNodeNavigation.Items(0)
            End If

            If tstpNodeChoice Is Nothing OrElse tstpNodeChoice.Tag Is Nothing Then
                ' new report
                ' display opening data
                DisplayTestSummary(Nothing)

            ElseIf TypeOf tstpNodeChoice.Tag Is RATAData Then
                ' display test summary
                DisplayTestSummary(TryCast(tstpNodeChoice.Tag, RATAData))
            ElseIf TypeOf tstpNodeChoice.Tag Is RATASummaryData Then
                ' display test summary data
                DisplayRATASummary(TryCast(tstpNodeChoice.Tag, RATASummaryData))
            ElseIf TypeOf tstpNodeChoice.Tag Is List(Of RATARunData) Then
                ' display run data
                DisplayRATARunData(TryCast(tstpNodeChoice.Tag, List(Of RATARunData)))
            ElseIf TypeOf tstpNodeChoice.Tag Is TestQualificationData Then
                ' used to edit qualification... but
                'by passing the condition.
            Else
                ' A ProtocolGasData list tag only makes the PGVP/AETB panel visible. The grids in
                ' it are filled by LoadPGVPData and LoadAETBData, which this setter does not call.
                If TypeOf tstpNodeChoice.Tag Is List(Of ProtocolGasData) Then
                    Me.pnlPGVPAETB.Visible = True
                Else
                    ' should not get here
                    DisplayTestSummary(Nothing)
                End If
            End If


            ' load form
            NavigationNodeButton_Click(tstpNodeChoice, New EventArgs())

        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property QATestSummaryData() As Lantarel.Breeze.XmlQACert.TestSummaryData Implements IQATestDataView.QATestSummaryData
        Get
            Return mtsdTestData
        End Get
        Set(ByVal value As Lantarel.Breeze.XmlQACert.TestSummaryData)
            ' A non-RATA test is refused. An error message is raised and mtsdTestData is set to
            ' Nothing, so the rest of the setter runs as if no test had been given and the control
            ' ends up disabled.
            If value IsNot Nothing AndAlso value.TestTypeCode <> Lantarel.Breeze.XmlQACert.TestTypeCodeType.RATA Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0076", _
                                    String.Format("Attempting to use a RATA control for a non-RATA type test, " & _
                                    "test type '{0}'.", value.TestTypeCode))
                mtsdTestData = Nothing
            Else
                mtsdTestData = value
            End If
            ' Drops the RATA list loaded for the previous test, so nothing from it is carried over
            ' into the new one.
            mLoadedRATAList = Nothing
            HideDisplays()
            SetSystemData()
            ' MODIFY the following method if other screen
            '  controls must be set with system data
            InitializeReferenceMethodComboBox()
            ' The whole control is disabled when there is no test, and this includes the case of a
            ' rejected non-RATA test.
            Me.Enabled = mtsdTestData IsNot Nothing
            If mtsdTestData IsNot Nothing Then
                ' Both grids are reloaded on every assignment. Nothing is passed when there is no
                ' test.
                LoadPGVPData(mtsdTestData.ProtocolGasData)
                LoadAETBData(mtsdTestData.AirEmissionTestingData)
            Else
                LoadPGVPData(Nothing)
                LoadAETBData(Nothing)
            End If

            ' rebuild navigation bar
            SetNavigationBar()

            ' pick first navigation node
            Dim tstpNodeChoice As ToolStripItem = Nothing
            If tsNodeNavigation.Items.Count > 0 Then
                tstpNodeChoice = tsNodeNavigation.Items(0)
            End If

            ' A first item whose Tag is Nothing matches none of the TypeOf tests. It falls to the
            ' final Else and, since it is not a ProtocolGasData list, shows
            ' DisplayTestSummary(Nothing). This is the same result the constructor reaches through
            ' its explicit Nothing check.
            If tstpNodeChoice Is Nothing OrElse TypeOf tstpNodeChoice.Tag Is RATAData Then
                ' display test summary
                DisplayTestSummary(If(tstpNodeChoice Is Nothing, Nothing, TryCast(tstpNodeChoice.Tag, RATAData)))
            ElseIf TypeOf tstpNodeChoice.Tag Is RATASummaryData Then
                ' display test summary data
                DisplayRATASummary(TryCast(tstpNodeChoice.Tag, RATASummaryData))
            ElseIf TypeOf tstpNodeChoice.Tag Is List(Of RATARunData) Then
                ' display run data
                DisplayRATARunData(TryCast(tstpNodeChoice.Tag, List(Of RATARunData)))
            ElseIf TypeOf tstpNodeChoice.Tag Is TestQualificationData Then
            Else
                If TypeOf tstpNodeChoice.Tag Is List(Of ProtocolGasData) Then
                    Me.pnlPGVPAETB.Visible = True
                Else
                    ' should not get here
                    DisplayTestSummary(Nothing)
                End If
            End If
            ' load form
            NavigationNodeButton_Click(tstpNodeChoice, New EventArgs())

            ' When there is no test, the panels are forced back to the overview alone after
            ' navigation, whatever the first node displayed.
            If mtsdTestData Is Nothing Then
                Me.pnlPGVPAETB.Visible = False
                Me.pnlRATASummary.Visible = False
                Me.pnlRunData.Visible = False
                Me.pnlTestQualificationData.Visible = False
                Me.pnlTestOverview.Visible = True
                DisplayTestSummary(Nothing)
            End If

            ' Cleared last, so the freshly loaded test starts unedited whatever the loading steps
            ' above did.
            mblnEdited = False
        End Set
    End Property

    Public ReadOnly Property QATestType() As Lantarel.Breeze.XmlQACert.TestTypeCodeType Implements IQATestDataView.QATestType
        Get
            ' Fixed value: this control only handles RATA tests, which matches the type check in
            ' the QATestSummaryData setter and in Setup.
            Return Lantarel.Breeze.XmlQACert.TestTypeCodeType.RATA
        End Get
    End Property

    'Indicates whether the control is being used in a "read only"
    ' state.
    Public Property [ReadOnly]() As Boolean Implements IQATestDataView.[ReadOnly]
        Get
            Return mblnReadOnly
        End Get
        Set(ByVal value As Boolean)
            ' Acts only on a change, so assigning the current value again leaves every control
            ' untouched.
            If value <> mblnReadOnly Then
                mblnReadOnly = value
                ' Text boxes stay enabled but become read-only. Combo boxes and the check box have
                ' no read-only mode in Windows Forms, so they are disabled instead.
                Me.txtTestNumber.ReadOnly = mblnReadOnly
                Me.txtComment.ReadOnly = mblnReadOnly

                Me.cmbTestReason.Enabled = Not mblnReadOnly
                Me.cmbFrequency.Enabled = Not mblnReadOnly
                Me.chkGracePeriod.Enabled = Not mblnReadOnly

                Me.txtLoadStackArea.ReadOnly = mblnReadOnly
                Me.txtLoadStackDiam.ReadOnly = mblnReadOnly
                Me.cmbLoadCO2O2Ref.Enabled = Not mblnReadOnly
                Me.cmbLoadOpLevel.Enabled = Not mblnReadOnly
                Me.cmbLoadRefMethod.Enabled = Not mblnReadOnly

                Me.txtBeginHistoryDate.ReadOnly = mblnReadOnly
                Me.txtEndHistoryDate.ReadOnly = mblnReadOnly
                Me.txtHighPercent.ReadOnly = mblnReadOnly
                Me.txtMidPercent.ReadOnly = mblnReadOnly
                Me.txtLowPercent.ReadOnly = mblnReadOnly

                Me.cmbClaim.Enabled = Not mblnReadOnly

                ' run summary grid
                For Each clmnNext As Column In Me.xceedRunGrid.Columns
                    ' run data columns
                    If clmnNext.FieldName <> MCONST_RATARUNCOL_RUNNUMBER Then
                        ' The run-number column is skipped. It keeps whatever read-only state it
                        ' was given when the grid was built.
                        clmnNext.ReadOnly = mblnReadOnly
                    End If
                Next
                ' run data detail grid columns
                For Each gridDetailGrid As DetailGrid In Me.xceedRunGrid.DetailGridTemplates
                    ' Covers the run grid's detail templates and their own nested templates, two
                    ' levels deep. Any deeper template is not visited.
                    For Each clmnNext As Column In gridDetailGrid.Columns
                        clmnNext.ReadOnly = mblnReadOnly
                    Next
                    For Each testSummGrid As DetailGrid In gridDetailGrid.DetailGridTemplates
                        For Each clmnNext As Column In testSummGrid.Columns
                            clmnNext.ReadOnly = mblnReadOnly
                        Next
                    Next
                Next
                ' PGVP grid columns
                For Each clmnNext As Column In Me.xgcPGVP.Columns
                    clmnNext.ReadOnly = mblnReadOnly
                Next

                ' AETB grid columns
                For Each clmnNext As Column In Me.xgcAETB.Columns
                    clmnNext.ReadOnly = mblnReadOnly
                Next
            End If
        End Set
    End Property

    'Allows the user to load a test into the form in
    'one call.
    Public Sub Setup(ByVal tsdTestSummaryData As TestSummaryData, _
                                ByVal mpMonitoringPlan As MonitoringPlan) Implements IQATestDataView.Setup

        ' Same type check as the QATestSummaryData setter, under its own message code.
        If tsdTestSummaryData IsNot Nothing AndAlso tsdTestSummaryData.TestTypeCode <> TestTypeCodeType.RATA Then
            ' Uses the same type check as the QATestSummaryData setter. The difference is that
            ' Setup assigns the plan and the test before any loading step, so SetSystemData and
            ' the steps after it see both new values together.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0077", _
                                String.Format("Attempting to use a RATA control for a non-RATA type test, " & _
                                "test type '{0}'.", tsdTestSummaryData.TestTypeCode))
            mtsdTestData = Nothing
        Else
            mtsdTestData = tsdTestSummaryData
        End If

        mmpMonPlan = mpMonitoringPlan
        mLoadedRATAList = Nothing
        HideDisplays()
        SetSystemData()
        ' MODIFY the following method if other screen
        '  controls must be set with system data
        InitializeReferenceMethodComboBox()
        ' Uses the same enable rule as the QATestSummaryData setter: the control is usable only
        ' when a RATA test was accepted.
        Me.Enabled = mtsdTestData IsNot Nothing
        If mtsdTestData IsNot Nothing Then
            LoadPGVPData(mtsdTestData.ProtocolGasData)
            LoadAETBData(mtsdTestData.AirEmissionTestingData)
        Else
            LoadPGVPData(Nothing)
            LoadAETBData(Nothing)
        End If

        ' rebuild navigation bar
        SetNavigationBar()

        ' pick first navigation node
        Dim tstpNodeChoice As ToolStripItem = Nothing
        If tsNodeNavigation.Items.Count > 0 Then
            tstpNodeChoice = tsNodeNavigation.Items(0)
        End If

        ' This is the same first-node dispatch as the data setter. Unlike that setter, Setup has
        ' no panel reset after navigation for a Nothing test, so the panels stay as the first
        ' node's display left them.
        If tstpNodeChoice Is Nothing OrElse TypeOf tstpNodeChoice.Tag Is RATAData Then
            ' display test summary
            DisplayTestSummary(If(tstpNodeChoice Is Nothing, Nothing, TryCast(tstpNodeChoice.Tag, RATAData)))
        ElseIf TypeOf tstpNodeChoice.Tag Is RATASummaryData Then
            ' display test summary data
            DisplayRATASummary(TryCast(tstpNodeChoice.Tag, RATASummaryData))
        ElseIf TypeOf tstpNodeChoice.Tag Is List(Of RATARunData) Then
            ' display run data
            DisplayRATARunData(TryCast(tstpNodeChoice.Tag, List(Of RATARunData)))
        ElseIf TypeOf tstpNodeChoice.Tag Is TestQualificationData Then
        Else

            If TypeOf tstpNodeChoice.Tag Is List(Of ProtocolGasData) Then
                Me.pnlPGVPAETB.Visible = True

            Else
                ' should not get here
                DisplayTestSummary(Nothing)
            End If
        End If

        ' load form
        NavigationNodeButton_Click(tstpNodeChoice, New EventArgs())

        ' Cleared last, as in the setter, so the loaded test starts unedited.
        mblnEdited = False
    End Sub


#End Region


#Region "Control Constructor"
    ''' <summary>
    ''' Builds the control in this order: captions, designer components, grid editors, PGVP and AETB
    ''' columns, placeholder rows, navigation, panel layout and combo lists. InitializeGridEditors
    ''' must run before InitializePGVPColumns, because that method assigns mGasLevelEditor,
    ''' mGasCodeEditor and mdateEditor to its columns and hooks handlers on mGasCodeEditor.
    ''' </summary>
    Public Sub New()
        ' The caption formats are assigned first, so they are in place before any later step of
        ' the constructor reads them.
        MCONST_LOADSUMM_FORMAT = "Load {0} Summary"
        MCONST_LOADDATA_FORMAT = "Load {0} Data"
        MCONST_RUNSUMM_FORMAT = "Run Summary"
        MCONST_RUNDATA_FORMAT = "Run Data"

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' field editors
        InitializeGridEditors()

        'pgvp
        InitializePGVPColumns()

        'AETB
        InitializeAETBColumns()

        ' Text rows are created once and kept in fields for reuse. Their captions state that there
        ' is no run, cylinder or testing-body data.
        mNoRunDataRow = New TextRow("No RATA Run Data")
        mNoPGVPDataRow = New TextRow("No Cylinder Data")
        mNoAETBDataRow = New TextRow("No Testing Body Data")

        mLoadedRATAList = Nothing

        ' hide all component displays
        Me.pnlTestOverview.Location = New Point(0, 0)
        ' No test is loaded at construction, so the overview panel starts visible at the top-left
        ' corner.
        Me.pnlTestOverview.Visible = True

        SetNavigationBar()

        ' pick first navigation node
        Dim tstpNodeChoice As ToolStripItem = Nothing
        If tsNodeNavigation.Items.Count > 0 Then
            tstpNodeChoice = tsNodeNavigation.Items(0)
        End If

        ' Unlike the two setters and Setup, this dispatch shows a qualification node through
        ' DisplayTestQualification.
        If tstpNodeChoice Is Nothing OrElse tstpNodeChoice.Tag Is Nothing Then
            ' new report
            ' display opening data
            DisplayTestSummary(Nothing)
        ElseIf TypeOf tstpNodeChoice.Tag Is RATAData Then
            ' display test summary
            DisplayTestSummary(TryCast(tstpNodeChoice.Tag, RATAData))
        ElseIf TypeOf tstpNodeChoice.Tag Is RATASummaryData Then
            ' display test summary data
            DisplayRATASummary(TryCast(tstpNodeChoice.Tag, RATASummaryData))
        ElseIf TypeOf tstpNodeChoice.Tag Is List(Of RATARunData) Then
            ' display run data
            DisplayRATARunData(TryCast(tstpNodeChoice.Tag, List(Of RATARunData)))
        ElseIf TypeOf tstpNodeChoice.Tag Is TestQualificationData Then
            ' display qualification data
            DisplayTestQualification(TryCast(tstpNodeChoice.Tag, TestQualificationData))
        Else
            ' should not get here
            DisplayTestSummary(Nothing)
        End If

        ' load form
        NavigationNodeButton_Click(tstpNodeChoice, New EventArgs())

        ' After navigation, the RATA summary is cleared and the other panels are placed and
        ' hidden, so a new control shows only the overview. The run-data and PGVP/AETB panels are
        ' docked to fill the control.
        DisplayRATASummary(Nothing)
        Me.pnlRATASummary.Location = New Point(0, 0)
        Me.pnlRATASummary.Visible = False

        Me.pnlRunData.Dock = DockStyle.Fill
        Me.pnlRunData.Visible = False

        Me.pnlTestQualificationData.Location = New Point(0, 0)
        Me.pnlTestQualificationData.Visible = False

        Me.pnlPGVPAETB.Location = New Point(0, 0)
        Me.pnlPGVPAETB.Visible = False
        Me.pnlPGVPAETB.Dock = DockStyle.Fill


        ' Combo lists are filled last. cmbLoadRefMethod gets its full list here and is later
        ' cleared and rebuilt for the system type by InitializeReferenceMethodComboBox on each
        ' load.
        InitializeComboBoxes()

    End Sub

#End Region


#Region "Control Initialization"
    ''' <summary>
    ''' GetNames returns every name, aliases included. The FirstEnumName test skips any name that is
    ''' not the first for its value, so each value appears once. Blank is left out of the reason and
    ''' frequency lists, and zero-valued entries are left out of the CO2/O2 and reference-method
    ''' lists. The operating-level and claim lists keep every value.
    ''' </summary>
    Private Sub InitializeComboBoxes()
        Me.cmbTestReason.Items.Clear()
        For Each enumNext As String In System.Enum.GetNames(GetType(TestReasonCodeType))
            If FirstEnumName(System.Enum.Parse(GetType(TestReasonCodeType), enumNext)) <> enumNext Then Continue For
            If CType(System.Enum.Parse(GetType(TestReasonCodeType), enumNext), TestReasonCodeType) <> TestReasonCodeType.Blank Then
                Me.cmbTestReason.Items.Add(enumNext)
            End If
        Next

        Me.cmbFrequency.Items.Clear()
        For Each enumNext As String In System.Enum.GetNames(GetType(RATAFrequencyCodeType))
            If FirstEnumName(System.Enum.Parse(GetType(RATAFrequencyCodeType), enumNext)) <> enumNext Then Continue For
            If CType(System.Enum.Parse(GetType(RATAFrequencyCodeType), enumNext), RATAFrequencyCodeType) <> RATAFrequencyCodeType.Blank Then
                ' The Item prefix is matched case-insensitively and its four characters are
                ' removed. For example, a name such as ItemXYZ is listed as XYZ, while a name
                ' without the prefix is listed unchanged.
                If enumNext.ToUpper.StartsWith("ITEM") Then
                    Me.cmbFrequency.Items.Add(enumNext.Remove(0, 4))
                Else
                    Me.cmbFrequency.Items.Add(enumNext)
                End If

            End If
        Next

        Me.cmbLoadOpLevel.Items.Clear()
        For Each enumNext As String In System.Enum.GetNames(GetType(OperatingLevelCodeType))
            If FirstEnumName(CType(System.Enum.Parse(GetType(OperatingLevelCodeType), enumNext), OperatingLevelCodeType)) <> enumNext Then Continue For
            Me.cmbLoadOpLevel.Items.Add(enumNext)
        Next

        Me.cmbLoadCO2O2Ref.Items.Clear()
        For Each enumNext As String In System.Enum.GetNames(GetType(CO2OrO2ReferenceMethodType))
            Dim enumVal As CO2OrO2ReferenceMethodType = CType(System.Enum.Parse(GetType(CO2OrO2ReferenceMethodType), enumNext), CO2OrO2ReferenceMethodType)
            If enumVal <> 0 AndAlso FirstEnumName(enumVal) = enumNext Then
                ' The CO2/O2 and reference-method lists show UserFriendlyEnumText rather than the
                ' raw enum name.
                Me.cmbLoadCO2O2Ref.Items.Add(QACertMain.QACertMainCommon.UserFriendlyEnumText(enumVal))
            End If
        Next

        Me.cmbLoadRefMethod.Items.Clear()
        For Each enumNext As String In System.Enum.GetNames(GetType(RefMethodCodeType))
            Dim enumVal As RefMethodCodeType = CType(System.Enum.Parse(GetType(RefMethodCodeType), enumNext), RefMethodCodeType)
            If enumVal <> 0 AndAlso FirstEnumName(enumVal) = enumNext Then
                Me.cmbLoadRefMethod.Items.Add(QACertMain.QACertMainCommon.UserFriendlyEnumText(enumVal))
            End If
        Next

        Me.cmbClaim.Items.Clear()
        For Each enumNext As String In System.Enum.GetNames(GetType(TestClaimCodeType))
            If FirstEnumName(System.Enum.Parse(GetType(TestClaimCodeType), enumNext)) <> enumNext Then Continue For
            Me.cmbClaim.Items.Add(enumNext)
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the reference-method list for the current system's type, filtering the codes
    ''' through QACertMain.DataPrep_RATA. With no mmsdSystem, the list is left empty after the
    ''' Clear.
    ''' </summary>
    Private Sub InitializeReferenceMethodComboBox()
        Me.cmbLoadRefMethod.Items.Clear()
        If mmsdSystem Is Nothing Then Exit Sub

        ' This CO2/O2 default is overwritten in every listed case. The Case Else path returns before
        ' it is read.
        Dim sysTypeMain As QACertMain.DataPrep_RATA.SystemTypeCodeEnum = QACertMain.DataPrep_RATA.SystemTypeCodeEnum.CO2_O2

        ' O2 and CO2 map to the CO2/O2 set. NA, SO2, HG and HCL map to the SO2 set, and H2O and
        ' FLOW have their own sets. Any other system type gets the unfiltered list built in Case
        ' Else.
        Select Case mmsdSystem.SystemTypeCode
            Case SystemTypeCodeType.O2
                sysTypeMain = QACertMain.DataPrep_RATA.SystemTypeCodeEnum.CO2_O2

            Case SystemTypeCodeType.CO2
                sysTypeMain = QACertMain.DataPrep_RATA.SystemTypeCodeEnum.CO2_O2

            ' NA and SO2 share the gas (SO2) list of reference methods.
            Case SystemTypeCodeType.NA, SystemTypeCodeType.SO2
                sysTypeMain = QACertMain.DataPrep_RATA.SystemTypeCodeEnum.SO2

            Case SystemTypeCodeType.H2O
                sysTypeMain = QACertMain.DataPrep_RATA.SystemTypeCodeEnum.H2O_H2OM

            Case SystemTypeCodeType.FLOW
                sysTypeMain = QACertMain.DataPrep_RATA.SystemTypeCodeEnum.FLOW

            ' HG and HCL use the gas (SO2) list of reference methods.
            Case SystemTypeCodeType.HG, SystemTypeCodeType.HCL
                sysTypeMain = QACertMain.DataPrep_RATA.SystemTypeCodeEnum.SO2

            Case Else
                ' Builds the same unfiltered list as InitializeComboBoxes, with each nonzero value
                ' listed once. The method then returns without applying the system filter below.
                For Each enumNext As String In System.Enum.GetNames(GetType(RefMethodCodeType))
                    Dim enumVal As RefMethodCodeType = CType(System.Enum.Parse(GetType(RefMethodCodeType), enumNext), RefMethodCodeType)
                    If enumVal <> 0 AndAlso FirstEnumName(enumVal) = enumNext Then
                        Me.cmbLoadRefMethod.Items.Add(QACertMain.QACertMainCommon.UserFriendlyEnumText(enumVal))
                    End If
                Next
                Return
        End Select

        ' add appropriate method codes
        For Each enumNext As String In System.Enum.GetNames(GetType(RefMethodCodeType))
            Dim enumVal As RefMethodCodeType = CType(System.Enum.Parse(GetType(RefMethodCodeType), enumNext), RefMethodCodeType)
            ' A code is kept when IsRefCodeForSystem accepts it for the mapped type and its name
            ' is the first name for that value. For FLOW, one further test follows.
            If QACertMain.DataPrep_RATA.IsRefCodeForSystem(enumVal, sysTypeMain) AndAlso FirstEnumName(enumVal) = enumNext Then
                ' include item
                If sysTypeMain <> QACertMain.DataPrep_RATA.SystemTypeCodeEnum.FLOW OrElse Not QACertMain.DataPrep_RATA.IsWAFRefCode(enumVal) OrElse _
                               enumVal = RefMethodCodeType.M2H Then
                    ' For FLOW, codes flagged by IsWAFRefCode are dropped, except M2H. For any
                    ' other type, the condition is True at its first test. Example: FLOW with a
                    ' WAF code other than M2H gives False OrElse False OrElse False, so that code
                    ' is skipped.
                    Me.cmbLoadRefMethod.Items.Add(QACertMain.QACertMainCommon.UserFriendlyEnumText(enumVal))
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Creates the cell editors and lists that grid columns are given; the PGVP columns depend on
    ''' several of them. The three TimeTextBox editors differ only in the format each one uses.
    ''' </summary>
    Private Sub InitializeGridEditors()
        ' each custom editor must be recreated for each grid showing the column

        mdateTimeEditor = New Xceed.Grid.Editors.CellEditorManager(New TimeTextBox(MCONST_RUNTIMEFORMAT), "Time", True, True)
        mdateEditor = New Xceed.Grid.Editors.CellEditorManager(New TimeTextBox(MCONST_DATEFORMAT), "Time", True, True)
        mTimeEditor = New Xceed.Grid.Editors.CellEditorManager(New TimeTextBox(MCONST_TIMEFORMAT), "Time", True, True)

        ' probe type
        Dim cbProbe As New ComboBox()
        ' Probe types are shown with UserFriendlyEnumText, while pressure measures use the raw
        ' enum name: GetValues gives a value once for each of its names, each is listed once
        ' (under its first declared name).
        For Each probeTypeNext As ProbeTypeCodeType In System.Enum.GetValues(GetType(ProbeTypeCodeType))
            ' Values are deduplicated by their friendly text. Zero is skipped here and in the
            ' pressure-measure list.
            If probeTypeNext <> 0 AndAlso Not cbProbe.Items.Contains(QACertMain.QACertMainCommon.UserFriendlyEnumText(probeTypeNext)) Then
                cbProbe.Items.Add(QACertMain.QACertMainCommon.UserFriendlyEnumText(probeTypeNext))
            End If
        Next
        mprobeTypeEditor = New Xceed.Grid.Editors.CellEditorManager(cbProbe, "Text", True, True)

        ' pressure measure
        Dim cbPressure As New ComboBox()
        For Each measureNext As PressureMeasureCodeType In System.Enum.GetValues(GetType(PressureMeasureCodeType))
            If measureNext <> 0 AndAlso Not cbPressure.Items.Contains(FirstEnumName(measureNext)) Then
                cbPressure.Items.Add(FirstEnumName(measureNext))
            End If
        Next
        mpressMeasEditor = New Xceed.Grid.Editors.CellEditorManager(cbPressure, "Text", True, True)

        ' PGVP cell data changes
        mXceedGasCodeEditor = New QAUIUtilities.XceedGasCodeEditor()
        ' The gas-code cell editor wraps mXceedGasCodeEditor in a TextEditor. Its activation
        ' handlers are attached in InitializePGVPColumns.
        mGasCodeEditor = New Xceed.Grid.Editors.TextEditor(mXceedGasCodeEditor)

        Dim cbGasLevel As New ComboBox()
        For Each levelNext As GasLevelCodeType In System.Enum.GetValues(GetType(GasLevelCodeType))
            ' Unlike the probe and pressure lists, the gas-level list has no zero filter. A
            ' zero-valued level, if the enum has one, is listed as well.
            If Not cbGasLevel.Items.Contains(FirstEnumName(levelNext)) Then cbGasLevel.Items.Add(FirstEnumName(levelNext))
        Next
        mGasLevelEditor = New Xceed.Grid.Editors.CellEditorManager(cbGasLevel, "Text", True, True)
    End Sub

#End Region


#Region "PGVP Grid"


    ''' <summary>
    ''' Rebuilds the PGVP grid from scratch: it clears the mappings and columns, adds the header
    ''' row, adds the five columns and then attaches the change handlers.
    ''' </summary>
    Private Sub InitializePGVPColumns()
        ' collection managers are auto generated column added. They also reside an extra time in the items collections that
        ' when accesed in an enumeration casues an error to be thrown, these need to be removed before
        ' looping though the collection to set up the editors and viewers
        ' they will be automaticly added when new columns are added to a gridcontrol
        Me.xgcPGVP.CellEditorManagerMapping.Clear()
        Me.xgcPGVP.CellViewerManagerMapping.Clear()

        Me.xgcPGVP.Clear()
        ' Sets single-cell selection with cell navigation, no scroll bars, and long text trimmed
        ' with an ellipsis.
        Me.xgcPGVP.AllowCellNavigation = True   'allow navigation between cells and select individual cells only
        Me.xgcPGVP.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.xgcPGVP.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
        Me.xgcPGVP.ScrollBars = Xceed.Grid.GridScrollBars.None
        ' Add a ColumnManagerRow to the grid to display the column headers.
        Dim cmrHeaders As ColumnManagerRow = New ColumnManagerRow
        cmrHeaders.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
        cmrHeaders.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        Me.xgcPGVP.FixedHeaderRows.Add(cmrHeaders)


        Dim clmnField As Column = Nothing

        ' vendorId
        clmnField = New Column(MCONST_PGVPCOL_VENDOR, GetType(String))
        clmnField.Width = 60
        Me.xgcPGVP.Columns.Add(clmnField)
        ' Header cells are addressed by clmnField.Index, which refers to the new column only after
        ' Columns.Add. For that reason each caption is set after its Add.
        cmrHeaders.Cells(clmnField.Index).Value = "Vendor ID"
        ' cylinderID
        clmnField = New Column(MCONST_PGVPCOL_ID, GetType(String))
        clmnField.Width = 120
        Me.xgcPGVP.Columns.Add(clmnField)
        cmrHeaders.Cells(clmnField.Index).Value = "Cylinder ID"
        ' gas level
        clmnField = New Column(MCONST_PGVPCOL_GASLVL, GetType(String))
        clmnField.Width = 55
        ' The level, gas-code and expiry columns use editors built in InitializeGridEditors, so
        ' those editors must already exist when this method runs.
        clmnField.CellEditorManager = mGasLevelEditor
        Me.xgcPGVP.Columns.Add(clmnField)
        cmrHeaders.Cells(clmnField.Index).Value = "Level"

        'Gas code
        clmnField = New Column(MCONST_PGVPCOL_GASCODE, GetType(String))
        clmnField.Width = 90
        clmnField.CellEditorManager = mGasCodeEditor
        Me.xgcPGVP.Columns.Add(clmnField)
        cmrHeaders.Cells(clmnField.Index).Value = "Gas Code"

        'Exp Date
        clmnField = New Column(MCONST_PGVPCOL_EXP, GetType(Date))
        clmnField.Width = 65
        clmnField.CellEditorManager = mdateEditor
        ' The expiry date is displayed and edited with the same MCONST_DATEFORMAT. Its header
        ' caption is the column's field name itself.
        clmnField.FormatSpecifier = MCONST_DATEFORMAT
        Me.xgcPGVP.Columns.Add(clmnField)
        cmrHeaders.Cells(clmnField.Index).Value = MCONST_PGVPCOL_EXP


        'add change event(s)
        For Each clmnCell As Cell In Me.xgcPGVP.DataRowTemplate.Cells
            ' The handlers are attached to the DataRowTemplate cells, so data rows created from
            ' the template raise them.
            AddHandler clmnCell.ValueChanging, AddressOf Me.PGVPCell_ValueChanging
            AddHandler clmnCell.ValueChanged, AddressOf Me.PGVPCell_ValueChanged

            ' Only the gas-code column's editor matches this test, so the XceedGasCodeEditor
            ' activation handlers are added once for each call to this method.
            If clmnCell.CellEditorManager Is mGasCodeEditor Then
                AddHandler mGasCodeEditor.ActivatingControl, AddressOf QAUIUtilities.XceedGasCodeEditor.ActivatingControl
                AddHandler mGasCodeEditor.DeactivatingControl, AddressOf QAUIUtilities.XceedGasCodeEditor.DeactivatingControl
            End If
        Next

    End Sub


#End Region

End Class

End Namespace
