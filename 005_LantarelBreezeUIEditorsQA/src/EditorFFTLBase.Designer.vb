Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditorFFTLBase
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditorFFTLBase))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlSplitTop = New System.Windows.Forms.Panel()
        Me.pnlFFTLTopData = New System.Windows.Forms.Panel()
        Me.xgcFFTLBases = New Xceed.Grid.GridControl()
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow()
        Me.tsBaselines = New System.Windows.Forms.ToolStrip()
        Me.tslBaselines = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCreate = New System.Windows.Forms.ToolStripButton()
        Me.tsbDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbNext = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrevious = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tspbBaselinesProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsbBaselinesCancel = New System.Windows.Forms.ToolStripButton()
        Me.pnlSplitBottom = New System.Windows.Forms.Panel()
        Me.pnlSplitBottomWToolStrip = New System.Windows.Forms.Panel()
        Me.pnlFFTLTestData = New System.Windows.Forms.Panel()
        Me.xgcFFTLHourlyData = New Xceed.Grid.GridControl()
        Me.dataRowTemplate2 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow2 = New Xceed.Grid.ColumnManagerRow()
        Me.pnlFFTLTestSummary = New System.Windows.Forms.Panel()
        Me.FftlBase = New Lantarel.Breeze.UI.Editors.QA.FFTLBase()
        Me.tsBaselineOptions = New System.Windows.Forms.ToolStrip()
        Me.tscmbFinishTime = New System.Windows.Forms.ToolStripComboBox()
        Me.tstbFinishTime = New System.Windows.Forms.ToolStripTextBox()
        Me.tsbRefreshFinish = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCofire = New System.Windows.Forms.ToolStripButton()
        Me.tsbRamping = New System.Windows.Forms.ToolStripButton()
        Me.tsbLowLoad = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.tscmbFTLGHR = New System.Windows.Forms.ToolStripComboBox()
        Me.tsBaselineData = New System.Windows.Forms.ToolStrip()
        Me.tslSummaries = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbEvaluate = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbData = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.tspbDataProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsbDataCancel = New System.Windows.Forms.ToolStripButton()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlSplitTop.SuspendLayout()
        Me.pnlFFTLTopData.SuspendLayout()
        CType(Me.xgcFFTLBases, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsBaselines.SuspendLayout()
        Me.pnlSplitBottom.SuspendLayout()
        Me.pnlSplitBottomWToolStrip.SuspendLayout()
        Me.pnlFFTLTestData.SuspendLayout()
        CType(Me.xgcFFTLHourlyData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFFTLTestSummary.SuspendLayout()
        Me.tsBaselineOptions.SuspendLayout()
        Me.tsBaselineData.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlSplitTop)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlSplitBottom)
        Me.SplitContainer1.Size = New System.Drawing.Size(604, 436)
        Me.SplitContainer1.SplitterDistance = 107
        Me.SplitContainer1.TabIndex = 0
        '
        'pnlSplitTop
        '
        Me.pnlSplitTop.Controls.Add(Me.pnlFFTLTopData)
        Me.pnlSplitTop.Controls.Add(Me.tsBaselines)
        Me.pnlSplitTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlSplitTop.Name = "pnlSplitTop"
        Me.pnlSplitTop.Size = New System.Drawing.Size(604, 107)
        Me.pnlSplitTop.TabIndex = 0
        '
        'pnlFFTLTopData
        '
        Me.pnlFFTLTopData.Controls.Add(Me.xgcFFTLBases)
        Me.pnlFFTLTopData.Location = New System.Drawing.Point(45, 28)
        Me.pnlFFTLTopData.Name = "pnlFFTLTopData"
        Me.pnlFFTLTopData.Size = New System.Drawing.Size(274, 77)
        Me.pnlFFTLTopData.TabIndex = 0
        '
        'xgcFFTLBases
        '
        Me.xgcFFTLBases.DataRowTemplate = Me.dataRowTemplate1
        Me.xgcFFTLBases.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xgcFFTLBases.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.xgcFFTLBases.Location = New System.Drawing.Point(0, 0)
        Me.xgcFFTLBases.Name = "xgcFFTLBases"
        Me.xgcFFTLBases.Size = New System.Drawing.Size(274, 77)
        Me.xgcFFTLBases.TabIndex = 0
        '
        'tsBaselines
        '
        Me.tsBaselines.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsBaselines.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslBaselines, Me.ToolStripSeparator1, Me.tsbCreate, Me.tsbDelete, Me.ToolStripSeparator4, Me.tsbNext, Me.tsbPrevious, Me.ToolStripSeparator5, Me.tspbBaselinesProgress, Me.tsbBaselinesCancel})
        Me.tsBaselines.Location = New System.Drawing.Point(0, 0)
        Me.tsBaselines.Name = "tsBaselines"
        Me.tsBaselines.Size = New System.Drawing.Size(604, 25)
        Me.tsBaselines.TabIndex = 1
        Me.tsBaselines.Text = "ToolStrip1"
        '
        'tslBaselines
        '
        Me.tslBaselines.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslBaselines.Name = "tslBaselines"
        Me.tslBaselines.Size = New System.Drawing.Size(186, 22)
        Me.tslBaselines.Text = "Fuel Flow-to-Load Baselines"
        Me.tslBaselines.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbCreate
        '
        Me.tsbCreate.Image = CType(resources.GetObject("tsbCreate.Image"), System.Drawing.Image)
        Me.tsbCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCreate.Name = "tsbCreate"
        Me.tsbCreate.Size = New System.Drawing.Size(150, 22)
        Me.tsbCreate.Text = "Create Fuel Flow Baseline"
        '
        'tsbDelete
        '
        Me.tsbDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDelete.Image = CType(resources.GetObject("tsbDelete.Image"), System.Drawing.Image)
        Me.tsbDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDelete.Name = "tsbDelete"
        Me.tsbDelete.Size = New System.Drawing.Size(23, 22)
        Me.tsbDelete.Text = "ToolStripButton4"
        Me.tsbDelete.ToolTipText = "Delete Test"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tsbNext
        '
        Me.tsbNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNext.Image = CType(resources.GetObject("tsbNext.Image"), System.Drawing.Image)
        Me.tsbNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNext.Name = "tsbNext"
        Me.tsbNext.Size = New System.Drawing.Size(23, 22)
        Me.tsbNext.ToolTipText = "Next Baseline Test"
        '
        'tsbPrevious
        '
        Me.tsbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrevious.Image = CType(resources.GetObject("tsbPrevious.Image"), System.Drawing.Image)
        Me.tsbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrevious.Name = "tsbPrevious"
        Me.tsbPrevious.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrevious.ToolTipText = "Previous Baseline Test"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tspbBaselinesProgress
        '
        Me.tspbBaselinesProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbBaselinesProgress.Name = "tspbBaselinesProgress"
        Me.tspbBaselinesProgress.Size = New System.Drawing.Size(100, 22)
        '
        'tsbBaselinesCancel
        '
        Me.tsbBaselinesCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbBaselinesCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbBaselinesCancel.Image = CType(resources.GetObject("tsbBaselinesCancel.Image"), System.Drawing.Image)
        Me.tsbBaselinesCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbBaselinesCancel.Name = "tsbBaselinesCancel"
        Me.tsbBaselinesCancel.Size = New System.Drawing.Size(43, 22)
        Me.tsbBaselinesCancel.Text = "Cancel"
        '
        'pnlSplitBottom
        '
        Me.pnlSplitBottom.Controls.Add(Me.pnlSplitBottomWToolStrip)
        Me.pnlSplitBottom.Controls.Add(Me.tsBaselineOptions)
        Me.pnlSplitBottom.Controls.Add(Me.tsBaselineData)
        Me.pnlSplitBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlSplitBottom.Name = "pnlSplitBottom"
        Me.pnlSplitBottom.Size = New System.Drawing.Size(604, 325)
        Me.pnlSplitBottom.TabIndex = 0
        '
        'pnlSplitBottomWToolStrip
        '
        Me.pnlSplitBottomWToolStrip.Controls.Add(Me.pnlFFTLTestData)
        Me.pnlSplitBottomWToolStrip.Controls.Add(Me.pnlFFTLTestSummary)
        Me.pnlSplitBottomWToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitBottomWToolStrip.Location = New System.Drawing.Point(0, 50)
        Me.pnlSplitBottomWToolStrip.Name = "pnlSplitBottomWToolStrip"
        Me.pnlSplitBottomWToolStrip.Size = New System.Drawing.Size(604, 275)
        Me.pnlSplitBottomWToolStrip.TabIndex = 4
        '
        'pnlFFTLTestData
        '
        Me.pnlFFTLTestData.Controls.Add(Me.xgcFFTLHourlyData)
        Me.pnlFFTLTestData.Location = New System.Drawing.Point(3, 32)
        Me.pnlFFTLTestData.Name = "pnlFFTLTestData"
        Me.pnlFFTLTestData.Size = New System.Drawing.Size(197, 94)
        Me.pnlFFTLTestData.TabIndex = 3
        '
        'xgcFFTLHourlyData
        '
        Me.xgcFFTLHourlyData.DataRowTemplate = Me.dataRowTemplate2
        Me.xgcFFTLHourlyData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xgcFFTLHourlyData.FixedHeaderRows.Add(Me.ColumnManagerRow2)
        Me.xgcFFTLHourlyData.Location = New System.Drawing.Point(0, 0)
        Me.xgcFFTLHourlyData.Name = "xgcFFTLHourlyData"
        Me.xgcFFTLHourlyData.Size = New System.Drawing.Size(197, 94)
        Me.xgcFFTLHourlyData.TabIndex = 0
        '
        'pnlFFTLTestSummary
        '
        Me.pnlFFTLTestSummary.AutoScroll = True
        Me.pnlFFTLTestSummary.AutoScrollMinSize = New System.Drawing.Size(458, 383)
        Me.pnlFFTLTestSummary.Controls.Add(Me.FftlBase)
        Me.pnlFFTLTestSummary.Location = New System.Drawing.Point(88, 17)
        Me.pnlFFTLTestSummary.Name = "pnlFFTLTestSummary"
        Me.pnlFFTLTestSummary.Size = New System.Drawing.Size(335, 215)
        Me.pnlFFTLTestSummary.TabIndex = 2
        '
        'FftlBase
        '
        Me.FftlBase.Location = New System.Drawing.Point(3, 3)
        Me.FftlBase.MonitorPlan = Nothing
        Me.FftlBase.Name = "FftlBase"
        Me.FftlBase.QATestSummaryData = Nothing
        Me.FftlBase.ReadOnly = False
        Me.FftlBase.Size = New System.Drawing.Size(446, 378)
        Me.FftlBase.TabIndex = 0
        '
        'tsBaselineOptions
        '
        Me.tsBaselineOptions.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsBaselineOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tscmbFinishTime, Me.tstbFinishTime, Me.tsbRefreshFinish, Me.ToolStripSeparator3, Me.tsbCofire, Me.tsbRamping, Me.tsbLowLoad, Me.ToolStripSeparator8, Me.tscmbFTLGHR})
        Me.tsBaselineOptions.Location = New System.Drawing.Point(0, 25)
        Me.tsBaselineOptions.Name = "tsBaselineOptions"
        Me.tsBaselineOptions.Size = New System.Drawing.Size(604, 25)
        Me.tsBaselineOptions.TabIndex = 3
        Me.tsBaselineOptions.Text = "ToolStrip1"
        '
        'tscmbFinishTime
        '
        Me.tscmbFinishTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscmbFinishTime.Margin = New System.Windows.Forms.Padding(20, 0, 1, 0)
        Me.tscmbFinishTime.Name = "tscmbFinishTime"
        Me.tscmbFinishTime.Size = New System.Drawing.Size(121, 25)
        '
        'tstbFinishTime
        '
        Me.tstbFinishTime.Margin = New System.Windows.Forms.Padding(3, 0, 1, 0)
        Me.tstbFinishTime.Name = "tstbFinishTime"
        Me.tstbFinishTime.Size = New System.Drawing.Size(100, 25)
        '
        'tsbRefreshFinish
        '
        Me.tsbRefreshFinish.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRefreshFinish.Image = CType(resources.GetObject("tsbRefreshFinish.Image"), System.Drawing.Image)
        Me.tsbRefreshFinish.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRefreshFinish.Name = "tsbRefreshFinish"
        Me.tsbRefreshFinish.Size = New System.Drawing.Size(23, 22)
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tsbCofire
        '
        Me.tsbCofire.CheckOnClick = True
        Me.tsbCofire.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbCofire.Image = CType(resources.GetObject("tsbCofire.Image"), System.Drawing.Image)
        Me.tsbCofire.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCofire.Name = "tsbCofire"
        Me.tsbCofire.Size = New System.Drawing.Size(40, 22)
        Me.tsbCofire.Text = "Cofire"
        '
        'tsbRamping
        '
        Me.tsbRamping.CheckOnClick = True
        Me.tsbRamping.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbRamping.Image = CType(resources.GetObject("tsbRamping.Image"), System.Drawing.Image)
        Me.tsbRamping.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRamping.Name = "tsbRamping"
        Me.tsbRamping.Size = New System.Drawing.Size(52, 22)
        Me.tsbRamping.Text = "Ramping"
        '
        'tsbLowLoad
        '
        Me.tsbLowLoad.CheckOnClick = True
        Me.tsbLowLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbLowLoad.Image = CType(resources.GetObject("tsbLowLoad.Image"), System.Drawing.Image)
        Me.tsbLowLoad.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLowLoad.Name = "tsbLowLoad"
        Me.tsbLowLoad.Size = New System.Drawing.Size(56, 22)
        Me.tsbLowLoad.Text = "Low Load"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'tscmbFTLGHR
        '
        Me.tscmbFTLGHR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscmbFTLGHR.Name = "tscmbFTLGHR"
        Me.tscmbFTLGHR.Size = New System.Drawing.Size(121, 25)
        '
        'tsBaselineData
        '
        Me.tsBaselineData.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsBaselineData.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslSummaries, Me.ToolStripSeparator2, Me.tsbEvaluate, Me.ToolStripSeparator6, Me.tsbData, Me.ToolStripSeparator7, Me.tspbDataProgress, Me.tsbDataCancel})
        Me.tsBaselineData.Location = New System.Drawing.Point(0, 0)
        Me.tsBaselineData.Name = "tsBaselineData"
        Me.tsBaselineData.Size = New System.Drawing.Size(604, 25)
        Me.tsBaselineData.TabIndex = 2
        Me.tsBaselineData.Text = "ToolStrip1"
        '
        'tslSummaries
        '
        Me.tslSummaries.AutoSize = False
        Me.tslSummaries.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslSummaries.Name = "tslSummaries"
        Me.tslSummaries.Size = New System.Drawing.Size(186, 22)
        Me.tslSummaries.Text = "Test Summary Data"
        Me.tslSummaries.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tsbEvaluate
        '
        Me.tsbEvaluate.CheckOnClick = True
        Me.tsbEvaluate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbEvaluate.Image = CType(resources.GetObject("tsbEvaluate.Image"), System.Drawing.Image)
        Me.tsbEvaluate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEvaluate.Name = "tsbEvaluate"
        Me.tsbEvaluate.Size = New System.Drawing.Size(53, 22)
        Me.tsbEvaluate.Text = "Evaluate"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'tsbData
        '
        Me.tsbData.CheckOnClick = True
        Me.tsbData.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbData.Image = CType(resources.GetObject("tsbData.Image"), System.Drawing.Image)
        Me.tsbData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbData.Name = "tsbData"
        Me.tsbData.Size = New System.Drawing.Size(34, 22)
        Me.tsbData.Text = "Data"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'tspbDataProgress
        '
        Me.tspbDataProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbDataProgress.Name = "tspbDataProgress"
        Me.tspbDataProgress.Size = New System.Drawing.Size(100, 22)
        '
        'tsbDataCancel
        '
        Me.tsbDataCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbDataCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbDataCancel.Image = CType(resources.GetObject("tsbDataCancel.Image"), System.Drawing.Image)
        Me.tsbDataCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDataCancel.Name = "tsbDataCancel"
        Me.tsbDataCancel.Size = New System.Drawing.Size(43, 22)
        Me.tsbDataCancel.Text = "Cancel"
        '
        'EditorFFTLBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "EditorFFTLBase"
        Me.Size = New System.Drawing.Size(604, 436)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlSplitTop.ResumeLayout(False)
        Me.pnlSplitTop.PerformLayout()
        Me.pnlFFTLTopData.ResumeLayout(False)
        CType(Me.xgcFFTLBases, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsBaselines.ResumeLayout(False)
        Me.tsBaselines.PerformLayout()
        Me.pnlSplitBottom.ResumeLayout(False)
        Me.pnlSplitBottom.PerformLayout()
        Me.pnlSplitBottomWToolStrip.ResumeLayout(False)
        Me.pnlFFTLTestData.ResumeLayout(False)
        CType(Me.xgcFFTLHourlyData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFFTLTestSummary.ResumeLayout(False)
        Me.tsBaselineOptions.ResumeLayout(False)
        Me.tsBaselineOptions.PerformLayout()
        Me.tsBaselineData.ResumeLayout(False)
        Me.tsBaselineData.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlSplitTop As System.Windows.Forms.Panel
    Friend WithEvents pnlSplitBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlFFTLTopData As System.Windows.Forms.Panel
    Friend WithEvents xgcFFTLBases As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents tsBaselines As System.Windows.Forms.ToolStrip
    Friend WithEvents tsBaselineData As System.Windows.Forms.ToolStrip
    Friend WithEvents tsBaselineOptions As System.Windows.Forms.ToolStrip
    Friend WithEvents tslBaselines As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tslSummaries As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbCreate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents tspbBaselinesProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbBaselinesCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbEvaluate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbData As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tspbDataProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbDataCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbCofire As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbRamping As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbLowLoad As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tstbFinishTime As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tscmbFinishTime As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tsbRefreshFinish As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pnlSplitBottomWToolStrip As System.Windows.Forms.Panel
    Friend WithEvents pnlFFTLTestData As System.Windows.Forms.Panel
    Friend WithEvents xgcFFTLHourlyData As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate2 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow2 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents pnlFFTLTestSummary As System.Windows.Forms.Panel
    Friend WithEvents FftlBase As Lantarel.Breeze.UI.Editors.QA.FFTLBase
    Friend WithEvents tscmbFTLGHR As System.Windows.Forms.ToolStripComboBox
End Class
End Namespace
