' Backs a Windows Forms user control that edits one linearity QA test and exposes it through
' IQATestDataView. The constructor builds the designer controls, then fills the reason list,
' creates the grid cell editors, lays out the cylinder grid and wires the entry handlers, in that
' order. Test data comes in through Setup or the QATestSummaryData and MonitorPlan setters. The
' test-data paths reject non-linearity tests, keep a copy of the incoming data, refresh every
' display step and then clear the edited flag. ReadOnly switches every entry control and grid
' column together.
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MessageRaising
Imports Lantarel.Breeze.QACertMain.XMLData
Imports QAUIUtilities
Imports Xceed.Editors
Imports Xceed.Grid
Imports Xceed.Grid.Editors

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class LinearityCheck
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

#Region " Controls "

#End Region


#Region " Member Data "

    ' Indicates the data has been changed since the data was set for the control
    Private mblnEdited As Boolean = False

    ' Indicates editing should be disabled for all controls
    Private mblnReadOnly As Boolean = False

#End Region


#Region " Constructors "

    ''' <summary>
    ''' InitializeComponent must run first because every later step reads or changes
    ''' designer-created controls such as cboTestReason and xgcCylinders.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.mNoCylinderDataRow = New Xceed.Grid.TextRow("No Cylinder Data")

        ' InitializeGridEditors must come before InitializeGridColumns, since the columns take
        ' mGasLevelEditor, mGasCodeEditor and mdateEditor. In the other order those columns would
        ' be given Nothing as their editors.
        Me.InitializeComboBoxes()
        Me.InitializeGridEditors()
        Me.InitializeGridColumns()
        Me.InitializeHandlers()
    End Sub

#End Region


#Region " Display Data "

    ''' <summary>
    ''' Field names of the cylinder grid columns, used when the columns are created in
    ''' InitializeGridColumns.
    ''' </summary>
    Private MCONST_CYLCOL_VENDOR As String = "VendorID"
    Private MCONST_CYLCOL_ID As String = "CylID"
    Private MCONST_CYLCOL_EXP As String = "Expiration"
    Private MCONST_CYLCOL_GASCODE As String = "GasCode"
    Private MCONST_CYLCOL_GASLVL As String = "GasLevel"
    ''' <summary>
    ''' The date cell editor and the Expiration column's FormatSpecifier share this pattern, so
    ''' typed and displayed dates have the same form: two-digit month, two-digit day, four-digit
    ''' year.
    ''' </summary>
    Private MCONST_EXPIRATIONFORMAT As String = "MM/dd/yyyy"

#End Region


#Region " Public Properties and Methods from interface IQATestDataView "

