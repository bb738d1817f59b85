Namespace Lantarel.Breeze.UI.Editors.QA
Partial Class RATA
    Inherits System.Windows.Forms.UserControl

#Region "Windows Form Designer generated code"

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RATA))
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow()
        Me.tsNodeNavigation = New System.Windows.Forms.ToolStrip()
        Me.tlpRATAElements = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlRATAElements = New System.Windows.Forms.Panel()
        Me.pnlTestOverview = New System.Windows.Forms.Panel()
        Me.tlpTestOverview = New System.Windows.Forms.TableLayoutPanel()
        Me.fraRATAData = New System.Windows.Forms.GroupBox()
        Me.tlpRATAData = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlRATADataLeft = New System.Windows.Forms.Panel()
        Me.cmbFrequency = New System.Windows.Forms.ComboBox()
        Me.txtBAF = New System.Windows.Forms.TextBox()
        Me.lblFrequency = New System.Windows.Forms.Label()
        Me.lblOverallBAF = New System.Windows.Forms.Label()
        Me.tlpRATADataRight = New System.Windows.Forms.Panel()
        Me.txtLoadLevelCount = New System.Windows.Forms.TextBox()
        Me.txtRelativeAccuracy = New System.Windows.Forms.TextBox()
        Me.lblNumOfLevels = New System.Windows.Forms.Label()
        Me.lblRelativeAccuracy = New System.Windows.Forms.Label()
        Me.fraTestSummary = New System.Windows.Forms.GroupBox()
        Me.tlpTestSummaryMain = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlTestSummaryBottom = New System.Windows.Forms.Panel()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.tplTestSummaryTop = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlTestSummaryLeft = New System.Windows.Forms.Panel()
        Me.txtBeginTime = New System.Windows.Forms.TextBox()
        Me.txtTestNumber = New System.Windows.Forms.TextBox()
        Me.txtUSPID = New System.Windows.Forms.TextBox()
        Me.lblBeginTime = New System.Windows.Forms.Label()
        Me.lblTestReason = New System.Windows.Forms.Label()
        Me.lblTestNumber = New System.Windows.Forms.Label()
        Me.lblUSPID = New System.Windows.Forms.Label()
        Me.cmbTestReason = New System.Windows.Forms.ComboBox()
        Me.pnlTestSummaryRight = New System.Windows.Forms.Panel()
        Me.txtTestResult = New System.Windows.Forms.TextBox()
        Me.lblTestResult = New System.Windows.Forms.Label()
        Me.txtEndTime = New System.Windows.Forms.TextBox()
        Me.chkGracePeriod = New System.Windows.Forms.CheckBox()
        Me.txtMID = New System.Windows.Forms.TextBox()
        Me.lblEndTime = New System.Windows.Forms.Label()
        Me.lblGracePeriod = New System.Windows.Forms.Label()
        Me.lblMID = New System.Windows.Forms.Label()
        Me.pnlTestQualificationData = New System.Windows.Forms.Panel()
        Me.fraTestQualificationData = New System.Windows.Forms.GroupBox()
        Me.txtLowPercent = New System.Windows.Forms.TextBox()
        Me.txtMidPercent = New System.Windows.Forms.TextBox()
        Me.txtHighPercent = New System.Windows.Forms.TextBox()
        Me.txtEndHistoryDate = New System.Windows.Forms.TextBox()
        Me.txtBeginHistoryDate = New System.Windows.Forms.TextBox()
        Me.cmbClaim = New System.Windows.Forms.ComboBox()
        Me.lblLowPercent = New System.Windows.Forms.Label()
        Me.lblMidPercent = New System.Windows.Forms.Label()
        Me.lblHighPercent = New System.Windows.Forms.Label()
        Me.lblEndDate = New System.Windows.Forms.Label()
        Me.lblBeginDate = New System.Windows.Forms.Label()
        Me.lblClaim = New System.Windows.Forms.Label()
        Me.pnlRATASummary = New System.Windows.Forms.Panel()
        Me.fraRATASummaryData = New System.Windows.Forms.GroupBox()
        Me.tlpRATASummary = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlRATASummaryRight = New System.Windows.Forms.Panel()
        Me.txtLoadDefaultWAF = New System.Windows.Forms.TextBox()
        Me.txtLoadStackArea = New System.Windows.Forms.TextBox()
        Me.txtLoadTValue = New System.Windows.Forms.TextBox()
        Me.txtLoadStdDeviation = New System.Windows.Forms.TextBox()
        Me.txtLoadRATAValue = New System.Windows.Forms.TextBox()
        Me.txtLoadAvgLoad = New System.Windows.Forms.TextBox()
        Me.chkLoadAPS = New System.Windows.Forms.CheckBox()
        Me.lblLoadDefaultWAF = New System.Windows.Forms.Label()
        Me.lblLoadStackArea = New System.Windows.Forms.Label()
        Me.lblLoadAPS = New System.Windows.Forms.Label()
        Me.lblLoadTValue = New System.Windows.Forms.Label()
        Me.lblLoadStdDeviation = New System.Windows.Forms.Label()
        Me.lblLoadMeanRATAValue = New System.Windows.Forms.Label()
        Me.lblLoadAvgLoad = New System.Windows.Forms.Label()
        Me.pnlRATASummaryLeft = New System.Windows.Forms.Panel()
        Me.txtLoadCalcWAF = New System.Windows.Forms.TextBox()
        Me.txtLoadTraversePoints = New System.Windows.Forms.TextBox()
        Me.txtLoadStackDiam = New System.Windows.Forms.TextBox()
        Me.txtLoadConfidenceCoef = New System.Windows.Forms.TextBox()
        Me.txtLoadDiff = New System.Windows.Forms.TextBox()
        Me.txtLoadCEMValue = New System.Windows.Forms.TextBox()
        Me.txtLoadBAF = New System.Windows.Forms.TextBox()
        Me.txtLoadRelativeAccuracy = New System.Windows.Forms.TextBox()
        Me.cmbLoadCO2O2Ref = New System.Windows.Forms.ComboBox()
        Me.cmbLoadOpLevel = New System.Windows.Forms.ComboBox()
        Me.cmbLoadRefMethod = New System.Windows.Forms.ComboBox()
        Me.lblLoadCalcWAF = New System.Windows.Forms.Label()
        Me.lblLoadTraversePoints = New System.Windows.Forms.Label()
        Me.lblLoadCO2O2Reference = New System.Windows.Forms.Label()
        Me.lblLoadRelativeAccuracy = New System.Windows.Forms.Label()
        Me.lblLoadStackDiameter = New System.Windows.Forms.Label()
        Me.lblLoadBAF = New System.Windows.Forms.Label()
        Me.lblLoadConfidence = New System.Windows.Forms.Label()
        Me.lblLoadMeanDiff = New System.Windows.Forms.Label()
        Me.lblLoadCEMValue = New System.Windows.Forms.Label()
        Me.lblLoadReferenceMethod = New System.Windows.Forms.Label()
        Me.lbLoadlOperatingLevel = New System.Windows.Forms.Label()
        Me.pnlRunData = New System.Windows.Forms.Panel()
        Me.fraRunData = New System.Windows.Forms.GroupBox()
        Me.xceedRunGrid = New Xceed.Grid.GridControl()
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow2 = New Xceed.Grid.ColumnManagerRow()
        Me.pnlPGVPAETB = New System.Windows.Forms.Panel()
        Me.tlpPGVPAETB = New System.Windows.Forms.TableLayoutPanel()
        Me.fraAETB = New System.Windows.Forms.GroupBox()
        Me.xgcAETB = New Xceed.Grid.GridControl()
        Me.dataRowTemplate3 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow4 = New Xceed.Grid.ColumnManagerRow()
        Me.fraPGVP = New System.Windows.Forms.GroupBox()
        Me.xgcPGVP = New Xceed.Grid.GridControl()
        Me.dataRowTemplate2 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow3 = New Xceed.Grid.ColumnManagerRow()
        Me.errErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpRATAElements.SuspendLayout()
        Me.pnlRATAElements.SuspendLayout()
        Me.pnlTestOverview.SuspendLayout()
        Me.tlpTestOverview.SuspendLayout()
        Me.fraRATAData.SuspendLayout()
        Me.tlpRATAData.SuspendLayout()
        Me.pnlRATADataLeft.SuspendLayout()
        Me.tlpRATADataRight.SuspendLayout()
        Me.fraTestSummary.SuspendLayout()
        Me.tlpTestSummaryMain.SuspendLayout()
        Me.pnlTestSummaryBottom.SuspendLayout()
        Me.tplTestSummaryTop.SuspendLayout()
        Me.pnlTestSummaryLeft.SuspendLayout()
        Me.pnlTestSummaryRight.SuspendLayout()
        Me.pnlTestQualificationData.SuspendLayout()
        Me.fraTestQualificationData.SuspendLayout()
        Me.pnlRATASummary.SuspendLayout()
        Me.fraRATASummaryData.SuspendLayout()
        Me.tlpRATASummary.SuspendLayout()
        Me.pnlRATASummaryRight.SuspendLayout()
        Me.pnlRATASummaryLeft.SuspendLayout()
        Me.pnlRunData.SuspendLayout()
        Me.fraRunData.SuspendLayout()
        CType(Me.xceedRunGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPGVPAETB.SuspendLayout()
        Me.tlpPGVPAETB.SuspendLayout()
        Me.fraAETB.SuspendLayout()
        CType(Me.xgcAETB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraPGVP.SuspendLayout()
        CType(Me.xgcPGVP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.errErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tsNodeNavigation
        '
        Me.tsNodeNavigation.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsNodeNavigation.Location = New System.Drawing.Point(0, 0)
        Me.tsNodeNavigation.Name = "tsNodeNavigation"
        Me.tsNodeNavigation.Size = New System.Drawing.Size(691, 25)
        Me.tsNodeNavigation.TabIndex = 1
        Me.tsNodeNavigation.Text = "ToolStrip1"
        '
        'tlpRATAElements
        '
        Me.tlpRATAElements.ColumnCount = 1
        Me.tlpRATAElements.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRATAElements.Controls.Add(Me.pnlRATAElements, 0, 0)
        Me.tlpRATAElements.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpRATAElements.Location = New System.Drawing.Point(0, 25)
        Me.tlpRATAElements.Name = "tlpRATAElements"
        Me.tlpRATAElements.RowCount = 1
        Me.tlpRATAElements.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRATAElements.Size = New System.Drawing.Size(691, 428)
        Me.tlpRATAElements.TabIndex = 7
        '
        'pnlRATAElements
        '
        Me.pnlRATAElements.Controls.Add(Me.pnlTestOverview)
        Me.pnlRATAElements.Controls.Add(Me.pnlTestQualificationData)
        Me.pnlRATAElements.Controls.Add(Me.pnlRATASummary)
        Me.pnlRATAElements.Controls.Add(Me.pnlRunData)
        Me.pnlRATAElements.Controls.Add(Me.pnlPGVPAETB)
        Me.pnlRATAElements.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRATAElements.Location = New System.Drawing.Point(3, 3)
        Me.pnlRATAElements.Name = "pnlRATAElements"
        Me.pnlRATAElements.Size = New System.Drawing.Size(685, 422)
        Me.pnlRATAElements.TabIndex = 7
        '
        'pnlTestOverview
        '
        Me.pnlTestOverview.Controls.Add(Me.tlpTestOverview)
        Me.pnlTestOverview.Location = New System.Drawing.Point(183, 35)
        Me.pnlTestOverview.MinimumSize = New System.Drawing.Size(445, 275)
        Me.pnlTestOverview.Name = "pnlTestOverview"
        Me.pnlTestOverview.Size = New System.Drawing.Size(445, 275)
        Me.pnlTestOverview.TabIndex = 2
        '
        'tlpTestOverview
        '
        Me.tlpTestOverview.ColumnCount = 1
        Me.tlpTestOverview.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpTestOverview.Controls.Add(Me.fraRATAData, 0, 1)
        Me.tlpTestOverview.Controls.Add(Me.fraTestSummary, 0, 0)
        Me.tlpTestOverview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpTestOverview.Location = New System.Drawing.Point(0, 0)
        Me.tlpTestOverview.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpTestOverview.Name = "tlpTestOverview"
        Me.tlpTestOverview.RowCount = 2
        Me.tlpTestOverview.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 65.9864!))
        Me.tlpTestOverview.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 34.01361!))
        Me.tlpTestOverview.Size = New System.Drawing.Size(445, 275)
        Me.tlpTestOverview.TabIndex = 0
        '
        'fraRATAData
        '
        Me.fraRATAData.Controls.Add(Me.tlpRATAData)
        Me.fraRATAData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraRATAData.Location = New System.Drawing.Point(3, 184)
        Me.fraRATAData.Name = "fraRATAData"
        Me.fraRATAData.Size = New System.Drawing.Size(439, 88)
        Me.fraRATAData.TabIndex = 1
        Me.fraRATAData.TabStop = False
        Me.fraRATAData.Text = "RATA Data"
        '
        'tlpRATAData
        '
        Me.tlpRATAData.ColumnCount = 2
        Me.tlpRATAData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRATAData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRATAData.Controls.Add(Me.pnlRATADataLeft, 0, 0)
        Me.tlpRATAData.Controls.Add(Me.tlpRATADataRight, 1, 0)
        Me.tlpRATAData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpRATAData.Location = New System.Drawing.Point(3, 16)
        Me.tlpRATAData.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpRATAData.Name = "tlpRATAData"
        Me.tlpRATAData.RowCount = 1
        Me.tlpRATAData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRATAData.Size = New System.Drawing.Size(433, 69)
        Me.tlpRATAData.TabIndex = 0
        '
        'pnlRATADataLeft
        '
        Me.pnlRATADataLeft.Controls.Add(Me.cmbFrequency)
        Me.pnlRATADataLeft.Controls.Add(Me.txtBAF)
        Me.pnlRATADataLeft.Controls.Add(Me.lblFrequency)
        Me.pnlRATADataLeft.Controls.Add(Me.lblOverallBAF)
        Me.pnlRATADataLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRATADataLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlRATADataLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlRATADataLeft.Name = "pnlRATADataLeft"
        Me.pnlRATADataLeft.Size = New System.Drawing.Size(216, 69)
        Me.pnlRATADataLeft.TabIndex = 0
        '
        'cmbFrequency
        '
        Me.cmbFrequency.FormattingEnabled = True
        Me.cmbFrequency.Location = New System.Drawing.Point(98, 27)
        Me.cmbFrequency.Name = "cmbFrequency"
        Me.cmbFrequency.Size = New System.Drawing.Size(117, 21)
        Me.cmbFrequency.TabIndex = 12
        '
        'txtBAF
        '
        Me.txtBAF.Location = New System.Drawing.Point(98, 4)
        Me.txtBAF.Name = "txtBAF"
        Me.txtBAF.ReadOnly = True
        Me.txtBAF.Size = New System.Drawing.Size(117, 20)
        Me.txtBAF.TabIndex = 10
        '
        'lblFrequency
        '
        Me.lblFrequency.AutoSize = True
        Me.lblFrequency.Location = New System.Drawing.Point(3, 30)
        Me.lblFrequency.Name = "lblFrequency"
        Me.lblFrequency.Size = New System.Drawing.Size(92, 13)
        Me.lblFrequency.TabIndex = 2
        Me.lblFrequency.Text = "RATA Frequency:"
        '
        'lblOverallBAF
        '
        Me.lblOverallBAF.AutoSize = True
        Me.lblOverallBAF.Location = New System.Drawing.Point(3, 11)
        Me.lblOverallBAF.Name = "lblOverallBAF"
        Me.lblOverallBAF.Size = New System.Drawing.Size(66, 13)
        Me.lblOverallBAF.TabIndex = 0
        Me.lblOverallBAF.Text = "Overall BAF:"
        '
        'tlpRATADataRight
        '
        Me.tlpRATADataRight.Controls.Add(Me.txtLoadLevelCount)
        Me.tlpRATADataRight.Controls.Add(Me.txtRelativeAccuracy)
        Me.tlpRATADataRight.Controls.Add(Me.lblNumOfLevels)
        Me.tlpRATADataRight.Controls.Add(Me.lblRelativeAccuracy)
        Me.tlpRATADataRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpRATADataRight.Location = New System.Drawing.Point(216, 0)
        Me.tlpRATADataRight.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpRATADataRight.Name = "tlpRATADataRight"
        Me.tlpRATADataRight.Size = New System.Drawing.Size(217, 69)
        Me.tlpRATADataRight.TabIndex = 1
        '
        'txtLoadLevelCount
        '
        Me.txtLoadLevelCount.Location = New System.Drawing.Point(98, 27)
        Me.txtLoadLevelCount.Name = "txtLoadLevelCount"
        Me.txtLoadLevelCount.ReadOnly = True
        Me.txtLoadLevelCount.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadLevelCount.TabIndex = 13
        '
        'txtRelativeAccuracy
        '
        Me.txtRelativeAccuracy.Location = New System.Drawing.Point(98, 4)
        Me.txtRelativeAccuracy.Name = "txtRelativeAccuracy"
        Me.txtRelativeAccuracy.ReadOnly = True
        Me.txtRelativeAccuracy.Size = New System.Drawing.Size(117, 20)
        Me.txtRelativeAccuracy.TabIndex = 11
        '
        'lblNumOfLevels
        '
        Me.lblNumOfLevels.AutoSize = True
        Me.lblNumOfLevels.Location = New System.Drawing.Point(3, 30)
        Me.lblNumOfLevels.Name = "lblNumOfLevels"
        Me.lblNumOfLevels.Size = New System.Drawing.Size(68, 13)
        Me.lblNumOfLevels.TabIndex = 2
        Me.lblNumOfLevels.Text = "Load Levels:"
        '
        'lblRelativeAccuracy
        '
        Me.lblRelativeAccuracy.AutoSize = True
        Me.lblRelativeAccuracy.Location = New System.Drawing.Point(3, 7)
        Me.lblRelativeAccuracy.Name = "lblRelativeAccuracy"
        Me.lblRelativeAccuracy.Size = New System.Drawing.Size(97, 13)
        Me.lblRelativeAccuracy.TabIndex = 0
        Me.lblRelativeAccuracy.Text = "Relative Accuracy:"
        '
        'fraTestSummary
        '
        Me.fraTestSummary.Controls.Add(Me.tlpTestSummaryMain)
        Me.fraTestSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraTestSummary.Location = New System.Drawing.Point(3, 3)
        Me.fraTestSummary.Name = "fraTestSummary"
        Me.fraTestSummary.Padding = New System.Windows.Forms.Padding(2)
        Me.fraTestSummary.Size = New System.Drawing.Size(439, 175)
        Me.fraTestSummary.TabIndex = 0
        Me.fraTestSummary.TabStop = False
        Me.fraTestSummary.Text = "Test Summary"
        '
        'tlpTestSummaryMain
        '
        Me.tlpTestSummaryMain.ColumnCount = 1
        Me.tlpTestSummaryMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTestSummaryMain.Controls.Add(Me.pnlTestSummaryBottom, 0, 1)
        Me.tlpTestSummaryMain.Controls.Add(Me.tplTestSummaryTop, 0, 0)
        Me.tlpTestSummaryMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpTestSummaryMain.Location = New System.Drawing.Point(2, 15)
        Me.tlpTestSummaryMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpTestSummaryMain.Name = "tlpTestSummaryMain"
        Me.tlpTestSummaryMain.RowCount = 2
        Me.tlpTestSummaryMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.tlpTestSummaryMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTestSummaryMain.Size = New System.Drawing.Size(435, 158)
        Me.tlpTestSummaryMain.TabIndex = 0
        '
        'pnlTestSummaryBottom
        '
        Me.pnlTestSummaryBottom.Controls.Add(Me.txtComment)
        Me.pnlTestSummaryBottom.Controls.Add(Me.lblComment)
        Me.pnlTestSummaryBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTestSummaryBottom.Location = New System.Drawing.Point(0, 106)
        Me.pnlTestSummaryBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTestSummaryBottom.Name = "pnlTestSummaryBottom"
        Me.pnlTestSummaryBottom.Size = New System.Drawing.Size(435, 52)
        Me.pnlTestSummaryBottom.TabIndex = 0
        '
        'txtComment
        '
        Me.txtComment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComment.Location = New System.Drawing.Point(64, 8)
        Me.txtComment.MaxLength = 1000
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(367, 38)
        Me.txtComment.TabIndex = 9
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Location = New System.Drawing.Point(3, 8)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(54, 13)
        Me.lblComment.TabIndex = 5
        Me.lblComment.Text = "Comment:"
        '
        'tplTestSummaryTop
        '
        Me.tplTestSummaryTop.ColumnCount = 2
        Me.tplTestSummaryTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tplTestSummaryTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tplTestSummaryTop.Controls.Add(Me.pnlTestSummaryLeft, 0, 0)
        Me.tplTestSummaryTop.Controls.Add(Me.pnlTestSummaryRight, 1, 0)
        Me.tplTestSummaryTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tplTestSummaryTop.Location = New System.Drawing.Point(0, 0)
        Me.tplTestSummaryTop.Margin = New System.Windows.Forms.Padding(0)
        Me.tplTestSummaryTop.Name = "tplTestSummaryTop"
        Me.tplTestSummaryTop.RowCount = 1
        Me.tplTestSummaryTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tplTestSummaryTop.Size = New System.Drawing.Size(435, 106)
        Me.tplTestSummaryTop.TabIndex = 1
        '
        'pnlTestSummaryLeft
        '
        Me.pnlTestSummaryLeft.Controls.Add(Me.txtBeginTime)
        Me.pnlTestSummaryLeft.Controls.Add(Me.txtTestNumber)
        Me.pnlTestSummaryLeft.Controls.Add(Me.txtUSPID)
        Me.pnlTestSummaryLeft.Controls.Add(Me.lblBeginTime)
        Me.pnlTestSummaryLeft.Controls.Add(Me.lblTestReason)
        Me.pnlTestSummaryLeft.Controls.Add(Me.lblTestNumber)
        Me.pnlTestSummaryLeft.Controls.Add(Me.lblUSPID)
        Me.pnlTestSummaryLeft.Controls.Add(Me.cmbTestReason)
        Me.pnlTestSummaryLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTestSummaryLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTestSummaryLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTestSummaryLeft.Name = "pnlTestSummaryLeft"
        Me.pnlTestSummaryLeft.Size = New System.Drawing.Size(217, 106)
        Me.pnlTestSummaryLeft.TabIndex = 0
        '
        'txtBeginTime
        '
        Me.txtBeginTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBeginTime.Location = New System.Drawing.Point(77, 79)
        Me.txtBeginTime.Name = "txtBeginTime"
        Me.txtBeginTime.ReadOnly = True
        Me.txtBeginTime.Size = New System.Drawing.Size(137, 20)
        Me.txtBeginTime.TabIndex = 7
        '
        'txtTestNumber
        '
        Me.txtTestNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestNumber.Location = New System.Drawing.Point(77, 31)
        Me.txtTestNumber.MaxLength = 18
        Me.txtTestNumber.Name = "txtTestNumber"
        Me.txtTestNumber.Size = New System.Drawing.Size(137, 20)
        Me.txtTestNumber.TabIndex = 3
        '
        'txtUSPID
        '
        Me.txtUSPID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUSPID.Location = New System.Drawing.Point(77, 8)
        Me.txtUSPID.Name = "txtUSPID"
        Me.txtUSPID.ReadOnly = True
        Me.txtUSPID.Size = New System.Drawing.Size(137, 20)
        Me.txtUSPID.TabIndex = 1
        '
        'lblBeginTime
        '
        Me.lblBeginTime.AutoSize = True
        Me.lblBeginTime.Location = New System.Drawing.Point(3, 84)
        Me.lblBeginTime.Name = "lblBeginTime"
        Me.lblBeginTime.Size = New System.Drawing.Size(63, 13)
        Me.lblBeginTime.TabIndex = 4
        Me.lblBeginTime.Text = "Begin Time:"
        '
        'lblTestReason
        '
        Me.lblTestReason.AutoSize = True
        Me.lblTestReason.Location = New System.Drawing.Point(3, 59)
        Me.lblTestReason.Name = "lblTestReason"
        Me.lblTestReason.Size = New System.Drawing.Size(71, 13)
        Me.lblTestReason.TabIndex = 2
        Me.lblTestReason.Text = "Test Reason:"
        '
        'lblTestNumber
        '
        Me.lblTestNumber.AutoSize = True
        Me.lblTestNumber.Location = New System.Drawing.Point(3, 35)
        Me.lblTestNumber.Name = "lblTestNumber"
        Me.lblTestNumber.Size = New System.Drawing.Size(71, 13)
        Me.lblTestNumber.TabIndex = 1
        Me.lblTestNumber.Text = "Test Number:"
        '
        'lblUSPID
        '
        Me.lblUSPID.AutoSize = True
        Me.lblUSPID.Location = New System.Drawing.Point(3, 11)
        Me.lblUSPID.Name = "lblUSPID"
        Me.lblUSPID.Size = New System.Drawing.Size(76, 13)
        Me.lblUSPID.TabIndex = 0
        Me.lblUSPID.Text = "Unit/Stack ID:"
        '
        'cmbTestReason
        '
        Me.cmbTestReason.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTestReason.FormattingEnabled = True
        Me.cmbTestReason.Location = New System.Drawing.Point(77, 54)
        Me.cmbTestReason.Name = "cmbTestReason"
        Me.cmbTestReason.Size = New System.Drawing.Size(137, 21)
        Me.cmbTestReason.TabIndex = 5
        '
        'pnlTestSummaryRight
        '
        Me.pnlTestSummaryRight.Controls.Add(Me.txtTestResult)
        Me.pnlTestSummaryRight.Controls.Add(Me.lblTestResult)
        Me.pnlTestSummaryRight.Controls.Add(Me.txtEndTime)
        Me.pnlTestSummaryRight.Controls.Add(Me.chkGracePeriod)
        Me.pnlTestSummaryRight.Controls.Add(Me.txtMID)
        Me.pnlTestSummaryRight.Controls.Add(Me.lblEndTime)
        Me.pnlTestSummaryRight.Controls.Add(Me.lblGracePeriod)
        Me.pnlTestSummaryRight.Controls.Add(Me.lblMID)
        Me.pnlTestSummaryRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTestSummaryRight.Location = New System.Drawing.Point(217, 0)
        Me.pnlTestSummaryRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTestSummaryRight.Name = "pnlTestSummaryRight"
        Me.pnlTestSummaryRight.Size = New System.Drawing.Size(218, 106)
        Me.pnlTestSummaryRight.TabIndex = 1
        '
        'txtTestResult
        '
        Me.txtTestResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestResult.Location = New System.Drawing.Point(77, 32)
        Me.txtTestResult.Name = "txtTestResult"
        Me.txtTestResult.ReadOnly = True
        Me.txtTestResult.Size = New System.Drawing.Size(138, 20)
        Me.txtTestResult.TabIndex = 4
        '
        'lblTestResult
        '
        Me.lblTestResult.AutoSize = True
        Me.lblTestResult.Location = New System.Drawing.Point(3, 35)
        Me.lblTestResult.Name = "lblTestResult"
        Me.lblTestResult.Size = New System.Drawing.Size(64, 13)
        Me.lblTestResult.TabIndex = 10
        Me.lblTestResult.Text = "Test Result:"
        '
        'txtEndTime
        '
        Me.txtEndTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEndTime.Location = New System.Drawing.Point(77, 79)
        Me.txtEndTime.Name = "txtEndTime"
        Me.txtEndTime.ReadOnly = True
        Me.txtEndTime.Size = New System.Drawing.Size(137, 20)
        Me.txtEndTime.TabIndex = 8
        '
        'chkGracePeriod
        '
        Me.chkGracePeriod.AutoSize = True
        Me.chkGracePeriod.Location = New System.Drawing.Point(78, 59)
        Me.chkGracePeriod.Name = "chkGracePeriod"
        Me.chkGracePeriod.Size = New System.Drawing.Size(15, 14)
        Me.chkGracePeriod.TabIndex = 6
        Me.chkGracePeriod.UseVisualStyleBackColor = True
        '
        'txtMID
        '
        Me.txtMID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMID.Location = New System.Drawing.Point(77, 8)
        Me.txtMID.Name = "txtMID"
        Me.txtMID.ReadOnly = True
        Me.txtMID.Size = New System.Drawing.Size(138, 20)
        Me.txtMID.TabIndex = 2
        '
        'lblEndTime
        '
        Me.lblEndTime.AutoSize = True
        Me.lblEndTime.Location = New System.Drawing.Point(3, 84)
        Me.lblEndTime.Name = "lblEndTime"
        Me.lblEndTime.Size = New System.Drawing.Size(55, 13)
        Me.lblEndTime.TabIndex = 2
        Me.lblEndTime.Text = "End Time:"
        '
        'lblGracePeriod
        '
        Me.lblGracePeriod.AutoSize = True
        Me.lblGracePeriod.Location = New System.Drawing.Point(3, 59)
        Me.lblGracePeriod.Name = "lblGracePeriod"
        Me.lblGracePeriod.Size = New System.Drawing.Size(72, 13)
        Me.lblGracePeriod.TabIndex = 1
        Me.lblGracePeriod.Text = "Grace Period:"
        '
        'lblMID
        '
        Me.lblMID.AutoSize = True
        Me.lblMID.Location = New System.Drawing.Point(3, 11)
        Me.lblMID.Name = "lblMID"
        Me.lblMID.Size = New System.Drawing.Size(58, 13)
        Me.lblMID.TabIndex = 0
        Me.lblMID.Text = "System ID:"
        '
        'pnlTestQualificationData
        '
        Me.pnlTestQualificationData.Controls.Add(Me.fraTestQualificationData)
        Me.pnlTestQualificationData.Location = New System.Drawing.Point(72, 51)
        Me.pnlTestQualificationData.Name = "pnlTestQualificationData"
        Me.pnlTestQualificationData.Size = New System.Drawing.Size(212, 178)
        Me.pnlTestQualificationData.TabIndex = 5
        '
        'fraTestQualificationData
        '
        Me.fraTestQualificationData.Controls.Add(Me.txtLowPercent)
        Me.fraTestQualificationData.Controls.Add(Me.txtMidPercent)
        Me.fraTestQualificationData.Controls.Add(Me.txtHighPercent)
        Me.fraTestQualificationData.Controls.Add(Me.txtEndHistoryDate)
        Me.fraTestQualificationData.Controls.Add(Me.txtBeginHistoryDate)
        Me.fraTestQualificationData.Controls.Add(Me.cmbClaim)
        Me.fraTestQualificationData.Controls.Add(Me.lblLowPercent)
        Me.fraTestQualificationData.Controls.Add(Me.lblMidPercent)
        Me.fraTestQualificationData.Controls.Add(Me.lblHighPercent)
        Me.fraTestQualificationData.Controls.Add(Me.lblEndDate)
        Me.fraTestQualificationData.Controls.Add(Me.lblBeginDate)
        Me.fraTestQualificationData.Controls.Add(Me.lblClaim)
        Me.fraTestQualificationData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraTestQualificationData.Location = New System.Drawing.Point(0, 0)
        Me.fraTestQualificationData.Name = "fraTestQualificationData"
        Me.fraTestQualificationData.Size = New System.Drawing.Size(212, 178)
        Me.fraTestQualificationData.TabIndex = 0
        Me.fraTestQualificationData.TabStop = False
        Me.fraTestQualificationData.Text = "Test Qualification Data"
        '
        'txtLowPercent
        '
        Me.txtLowPercent.Location = New System.Drawing.Point(74, 134)
        Me.txtLowPercent.Name = "txtLowPercent"
        Me.txtLowPercent.Size = New System.Drawing.Size(99, 20)
        Me.txtLowPercent.TabIndex = 6
        '
        'txtMidPercent
        '
        Me.txtMidPercent.Location = New System.Drawing.Point(74, 112)
        Me.txtMidPercent.Name = "txtMidPercent"
        Me.txtMidPercent.Size = New System.Drawing.Size(99, 20)
        Me.txtMidPercent.TabIndex = 5
        '
        'txtHighPercent
        '
        Me.txtHighPercent.Location = New System.Drawing.Point(74, 90)
        Me.txtHighPercent.Name = "txtHighPercent"
        Me.txtHighPercent.Size = New System.Drawing.Size(99, 20)
        Me.txtHighPercent.TabIndex = 4
        '
        'txtEndHistoryDate
        '
        Me.txtEndHistoryDate.Location = New System.Drawing.Point(74, 68)
        Me.txtEndHistoryDate.Name = "txtEndHistoryDate"
        Me.txtEndHistoryDate.Size = New System.Drawing.Size(99, 20)
        Me.txtEndHistoryDate.TabIndex = 3
        '
        'txtBeginHistoryDate
        '
        Me.txtBeginHistoryDate.Location = New System.Drawing.Point(74, 46)
        Me.txtBeginHistoryDate.Name = "txtBeginHistoryDate"
        Me.txtBeginHistoryDate.Size = New System.Drawing.Size(99, 20)
        Me.txtBeginHistoryDate.TabIndex = 2
        '
        'cmbClaim
        '
        Me.errErrorProvider.SetError(Me.cmbClaim, "")
        Me.cmbClaim.FormattingEnabled = True
        Me.cmbClaim.Location = New System.Drawing.Point(74, 24)
        Me.cmbClaim.Name = "cmbClaim"
        Me.cmbClaim.Size = New System.Drawing.Size(99, 21)
        Me.cmbClaim.TabIndex = 1
        '
        'lblLowPercent
        '
        Me.lblLowPercent.AutoSize = True
        Me.lblLowPercent.Location = New System.Drawing.Point(9, 137)
        Me.lblLowPercent.Name = "lblLowPercent"
        Me.lblLowPercent.Size = New System.Drawing.Size(41, 13)
        Me.lblLowPercent.TabIndex = 5
        Me.lblLowPercent.Text = "Low %:"
        '
        'lblMidPercent
        '
        Me.lblMidPercent.AutoSize = True
        Me.lblMidPercent.Location = New System.Drawing.Point(9, 116)
        Me.lblMidPercent.Name = "lblMidPercent"
        Me.lblMidPercent.Size = New System.Drawing.Size(38, 13)
        Me.lblMidPercent.TabIndex = 4
        Me.lblMidPercent.Text = "Mid %:"
        '
        'lblHighPercent
        '
        Me.lblHighPercent.AutoSize = True
        Me.lblHighPercent.Location = New System.Drawing.Point(9, 93)
        Me.lblHighPercent.Name = "lblHighPercent"
        Me.lblHighPercent.Size = New System.Drawing.Size(43, 13)
        Me.lblHighPercent.TabIndex = 3
        Me.lblHighPercent.Text = "High %:"
        '
        'lblEndDate
        '
        Me.lblEndDate.AutoSize = True
        Me.lblEndDate.Location = New System.Drawing.Point(9, 71)
        Me.lblEndDate.Name = "lblEndDate"
        Me.lblEndDate.Size = New System.Drawing.Size(55, 13)
        Me.lblEndDate.TabIndex = 2
        Me.lblEndDate.Text = "End Date:"
        '
        'lblBeginDate
        '
        Me.lblBeginDate.AutoSize = True
        Me.lblBeginDate.Location = New System.Drawing.Point(9, 49)
        Me.lblBeginDate.Name = "lblBeginDate"
        Me.lblBeginDate.Size = New System.Drawing.Size(63, 13)
        Me.lblBeginDate.TabIndex = 1
        Me.lblBeginDate.Text = "Begin Date:"
        '
        'lblClaim
        '
        Me.lblClaim.AutoSize = True
        Me.lblClaim.Location = New System.Drawing.Point(9, 27)
        Me.lblClaim.Name = "lblClaim"
        Me.lblClaim.Size = New System.Drawing.Size(35, 13)
        Me.lblClaim.TabIndex = 0
        Me.lblClaim.Text = "Claim:"
        '
        'pnlRATASummary
        '
        Me.pnlRATASummary.Controls.Add(Me.fraRATASummaryData)
        Me.pnlRATASummary.Location = New System.Drawing.Point(42, 83)
        Me.pnlRATASummary.MinimumSize = New System.Drawing.Size(445, 275)
        Me.pnlRATASummary.Name = "pnlRATASummary"
        Me.pnlRATASummary.Size = New System.Drawing.Size(445, 275)
        Me.pnlRATASummary.TabIndex = 3
        '
        'fraRATASummaryData
        '
        Me.fraRATASummaryData.Controls.Add(Me.tlpRATASummary)
        Me.fraRATASummaryData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraRATASummaryData.Location = New System.Drawing.Point(0, 0)
        Me.fraRATASummaryData.Name = "fraRATASummaryData"
        Me.fraRATASummaryData.Padding = New System.Windows.Forms.Padding(2)
        Me.fraRATASummaryData.Size = New System.Drawing.Size(445, 275)
        Me.fraRATASummaryData.TabIndex = 0
        Me.fraRATASummaryData.TabStop = False
        Me.fraRATASummaryData.Text = "RATA Summary Data"
        '
        'tlpRATASummary
        '
        Me.tlpRATASummary.ColumnCount = 2
        Me.tlpRATASummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRATASummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRATASummary.Controls.Add(Me.pnlRATASummaryRight, 0, 0)
        Me.tlpRATASummary.Controls.Add(Me.pnlRATASummaryLeft, 0, 0)
        Me.tlpRATASummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpRATASummary.Location = New System.Drawing.Point(2, 15)
        Me.tlpRATASummary.Name = "tlpRATASummary"
        Me.tlpRATASummary.RowCount = 1
        Me.tlpRATASummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRATASummary.Size = New System.Drawing.Size(441, 258)
        Me.tlpRATASummary.TabIndex = 0
        '
        'pnlRATASummaryRight
        '
        Me.pnlRATASummaryRight.Controls.Add(Me.txtLoadDefaultWAF)
        Me.pnlRATASummaryRight.Controls.Add(Me.txtLoadStackArea)
        Me.pnlRATASummaryRight.Controls.Add(Me.txtLoadTValue)
        Me.pnlRATASummaryRight.Controls.Add(Me.txtLoadStdDeviation)
        Me.pnlRATASummaryRight.Controls.Add(Me.txtLoadRATAValue)
        Me.pnlRATASummaryRight.Controls.Add(Me.txtLoadAvgLoad)
        Me.pnlRATASummaryRight.Controls.Add(Me.chkLoadAPS)
        Me.pnlRATASummaryRight.Controls.Add(Me.lblLoadDefaultWAF)
        Me.pnlRATASummaryRight.Controls.Add(Me.lblLoadStackArea)
        Me.pnlRATASummaryRight.Controls.Add(Me.lblLoadAPS)
        Me.pnlRATASummaryRight.Controls.Add(Me.lblLoadTValue)
        Me.pnlRATASummaryRight.Controls.Add(Me.lblLoadStdDeviation)
        Me.pnlRATASummaryRight.Controls.Add(Me.lblLoadMeanRATAValue)
        Me.pnlRATASummaryRight.Controls.Add(Me.lblLoadAvgLoad)
        Me.pnlRATASummaryRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRATASummaryRight.Location = New System.Drawing.Point(220, 0)
        Me.pnlRATASummaryRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlRATASummaryRight.Name = "pnlRATASummaryRight"
        Me.pnlRATASummaryRight.Size = New System.Drawing.Size(221, 258)
        Me.pnlRATASummaryRight.TabIndex = 6
        '
        'txtLoadDefaultWAF
        '
        Me.txtLoadDefaultWAF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadDefaultWAF.Location = New System.Drawing.Point(101, 226)
        Me.txtLoadDefaultWAF.Name = "txtLoadDefaultWAF"
        Me.txtLoadDefaultWAF.ReadOnly = True
        Me.txtLoadDefaultWAF.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadDefaultWAF.TabIndex = 18
        '
        'txtLoadStackArea
        '
        Me.txtLoadStackArea.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadStackArea.Location = New System.Drawing.Point(101, 182)
        Me.txtLoadStackArea.Name = "txtLoadStackArea"
        Me.txtLoadStackArea.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadStackArea.TabIndex = 15
        '
        'txtLoadTValue
        '
        Me.txtLoadTValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadTValue.Location = New System.Drawing.Point(101, 137)
        Me.txtLoadTValue.Name = "txtLoadTValue"
        Me.txtLoadTValue.ReadOnly = True
        Me.txtLoadTValue.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadTValue.TabIndex = 12
        '
        'txtLoadStdDeviation
        '
        Me.txtLoadStdDeviation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadStdDeviation.Location = New System.Drawing.Point(101, 115)
        Me.txtLoadStdDeviation.Name = "txtLoadStdDeviation"
        Me.txtLoadStdDeviation.ReadOnly = True
        Me.txtLoadStdDeviation.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadStdDeviation.TabIndex = 10
        '
        'txtLoadRATAValue
        '
        Me.txtLoadRATAValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadRATAValue.Location = New System.Drawing.Point(101, 93)
        Me.txtLoadRATAValue.Name = "txtLoadRATAValue"
        Me.txtLoadRATAValue.ReadOnly = True
        Me.txtLoadRATAValue.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadRATAValue.TabIndex = 8
        '
        'txtLoadAvgLoad
        '
        Me.txtLoadAvgLoad.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadAvgLoad.Location = New System.Drawing.Point(101, 43)
        Me.txtLoadAvgLoad.Name = "txtLoadAvgLoad"
        Me.txtLoadAvgLoad.ReadOnly = True
        Me.txtLoadAvgLoad.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadAvgLoad.TabIndex = 5
        '
        'chkLoadAPS
        '
        Me.chkLoadAPS.AutoSize = True
        Me.chkLoadAPS.Enabled = False
        Me.chkLoadAPS.Location = New System.Drawing.Point(38, 5)
        Me.chkLoadAPS.Name = "chkLoadAPS"
        Me.chkLoadAPS.Size = New System.Drawing.Size(15, 14)
        Me.chkLoadAPS.TabIndex = 2
        Me.chkLoadAPS.UseVisualStyleBackColor = True
        '
        'lblLoadDefaultWAF
        '
        Me.lblLoadDefaultWAF.AutoSize = True
        Me.lblLoadDefaultWAF.Location = New System.Drawing.Point(4, 229)
        Me.lblLoadDefaultWAF.Name = "lblLoadDefaultWAF"
        Me.lblLoadDefaultWAF.Size = New System.Drawing.Size(71, 13)
        Me.lblLoadDefaultWAF.TabIndex = 7
        Me.lblLoadDefaultWAF.Text = "Default WAF:"
        '
        'lblLoadStackArea
        '
        Me.lblLoadStackArea.AutoSize = True
        Me.lblLoadStackArea.Location = New System.Drawing.Point(4, 185)
        Me.lblLoadStackArea.Name = "lblLoadStackArea"
        Me.lblLoadStackArea.Size = New System.Drawing.Size(63, 13)
        Me.lblLoadStackArea.TabIndex = 6
        Me.lblLoadStackArea.Text = "Stack Area:"
        '
        'lblLoadAPS
        '
        Me.lblLoadAPS.AutoSize = True
        Me.lblLoadAPS.Location = New System.Drawing.Point(4, 6)
        Me.lblLoadAPS.Name = "lblLoadAPS"
        Me.lblLoadAPS.Size = New System.Drawing.Size(31, 13)
        Me.lblLoadAPS.TabIndex = 5
        Me.lblLoadAPS.Text = "APS:"
        '
        'lblLoadTValue
        '
        Me.lblLoadTValue.AutoSize = True
        Me.lblLoadTValue.Location = New System.Drawing.Point(4, 140)
        Me.lblLoadTValue.Name = "lblLoadTValue"
        Me.lblLoadTValue.Size = New System.Drawing.Size(47, 13)
        Me.lblLoadTValue.TabIndex = 3
        Me.lblLoadTValue.Text = "T Value:"
        '
        'lblLoadStdDeviation
        '
        Me.lblLoadStdDeviation.AutoSize = True
        Me.lblLoadStdDeviation.Location = New System.Drawing.Point(4, 118)
        Me.lblLoadStdDeviation.Name = "lblLoadStdDeviation"
        Me.lblLoadStdDeviation.Size = New System.Drawing.Size(74, 13)
        Me.lblLoadStdDeviation.TabIndex = 2
        Me.lblLoadStdDeviation.Text = "Std Deviation:"
        '
        'lblLoadMeanRATAValue
        '
        Me.lblLoadMeanRATAValue.AutoSize = True
        Me.lblLoadMeanRATAValue.Location = New System.Drawing.Point(4, 96)
        Me.lblLoadMeanRATAValue.Name = "lblLoadMeanRATAValue"
        Me.lblLoadMeanRATAValue.Size = New System.Drawing.Size(87, 13)
        Me.lblLoadMeanRATAValue.TabIndex = 1
        Me.lblLoadMeanRATAValue.Text = "Mean RATA Val:"
        '
        'lblLoadAvgLoad
        '
        Me.lblLoadAvgLoad.AutoSize = True
        Me.lblLoadAvgLoad.Location = New System.Drawing.Point(4, 47)
        Me.lblLoadAvgLoad.Name = "lblLoadAvgLoad"
        Me.lblLoadAvgLoad.Size = New System.Drawing.Size(77, 13)
        Me.lblLoadAvgLoad.TabIndex = 0
        Me.lblLoadAvgLoad.Text = "Average Load:"
        '
        'pnlRATASummaryLeft
        '
        Me.pnlRATASummaryLeft.Controls.Add(Me.txtLoadCalcWAF)
        Me.pnlRATASummaryLeft.Controls.Add(Me.txtLoadTraversePoints)
        Me.pnlRATASummaryLeft.Controls.Add(Me.txtLoadStackDiam)
        Me.pnlRATASummaryLeft.Controls.Add(Me.txtLoadConfidenceCoef)
        Me.pnlRATASummaryLeft.Controls.Add(Me.txtLoadDiff)
        Me.pnlRATASummaryLeft.Controls.Add(Me.txtLoadCEMValue)
        Me.pnlRATASummaryLeft.Controls.Add(Me.txtLoadBAF)
        Me.pnlRATASummaryLeft.Controls.Add(Me.txtLoadRelativeAccuracy)
        Me.pnlRATASummaryLeft.Controls.Add(Me.cmbLoadCO2O2Ref)
        Me.pnlRATASummaryLeft.Controls.Add(Me.cmbLoadOpLevel)
        Me.pnlRATASummaryLeft.Controls.Add(Me.cmbLoadRefMethod)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lblLoadCalcWAF)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lblLoadTraversePoints)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lblLoadCO2O2Reference)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lblLoadRelativeAccuracy)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lblLoadStackDiameter)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lblLoadBAF)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lblLoadConfidence)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lblLoadMeanDiff)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lblLoadCEMValue)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lblLoadReferenceMethod)
        Me.pnlRATASummaryLeft.Controls.Add(Me.lbLoadlOperatingLevel)
        Me.pnlRATASummaryLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRATASummaryLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlRATASummaryLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlRATASummaryLeft.Name = "pnlRATASummaryLeft"
        Me.pnlRATASummaryLeft.Size = New System.Drawing.Size(220, 258)
        Me.pnlRATASummaryLeft.TabIndex = 5
        '
        'txtLoadCalcWAF
        '
        Me.txtLoadCalcWAF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadCalcWAF.Location = New System.Drawing.Point(98, 226)
        Me.txtLoadCalcWAF.Name = "txtLoadCalcWAF"
        Me.txtLoadCalcWAF.ReadOnly = True
        Me.txtLoadCalcWAF.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadCalcWAF.TabIndex = 17
        '
        'txtLoadTraversePoints
        '
        Me.txtLoadTraversePoints.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadTraversePoints.Location = New System.Drawing.Point(98, 204)
        Me.txtLoadTraversePoints.Name = "txtLoadTraversePoints"
        Me.txtLoadTraversePoints.ReadOnly = True
        Me.txtLoadTraversePoints.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadTraversePoints.TabIndex = 16
        '
        'txtLoadStackDiam
        '
        Me.txtLoadStackDiam.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadStackDiam.Location = New System.Drawing.Point(98, 182)
        Me.txtLoadStackDiam.Name = "txtLoadStackDiam"
        Me.txtLoadStackDiam.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadStackDiam.TabIndex = 14
        '
        'txtLoadConfidenceCoef
        '
        Me.txtLoadConfidenceCoef.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadConfidenceCoef.Location = New System.Drawing.Point(98, 137)
        Me.txtLoadConfidenceCoef.Name = "txtLoadConfidenceCoef"
        Me.txtLoadConfidenceCoef.ReadOnly = True
        Me.txtLoadConfidenceCoef.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadConfidenceCoef.TabIndex = 11
        '
        'txtLoadDiff
        '
        Me.txtLoadDiff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadDiff.Location = New System.Drawing.Point(98, 115)
        Me.txtLoadDiff.Name = "txtLoadDiff"
        Me.txtLoadDiff.ReadOnly = True
        Me.txtLoadDiff.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadDiff.TabIndex = 9
        '
        'txtLoadCEMValue
        '
        Me.txtLoadCEMValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadCEMValue.Location = New System.Drawing.Point(98, 93)
        Me.txtLoadCEMValue.Name = "txtLoadCEMValue"
        Me.txtLoadCEMValue.ReadOnly = True
        Me.txtLoadCEMValue.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadCEMValue.TabIndex = 7
        '
        'txtLoadBAF
        '
        Me.txtLoadBAF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadBAF.Location = New System.Drawing.Point(98, 25)
        Me.txtLoadBAF.Name = "txtLoadBAF"
        Me.txtLoadBAF.ReadOnly = True
        Me.txtLoadBAF.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadBAF.TabIndex = 3
        '
        'txtLoadRelativeAccuracy
        '
        Me.txtLoadRelativeAccuracy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoadRelativeAccuracy.Location = New System.Drawing.Point(98, 3)
        Me.txtLoadRelativeAccuracy.Name = "txtLoadRelativeAccuracy"
        Me.txtLoadRelativeAccuracy.ReadOnly = True
        Me.txtLoadRelativeAccuracy.Size = New System.Drawing.Size(117, 20)
        Me.txtLoadRelativeAccuracy.TabIndex = 1
        '
        'cmbLoadCO2O2Ref
        '
        Me.cmbLoadCO2O2Ref.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbLoadCO2O2Ref.FormattingEnabled = True
        Me.cmbLoadCO2O2Ref.Location = New System.Drawing.Point(98, 159)
        Me.cmbLoadCO2O2Ref.Name = "cmbLoadCO2O2Ref"
        Me.cmbLoadCO2O2Ref.Size = New System.Drawing.Size(117, 21)
        Me.cmbLoadCO2O2Ref.TabIndex = 13
        '
        'cmbLoadOpLevel
        '
        Me.cmbLoadOpLevel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbLoadOpLevel.FormattingEnabled = True
        Me.cmbLoadOpLevel.Location = New System.Drawing.Point(98, 47)
        Me.cmbLoadOpLevel.Name = "cmbLoadOpLevel"
        Me.cmbLoadOpLevel.Size = New System.Drawing.Size(117, 21)
        Me.cmbLoadOpLevel.TabIndex = 4
        '
        'cmbLoadRefMethod
        '
        Me.cmbLoadRefMethod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbLoadRefMethod.FormattingEnabled = True
        Me.cmbLoadRefMethod.Location = New System.Drawing.Point(98, 70)
        Me.cmbLoadRefMethod.Name = "cmbLoadRefMethod"
        Me.cmbLoadRefMethod.Size = New System.Drawing.Size(117, 21)
        Me.cmbLoadRefMethod.TabIndex = 6
        '
        'lblLoadCalcWAF
        '
        Me.lblLoadCalcWAF.AutoSize = True
        Me.lblLoadCalcWAF.Location = New System.Drawing.Point(4, 229)
        Me.lblLoadCalcWAF.Name = "lblLoadCalcWAF"
        Me.lblLoadCalcWAF.Size = New System.Drawing.Size(87, 13)
        Me.lblLoadCalcWAF.TabIndex = 9
        Me.lblLoadCalcWAF.Text = "Calculated WAF:"
        '
        'lblLoadTraversePoints
        '
        Me.lblLoadTraversePoints.AutoSize = True
        Me.lblLoadTraversePoints.Location = New System.Drawing.Point(4, 205)
        Me.lblLoadTraversePoints.Name = "lblLoadTraversePoints"
        Me.lblLoadTraversePoints.Size = New System.Drawing.Size(84, 13)
        Me.lblLoadTraversePoints.TabIndex = 8
        Me.lblLoadTraversePoints.Text = "Traverse Points:"
        '
        'lblLoadCO2O2Reference
        '
        Me.lblLoadCO2O2Reference.AutoSize = True
        Me.lblLoadCO2O2Reference.Location = New System.Drawing.Point(4, 162)
        Me.lblLoadCO2O2Reference.Name = "lblLoadCO2O2Reference"
        Me.lblLoadCO2O2Reference.Size = New System.Drawing.Size(70, 13)
        Me.lblLoadCO2O2Reference.TabIndex = 7
        Me.lblLoadCO2O2Reference.Text = "CO2/O2 Ref:"
        '
        'lblLoadRelativeAccuracy
        '
        Me.lblLoadRelativeAccuracy.AutoSize = True
        Me.lblLoadRelativeAccuracy.Location = New System.Drawing.Point(4, 6)
        Me.lblLoadRelativeAccuracy.Name = "lblLoadRelativeAccuracy"
        Me.lblLoadRelativeAccuracy.Size = New System.Drawing.Size(71, 13)
        Me.lblLoadRelativeAccuracy.TabIndex = 6
        Me.lblLoadRelativeAccuracy.Text = "Relative Acc:"
        '
        'lblLoadStackDiameter
        '
        Me.lblLoadStackDiameter.AutoSize = True
        Me.lblLoadStackDiameter.Location = New System.Drawing.Point(4, 185)
        Me.lblLoadStackDiameter.Name = "lblLoadStackDiameter"
        Me.lblLoadStackDiameter.Size = New System.Drawing.Size(83, 13)
        Me.lblLoadStackDiameter.TabIndex = 4
        Me.lblLoadStackDiameter.Text = "Stack Diameter:"
        '
        'lblLoadBAF
        '
        Me.lblLoadBAF.AutoSize = True
        Me.lblLoadBAF.Location = New System.Drawing.Point(4, 28)
        Me.lblLoadBAF.Name = "lblLoadBAF"
        Me.lblLoadBAF.Size = New System.Drawing.Size(30, 13)
        Me.lblLoadBAF.TabIndex = 5
        Me.lblLoadBAF.Text = "BAF:"
        '
        'lblLoadConfidence
        '
        Me.lblLoadConfidence.AutoSize = True
        Me.lblLoadConfidence.Location = New System.Drawing.Point(4, 140)
        Me.lblLoadConfidence.Name = "lblLoadConfidence"
        Me.lblLoadConfidence.Size = New System.Drawing.Size(89, 13)
        Me.lblLoadConfidence.TabIndex = 4
        Me.lblLoadConfidence.Text = "Confidence Coef:"
        '
        'lblLoadMeanDiff
        '
        Me.lblLoadMeanDiff.AutoSize = True
        Me.lblLoadMeanDiff.Location = New System.Drawing.Point(4, 118)
        Me.lblLoadMeanDiff.Name = "lblLoadMeanDiff"
        Me.lblLoadMeanDiff.Size = New System.Drawing.Size(89, 13)
        Me.lblLoadMeanDiff.TabIndex = 3
        Me.lblLoadMeanDiff.Text = "Mean Difference:"
        '
        'lblLoadCEMValue
        '
        Me.lblLoadCEMValue.AutoSize = True
        Me.lblLoadCEMValue.Location = New System.Drawing.Point(4, 96)
        Me.lblLoadCEMValue.Name = "lblLoadCEMValue"
        Me.lblLoadCEMValue.Size = New System.Drawing.Size(93, 13)
        Me.lblLoadCEMValue.TabIndex = 2
        Me.lblLoadCEMValue.Text = "Mean CEM Value:"
        '
        'lblLoadReferenceMethod
        '
        Me.lblLoadReferenceMethod.AutoSize = True
        Me.lblLoadReferenceMethod.Location = New System.Drawing.Point(4, 73)
        Me.lblLoadReferenceMethod.Name = "lblLoadReferenceMethod"
        Me.lblLoadReferenceMethod.Size = New System.Drawing.Size(66, 13)
        Me.lblLoadReferenceMethod.TabIndex = 1
        Me.lblLoadReferenceMethod.Text = "Ref Method:"
        '
        'lbLoadlOperatingLevel
        '
        Me.lbLoadlOperatingLevel.AutoSize = True
        Me.lbLoadlOperatingLevel.Location = New System.Drawing.Point(4, 50)
        Me.lbLoadlOperatingLevel.Name = "lbLoadlOperatingLevel"
        Me.lbLoadlOperatingLevel.Size = New System.Drawing.Size(85, 13)
        Me.lbLoadlOperatingLevel.TabIndex = 0
        Me.lbLoadlOperatingLevel.Text = "Operating Level:"
        '
        'pnlRunData
        '
        Me.pnlRunData.Controls.Add(Me.fraRunData)
        Me.pnlRunData.Location = New System.Drawing.Point(3, 126)
        Me.pnlRunData.Name = "pnlRunData"
        Me.pnlRunData.Size = New System.Drawing.Size(414, 262)
        Me.pnlRunData.TabIndex = 4
        '
        'fraRunData
        '
        Me.fraRunData.Controls.Add(Me.xceedRunGrid)
        Me.fraRunData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraRunData.Location = New System.Drawing.Point(0, 0)
        Me.fraRunData.Name = "fraRunData"
        Me.fraRunData.Size = New System.Drawing.Size(414, 262)
        Me.fraRunData.TabIndex = 0
        Me.fraRunData.TabStop = False
        Me.fraRunData.Text = "Run Data"
        '
        'xceedRunGrid
        '
        Me.xceedRunGrid.DataRowTemplate = Me.dataRowTemplate1
        Me.xceedRunGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xceedRunGrid.FixedHeaderRows.Add(Me.ColumnManagerRow2)
        Me.xceedRunGrid.Location = New System.Drawing.Point(3, 16)
        Me.xceedRunGrid.Name = "xceedRunGrid"
        Me.xceedRunGrid.Size = New System.Drawing.Size(408, 243)
        Me.xceedRunGrid.TabIndex = 0
        Me.xceedRunGrid.UIVirtualizationMode = Xceed.Grid.UIVirtualizationMode.None
        '
        'pnlPGVPAETB
        '
        Me.pnlPGVPAETB.Controls.Add(Me.tlpPGVPAETB)
        Me.pnlPGVPAETB.Location = New System.Drawing.Point(9, 51)
        Me.pnlPGVPAETB.Name = "pnlPGVPAETB"
        Me.pnlPGVPAETB.Size = New System.Drawing.Size(598, 331)
        Me.pnlPGVPAETB.TabIndex = 6
        '
        'tlpPGVPAETB
        '
        Me.tlpPGVPAETB.ColumnCount = 1
        Me.tlpPGVPAETB.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpPGVPAETB.Controls.Add(Me.fraAETB, 0, 1)
        Me.tlpPGVPAETB.Controls.Add(Me.fraPGVP, 0, 0)
        Me.tlpPGVPAETB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpPGVPAETB.Location = New System.Drawing.Point(0, 0)
        Me.tlpPGVPAETB.Name = "tlpPGVPAETB"
        Me.tlpPGVPAETB.RowCount = 2
        Me.tlpPGVPAETB.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpPGVPAETB.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpPGVPAETB.Size = New System.Drawing.Size(598, 331)
        Me.tlpPGVPAETB.TabIndex = 2
        '
        'fraAETB
        '
        Me.fraAETB.Controls.Add(Me.xgcAETB)
        Me.fraAETB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraAETB.Location = New System.Drawing.Point(3, 168)
        Me.fraAETB.Name = "fraAETB"
        Me.fraAETB.Size = New System.Drawing.Size(592, 160)
        Me.fraAETB.TabIndex = 2
        Me.fraAETB.TabStop = False
        Me.fraAETB.Text = "Air Emission Testing"
        '
        'xgcAETB
        '
        Me.xgcAETB.DataRowTemplate = Me.dataRowTemplate3
        Me.xgcAETB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xgcAETB.FixedHeaderRows.Add(Me.ColumnManagerRow4)
        Me.xgcAETB.Location = New System.Drawing.Point(3, 16)
        Me.xgcAETB.Name = "xgcAETB"
        Me.xgcAETB.Size = New System.Drawing.Size(586, 141)
        Me.xgcAETB.TabIndex = 0
        Me.xgcAETB.UIVirtualizationMode = Xceed.Grid.UIVirtualizationMode.None
        '
        'fraPGVP
        '
        Me.fraPGVP.Controls.Add(Me.xgcPGVP)
        Me.fraPGVP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraPGVP.Location = New System.Drawing.Point(3, 3)
        Me.fraPGVP.Name = "fraPGVP"
        Me.fraPGVP.Size = New System.Drawing.Size(592, 159)
        Me.fraPGVP.TabIndex = 1
        Me.fraPGVP.TabStop = False
        Me.fraPGVP.Text = "Protocol Gas"
        '
        'xgcPGVP
        '
        Me.xgcPGVP.DataRowTemplate = Me.dataRowTemplate2
        Me.xgcPGVP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xgcPGVP.FixedHeaderRows.Add(Me.ColumnManagerRow3)
        Me.xgcPGVP.Location = New System.Drawing.Point(3, 16)
        Me.xgcPGVP.Name = "xgcPGVP"
        Me.xgcPGVP.Size = New System.Drawing.Size(586, 140)
        Me.xgcPGVP.TabIndex = 0
        Me.xgcPGVP.UIVirtualizationMode = Xceed.Grid.UIVirtualizationMode.None
        '
        'errErrorProvider
        '
        Me.errErrorProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.errErrorProvider.ContainerControl = Me
        Me.errErrorProvider.Icon = CType(resources.GetObject("errErrorProvider.Icon"), System.Drawing.Icon)
        '
        'RATA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpRATAElements)
        Me.Controls.Add(Me.tsNodeNavigation)
        Me.Name = "RATA"
        Me.Size = New System.Drawing.Size(691, 453)
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpRATAElements.ResumeLayout(False)
        Me.pnlRATAElements.ResumeLayout(False)
        Me.pnlTestOverview.ResumeLayout(False)
        Me.tlpTestOverview.ResumeLayout(False)
        Me.fraRATAData.ResumeLayout(False)
        Me.tlpRATAData.ResumeLayout(False)
        Me.pnlRATADataLeft.ResumeLayout(False)
        Me.pnlRATADataLeft.PerformLayout()
        Me.tlpRATADataRight.ResumeLayout(False)
        Me.tlpRATADataRight.PerformLayout()
        Me.fraTestSummary.ResumeLayout(False)
        Me.tlpTestSummaryMain.ResumeLayout(False)
        Me.pnlTestSummaryBottom.ResumeLayout(False)
        Me.pnlTestSummaryBottom.PerformLayout()
        Me.tplTestSummaryTop.ResumeLayout(False)
        Me.pnlTestSummaryLeft.ResumeLayout(False)
        Me.pnlTestSummaryLeft.PerformLayout()
        Me.pnlTestSummaryRight.ResumeLayout(False)
        Me.pnlTestSummaryRight.PerformLayout()
        Me.pnlTestQualificationData.ResumeLayout(False)
        Me.fraTestQualificationData.ResumeLayout(False)
        Me.fraTestQualificationData.PerformLayout()
        Me.pnlRATASummary.ResumeLayout(False)
        Me.fraRATASummaryData.ResumeLayout(False)
        Me.tlpRATASummary.ResumeLayout(False)
        Me.pnlRATASummaryRight.ResumeLayout(False)
        Me.pnlRATASummaryRight.PerformLayout()
        Me.pnlRATASummaryLeft.ResumeLayout(False)
        Me.pnlRATASummaryLeft.PerformLayout()
        Me.pnlRunData.ResumeLayout(False)
        Me.fraRunData.ResumeLayout(False)
        CType(Me.xceedRunGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPGVPAETB.ResumeLayout(False)
        Me.tlpPGVPAETB.ResumeLayout(False)
        Me.fraAETB.ResumeLayout(False)
        CType(Me.xgcAETB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraPGVP.ResumeLayout(False)
        CType(Me.xgcPGVP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.errErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
End Namespace