#Region " Properties "
    ''' <summary>
    ''' The setter raises message BUIQA-0024 for a test whose type is not LINEAR and then holds no
    ''' data. The tab control is enabled only when data is held.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property QATestSummaryData() As Lantarel.Breeze.XmlQACert.TestSummaryData _
    Implements Lantarel.Breeze.UI.Editors.QA.IQATestDataView.QATestSummaryData
        Get
            Return Me.mtsdTestData
        End Get
        Set(ByVal value As Lantarel.Breeze.XmlQACert.TestSummaryData)
            ' A Nothing value passes this check and is stored, so clearing the control's data is a
            ' valid call that just disables tbcLinearity.
            If Not value Is Nothing AndAlso
               value.TestTypeCode <> Breeze.XmlQACert.TestTypeCodeType.LINEAR Then
                RaiseMessage(SeverityLevel.ERR, "BUIQA-0024", _
                    String.Format( _
                        "Attempting to use a Linearity control " & _
                        "for a non-Linearity type test, test type '{0}'.", value.TestTypeCode))
                mtsdTestData = Nothing

            Else
                mtsdTestData = value

            End If
            tbcLinearity.Enabled = Not mtsdTestData Is Nothing

            ' Make copy of original data
            CopyTestData(mtsdTestData, mtsdOriginalData)

            ' These refresh calls run after the stored data and its copy are updated, so each one
            ' sees the new test. The tab handler is called directly so the selected tab is
            ' refreshed as if the user had just picked it.
            SetComponentData()
            DisplayTestData()
            DisplayErrorValues()
            tbcLinearity_SelectedIndexChanged(Me, New EventArgs)

            ' Cleared after all the refresh calls, so right after a load HasBeenEdited reports
            ' False, whatever the refresh steps did.
            Me.mblnEdited = False
        End Set
    End Property
    ''' <summary>
    ''' Unlike the test-data setter, this setter does not re-copy the original data, call the tab
    ''' handler or clear the edited flag. Changing only the plan therefore keeps any pending edit
    ''' state.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property MonitorPlan() As Lantarel.Breeze.XmlMonPlan.MonitoringPlan _
    Implements Lantarel.Breeze.UI.Editors.QA.IQATestDataView.MonitorPlan
        Get
            Return Me.mmpMonPlan
        End Get
        Set(ByVal value As Lantarel.Breeze.XmlMonPlan.MonitoringPlan)
            Me.mmpMonPlan = value
            SetComponentData()
            DisplayTestData()
            DisplayErrorValues()
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Does in one pass what setting QATestSummaryData and then MonitorPlan would do. The plan is
    ''' stored before the single refresh, so the display uses both new values together. A different
    ''' message code, BUIQA-0025, marks a type mismatch raised through this path.
    ''' </summary>
    Public Sub Setup( _
    ByVal tsdTestSummaryData As Lantarel.Breeze.XmlQACert.TestSummaryData, _
    ByVal mpMonitoringPlan As Lantarel.Breeze.XmlMonPlan.MonitoringPlan) _
    Implements Lantarel.Breeze.UI.Editors.QA.IQATestDataView.Setup

        If Not tsdTestSummaryData Is Nothing AndAlso
           tsdTestSummaryData.TestTypeCode <> Breeze.XmlQACert.TestTypeCodeType.LINEAR Then
            RaiseMessage(SeverityLevel.ERR, "BUIQA-0025", _
                String.Format( _
                    "Attempting to use a Linearity control " & _
                    "for a non-Linearity type test, test type '{0}'.", _
                    tsdTestSummaryData.TestTypeCode))
            mtsdTestData = Nothing

        Else
            mtsdTestData = tsdTestSummaryData

        End If
        ' The data field is set before the plan and the copy, so the tab control's enabled state
        ' always matches what will be displayed.
        tbcLinearity.Enabled = Not mtsdTestData Is Nothing
        Me.mmpMonPlan = mpMonitoringPlan

        ' Make copy of original data
        CopyTestData(mtsdTestData, mtsdOriginalData)

        SetComponentData()
        DisplayTestData()
        DisplayErrorValues()
        tbcLinearity_SelectedIndexChanged(Me, New EventArgs)

        Me.mblnEdited = False
    End Sub
    ''' <summary>
    ''' ComboBox and CheckBox have no ReadOnly property in Windows Forms, so those two are disabled
    ''' instead. The text boxes stay enabled but read-only. Any new entry control has to be added to
    ''' this list to follow the mode.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean _
    Implements Lantarel.Breeze.UI.Editors.QA.IQATestDataView.[ReadOnly]
        Get
            Return mblnReadOnly
        End Get

        Set(ByVal value As Boolean)
            ' Does nothing when the value is unchanged, so setting it again does not touch the
            ' controls.
            If value <> mblnReadOnly Then
                mblnReadOnly = value
                txtTestNumber.ReadOnly = mblnReadOnly
                cboTestReason.Enabled = Not mblnReadOnly
                chkGracePeriod.Enabled = Not mblnReadOnly
                txtComment.ReadOnly = mblnReadOnly
                txtLowTime1.ReadOnly = mblnReadOnly
                txtLowTime2.ReadOnly = mblnReadOnly
                txtLowTime3.ReadOnly = mblnReadOnly
                txtLowReference1.ReadOnly = mblnReadOnly
                txtLowReference2.ReadOnly = mblnReadOnly
                txtLowReference3.ReadOnly = mblnReadOnly
                txtLowMeasured1.ReadOnly = mblnReadOnly
                txtLowMeasured2.ReadOnly = mblnReadOnly
                txtLowMeasured3.ReadOnly = mblnReadOnly
                txtMidTime1.ReadOnly = mblnReadOnly
                txtMidTime2.ReadOnly = mblnReadOnly
                txtMidTime3.ReadOnly = mblnReadOnly
                txtMidReference1.ReadOnly = mblnReadOnly
                txtMidReference2.ReadOnly = mblnReadOnly
                txtMidReference3.ReadOnly = mblnReadOnly
                txtMidMeasured1.ReadOnly = mblnReadOnly
                txtMidMeasured2.ReadOnly = mblnReadOnly
                txtMidMeasured3.ReadOnly = mblnReadOnly
                txtHighTime1.ReadOnly = mblnReadOnly
                txtHighTime2.ReadOnly = mblnReadOnly
                txtHighTime3.ReadOnly = mblnReadOnly
                txtHighReference1.ReadOnly = mblnReadOnly
                txtHighReference2.ReadOnly = mblnReadOnly
                txtHighReference3.ReadOnly = mblnReadOnly
                txtHighMeasured1.ReadOnly = mblnReadOnly
                txtHighMeasured2.ReadOnly = mblnReadOnly
                txtHighMeasured3.ReadOnly = mblnReadOnly
                ' Locks or unlocks every cylinder grid column, including Level, Gas Code and
                ' Expiration with their custom editors.
                For Each xglColumn As Xceed.Grid.Column In xgcCylinders.Columns
                    xglColumn.ReadOnly = mblnReadOnly
                Next
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns True only when test data is loaded and is LINEAR. Both setters discard non-LINEAR
    ''' data, so in practice False means no test is loaded.
    ''' </summary>
    Public Function CheckQATestType() As Boolean _
    Implements Lantarel.Breeze.UI.Editors.QA.IQATestDataView.CheckQATestType
        Return (Not mtsdTestData Is Nothing AndAlso _
                mtsdTestData.TestTypeCode = Breeze.XmlQACert.TestTypeCodeType.LINEAR)
    End Function
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property HasBeenEdited() As Boolean _
    Implements Lantarel.Breeze.UI.Editors.QA.IQATestDataView.HasBeenEdited
        Get
            Return Me.mblnEdited
        End Get
    End Property
    ''' <summary>
    ''' A fixed value that does not depend on any loaded data. It reports the kind of test this
    ''' control handles.
    ''' </summary>
    Public ReadOnly Property QATestType() As Lantarel.Breeze.XmlQACert.TestTypeCodeType _
    Implements Lantarel.Breeze.UI.Editors.QA.IQATestDataView.QATestType
        Get
            Return Breeze.XmlQACert.TestTypeCodeType.LINEAR
        End Get
    End Property
#End Region

#Region " Events "
#End Region

#End Region


#Region " Properties "


#End Region


#Region " Initialization "

    ''' <summary>
    ''' Lists one name per TestReasonCodeType value except NONE. The Contains check stops a name
    ''' from being added twice when FirstEnumName returns the same text for more than one value.
    ''' </summary>
    Private Sub InitializeComboBoxes()
        cboTestReason.Items.Clear()
        For Each trcReason As Lantarel.Breeze.XmlQACert.TestReasonCodeType In [Enum].GetValues(GetType(Lantarel.Breeze.XmlQACert.TestReasonCodeType))
            If trcReason <> Lantarel.Breeze.XmlQACert.TestReasonCodeType.NONE AndAlso Not cboTestReason.Items.Contains(FirstEnumName(trcReason)) Then
                cboTestReason.Items.Add(FirstEnumName(trcReason))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The expiration editor is a TimeTextBox that uses the shared expiration format. The gas code
    ''' editor wraps a single XceedGasCodeEditor instance, which is kept in a field.
    ''' </summary>
    Private Sub InitializeGridEditors()
        mdateEditor = New CellEditorManager(New TimeTextBox(MCONST_EXPIRATIONFORMAT), "Time", True, True)
        mXceedGasCodeEditor = New QAUIUtilities.XceedGasCodeEditor()
        mGasCodeEditor = New TextEditor(mXceedGasCodeEditor)

        ' This combo box is created in code and is never placed on the form. It exists only as the
        ' Level cell editor, and it holds every GasLevelCodeType name with no NONE filtering.
        Dim cboGasLevel As New System.Windows.Forms.ComboBox()
        Dim ctlGasLevel As System.Windows.Forms.Control
        For Each glcLevel As Lantarel.Breeze.XmlQACert.GasLevelCodeType In [Enum].GetValues(GetType(Lantarel.Breeze.XmlQACert.GasLevelCodeType))
            If Not cboGasLevel.Items.Contains(FirstEnumName(glcLevel)) Then cboGasLevel.Items.Add(FirstEnumName(glcLevel))
        Next
        ctlGasLevel = cboGasLevel
        mGasLevelEditor = New CellEditorManager(ctlGasLevel, "Text", True, True)
    End Sub

    ''' <summary>
    ''' The grid's editor and viewer mappings and its contents are cleared first, so the layout is
    ''' always built from scratch. After that the grid has only the columns added below, each with
    ''' its own editor.
    ''' </summary>
    Private Sub InitializeGridColumns()
        xgcCylinders.CellEditorManagerMapping.Clear()
        xgcCylinders.CellViewerManagerMapping.Clear()
        xgcCylinders.Clear()
        xgcCylinders.AllowCellNavigation = True
        xgcCylinders.SelectionMode = System.Windows.Forms.SelectionMode.One
        xgcCylinders.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
        xgcCylinders.ScrollBars = Xceed.Grid.GridScrollBars.Auto

        ' A fixed header row holds the column captions. It stays in view while the cylinder rows
        ' scroll.
        Dim xcmHeader As New Xceed.Grid.ColumnManagerRow()
        xcmHeader.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
        xcmHeader.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        xgcCylinders.FixedHeaderRows.Add(xcmHeader)

        Dim xglColumn As New Xceed.Grid.Column(MCONST_CYLCOL_VENDOR, GetType(String))
        xglColumn.Width = 60
        xgcCylinders.Columns.Add(xglColumn)
        ' The header caption is set through the column's Index, which is valid only once the
        ' column has been added to the grid. For this reason each Add comes before its caption
        ' line.
        xcmHeader.Cells(xglColumn.Index).Value = "Vendor ID"

        xglColumn = New Xceed.Grid.Column(MCONST_CYLCOL_ID, GetType(String))
        xglColumn.Width = 120
        xgcCylinders.Columns.Add(xglColumn)
        xcmHeader.Cells(xglColumn.Index).Value = "Cylinder ID"

        ' Column order on screen follows the order of the Add calls: Vendor ID, Cylinder ID,
        ' Level, Gas Code, Expiration. Only the last three have custom editors.
        xglColumn = New Xceed.Grid.Column(MCONST_CYLCOL_GASLVL, GetType(String))
        xglColumn.Width = 55
        xglColumn.CellEditorManager = mGasLevelEditor
        xgcCylinders.Columns.Add(xglColumn)
        xcmHeader.Cells(xglColumn.Index).Value = "Level"

        xglColumn = New Xceed.Grid.Column(MCONST_CYLCOL_GASCODE, GetType(String))
        xglColumn.Width = 90
        xglColumn.CellEditorManager = mGasCodeEditor
        xgcCylinders.Columns.Add(xglColumn)
        xcmHeader.Cells(xglColumn.Index).Value = "Gas Code"

        ' The column is typed as DateTime, so cell values are dates, and the display uses the same
        ' format as the editor.
        xglColumn = New Xceed.Grid.Column(MCONST_CYLCOL_EXP, GetType(DateTime))
        xglColumn.Width = 65
        xglColumn.CellEditorManager = mdateEditor
        xglColumn.FormatSpecifier = MCONST_EXPIRATIONFORMAT
        xgcCylinders.Columns.Add(xglColumn)
        xcmHeader.Cells(xglColumn.Index).Value = "Expiration"

        ' Handlers are attached to the cells of the data row template, not to existing rows. This
        ' is how rows built from the template pick up the value-change checks.
        For Each xgcCell As Xceed.Grid.Cell In xgcCylinders.DataRowTemplate.Cells
            AddHandler xgcCell.ValueChanging, AddressOf DataCell_ValueChanging
            AddHandler xgcCell.ValueChanged, AddressOf DataCell_ValueChanged
            ' The gas code editor's activating and deactivating events go to shared handlers in
            ' XceedGasCodeEditor, not to members of this control.
            If xgcCell.CellEditorManager Is mGasCodeEditor Then
                AddHandler mGasCodeEditor.ActivatingControl, AddressOf QAUIUtilities.XceedGasCodeEditor.ActivatingControl
                AddHandler mGasCodeEditor.DeactivatingControl, AddressOf QAUIUtilities.XceedGasCodeEditor.DeactivatingControl
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each of the nine time boxes (three runs at low, mid and high) gets Validating, Validated and
    ''' KeyUp handlers. Validating runs before Validated and can cancel leaving the box. A new time
    ''' box must be registered in all three blocks.
    ''' </summary>
    Private Sub InitializeHandlers()
        AddHandler txtLowTime1.Validated, AddressOf TimeTextBoxValidated
        AddHandler txtLowTime2.Validated, AddressOf TimeTextBoxValidated
        AddHandler txtLowTime3.Validated, AddressOf TimeTextBoxValidated
        AddHandler txtMidTime1.Validated, AddressOf TimeTextBoxValidated
        AddHandler txtMidTime2.Validated, AddressOf TimeTextBoxValidated
        AddHandler txtMidTime3.Validated, AddressOf TimeTextBoxValidated
        AddHandler txtHighTime1.Validated, AddressOf TimeTextBoxValidated
        AddHandler txtHighTime2.Validated, AddressOf TimeTextBoxValidated
        AddHandler txtHighTime3.Validated, AddressOf TimeTextBoxValidated

        AddHandler txtLowTime1.Validating, AddressOf TimeTextBoxValidating
        AddHandler txtLowTime2.Validating, AddressOf TimeTextBoxValidating
        AddHandler txtLowTime3.Validating, AddressOf TimeTextBoxValidating
        AddHandler txtMidTime1.Validating, AddressOf TimeTextBoxValidating
        AddHandler txtMidTime2.Validating, AddressOf TimeTextBoxValidating
        AddHandler txtMidTime3.Validating, AddressOf TimeTextBoxValidating
        AddHandler txtHighTime1.Validating, AddressOf TimeTextBoxValidating
        AddHandler txtHighTime2.Validating, AddressOf TimeTextBoxValidating
        AddHandler txtHighTime3.Validating, AddressOf TimeTextBoxValidating

        AddHandler txtLowTime1.KeyUp, AddressOf TimeTextBoxKeyUp
        AddHandler txtLowTime2.KeyUp, AddressOf TimeTextBoxKeyUp
        AddHandler txtLowTime3.KeyUp, AddressOf TimeTextBoxKeyUp
        AddHandler txtMidTime1.KeyUp, AddressOf TimeTextBoxKeyUp
        AddHandler txtMidTime2.KeyUp, AddressOf TimeTextBoxKeyUp
        AddHandler txtMidTime3.KeyUp, AddressOf TimeTextBoxKeyUp
        AddHandler txtHighTime1.KeyUp, AddressOf TimeTextBoxKeyUp
        AddHandler txtHighTime2.KeyUp, AddressOf TimeTextBoxKeyUp
        AddHandler txtHighTime3.KeyUp, AddressOf TimeTextBoxKeyUp

        ' The eighteen reference and measured boxes, three runs each at three levels, get the
        ' decimal Validated, Validating and KeyUp handlers. This list and the ReadOnly setter must
        ' name the same boxes.
        AddHandler txtLowReference1.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtLowReference2.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtLowReference3.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtLowMeasured1.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtLowMeasured2.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtLowMeasured3.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtMidReference1.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtMidReference2.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtMidReference3.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtMidMeasured1.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtMidMeasured2.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtMidMeasured3.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtHighReference1.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtHighReference2.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtHighReference3.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtHighMeasured1.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtHighMeasured2.Validated, AddressOf DecimalTextBoxValidated
        AddHandler txtHighMeasured3.Validated, AddressOf DecimalTextBoxValidated

        AddHandler txtLowReference1.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtLowReference2.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtLowReference3.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtLowMeasured1.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtLowMeasured2.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtLowMeasured3.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtMidReference1.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtMidReference2.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtMidReference3.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtMidMeasured1.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtMidMeasured2.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtMidMeasured3.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtHighReference1.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtHighReference2.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtHighReference3.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtHighMeasured1.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtHighMeasured2.Validating, AddressOf DecimalTextBoxValidating
        AddHandler txtHighMeasured3.Validating, AddressOf DecimalTextBoxValidating

        AddHandler txtLowReference1.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtLowReference2.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtLowReference3.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtLowMeasured1.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtLowMeasured2.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtLowMeasured3.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtMidReference1.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtMidReference2.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtMidReference3.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtMidMeasured1.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtMidMeasured2.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtMidMeasured3.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtHighReference1.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtHighReference2.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtHighReference3.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtHighMeasured1.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtHighMeasured2.KeyUp, AddressOf DecimalTextBoxKeyUp
        AddHandler txtHighMeasured3.KeyUp, AddressOf DecimalTextBoxKeyUp
    End Sub

#End Region


End Class
End Namespace
