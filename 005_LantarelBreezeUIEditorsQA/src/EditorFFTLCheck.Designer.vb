Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditorFFTLCheck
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditorFFTLCheck))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlSplitTop = New System.Windows.Forms.Panel()
        Me.pnlFFTLTopData = New System.Windows.Forms.Panel()
        Me.xgcFFTLChecks = New Xceed.Grid.GridControl()
        Me.dataRowTemplate2 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow2 = New Xceed.Grid.ColumnManagerRow()
        Me.tsSummary = New System.Windows.Forms.ToolStrip()
        Me.tslFFTLChecks = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCreate = New System.Windows.Forms.ToolStripButton()
        Me.tsbDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbNext = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrevious = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tspbChecksProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsbChecksCancel = New System.Windows.Forms.ToolStripButton()
        Me.pnlSplitBottom = New System.Windows.Forms.Panel()
        Me.pnlFFTLBaseline = New System.Windows.Forms.Panel()
        Me.pnlFFTLTestData = New System.Windows.Forms.Panel()
        Me.xgcFFTLHourlyData = New Xceed.Grid.GridControl()
        Me.dataRowTemplate3 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow3 = New Xceed.Grid.ColumnManagerRow()
        Me.pnlFFTLTestSummary = New System.Windows.Forms.Panel()
        Me.tsChecks = New System.Windows.Forms.ToolStrip()
        Me.tslTestSummary = New System.Windows.Forms.ToolStripLabel()
        Me.tssChecksLabel = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCofire = New System.Windows.Forms.ToolStripButton()
        Me.tsbRamping = New System.Windows.Forms.ToolStripButton()
        Me.tsbLowLoad = New System.Windows.Forms.ToolStripButton()
        Me.tssChecksExclusions = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbEvaluate = New System.Windows.Forms.ToolStripButton()
        Me.tssChecksEvaluate = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbData = New System.Windows.Forms.ToolStripButton()
        Me.tssChecksData = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbBaseline = New System.Windows.Forms.ToolStripButton()
        Me.tssChecksBaseline = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbSummaryCancel = New System.Windows.Forms.ToolStripButton()
        Me.tspbSummaryProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.FftlBase = New FFTLBase()
        Me.FftlCheck = New FFTLCheck()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlSplitTop.SuspendLayout()
        Me.pnlFFTLTopData.SuspendLayout()
        CType(Me.xgcFFTLChecks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsSummary.SuspendLayout()
        Me.pnlSplitBottom.SuspendLayout()
        Me.pnlFFTLBaseline.SuspendLayout()
        Me.pnlFFTLTestData.SuspendLayout()
        CType(Me.xgcFFTLHourlyData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFFTLTestSummary.SuspendLayout()
        Me.tsChecks.SuspendLayout()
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
        Me.SplitContainer1.Panel1.AutoScroll = True
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlSplitTop)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlSplitBottom)
        Me.SplitContainer1.Size = New System.Drawing.Size(607, 392)
        Me.SplitContainer1.SplitterDistance = 94
        Me.SplitContainer1.TabIndex = 1
        '
        'pnlSplitTop
        '
        Me.pnlSplitTop.Controls.Add(Me.pnlFFTLTopData)
        Me.pnlSplitTop.Controls.Add(Me.tsSummary)
        Me.pnlSplitTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlSplitTop.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSplitTop.Name = "pnlSplitTop"
        Me.pnlSplitTop.Size = New System.Drawing.Size(607, 94)
        Me.pnlSplitTop.TabIndex = 0
        '
        'pnlFFTLTopData
        '
        Me.pnlFFTLTopData.Controls.Add(Me.xgcFFTLChecks)
        Me.pnlFFTLTopData.Location = New System.Drawing.Point(37, 36)
        Me.pnlFFTLTopData.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlFFTLTopData.Name = "pnlFFTLTopData"
        Me.pnlFFTLTopData.Size = New System.Drawing.Size(321, 94)
        Me.pnlFFTLTopData.TabIndex = 1
        '
        'xgcFFTLChecks
        '
        Me.xgcFFTLChecks.DataRowTemplate = Me.dataRowTemplate2
        Me.xgcFFTLChecks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xgcFFTLChecks.FixedHeaderRows.Add(Me.ColumnManagerRow2)
        Me.xgcFFTLChecks.Location = New System.Drawing.Point(0, 0)
        Me.xgcFFTLChecks.Name = "xgcFFTLChecks"
        Me.xgcFFTLChecks.Size = New System.Drawing.Size(321, 94)
        Me.xgcFFTLChecks.TabIndex = 0
        '
        'tsSummary
        '
        Me.tsSummary.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsSummary.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslFFTLChecks, Me.ToolStripSeparator1, Me.tsbCreate, Me.tsbDelete, Me.ToolStripSeparator2, Me.tsbNext, Me.tsbPrevious, Me.ToolStripSeparator3, Me.tspbChecksProgress, Me.tsbChecksCancel})
        Me.tsSummary.Location = New System.Drawing.Point(0, 0)
        Me.tsSummary.Name = "tsSummary"
        Me.tsSummary.Size = New System.Drawing.Size(607, 25)
        Me.tsSummary.TabIndex = 0
        Me.tsSummary.Text = "ToolStrip2"
        '
        'tslFFTLChecks
        '
        Me.tslFFTLChecks.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslFFTLChecks.Name = "tslFFTLChecks"
        Me.tslFFTLChecks.Size = New System.Drawing.Size(171, 22)
        Me.tslFFTLChecks.Text = "Fuel Flow-to-Load Checks"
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
        Me.tsbCreate.Size = New System.Drawing.Size(173, 22)
        Me.tsbCreate.Text = "Create Fuel Flow-to-Load Test"
        '
        'tsbDelete
        '
        Me.tsbDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDelete.Image = CType(resources.GetObject("tsbDelete.Image"), System.Drawing.Image)
        Me.tsbDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDelete.Name = "tsbDelete"
        Me.tsbDelete.Size = New System.Drawing.Size(23, 22)
        Me.tsbDelete.ToolTipText = "Delete Test"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tsbNext
        '
        Me.tsbNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNext.Image = CType(resources.GetObject("tsbNext.Image"), System.Drawing.Image)
        Me.tsbNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNext.Name = "tsbNext"
        Me.tsbNext.Size = New System.Drawing.Size(23, 22)
        Me.tsbNext.Text = "ToolStripButton1"
        Me.tsbNext.ToolTipText = "Next Fuel Flow-to-Load Check"
        '
        'tsbPrevious
        '
        Me.tsbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrevious.Image = CType(resources.GetObject("tsbPrevious.Image"), System.Drawing.Image)
        Me.tsbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrevious.Name = "tsbPrevious"
        Me.tsbPrevious.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrevious.Text = "ToolStripButton2"
        Me.tsbPrevious.ToolTipText = "Previous Fuel Flow-to-Load Check"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tspbChecksProgress
        '
        Me.tspbChecksProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbChecksProgress.Name = "tspbChecksProgress"
        Me.tspbChecksProgress.Size = New System.Drawing.Size(100, 22)
        '
        'tsbChecksCancel
        '
        Me.tsbChecksCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbChecksCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbChecksCancel.Image = CType(resources.GetObject("tsbChecksCancel.Image"), System.Drawing.Image)
        Me.tsbChecksCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbChecksCancel.Name = "tsbChecksCancel"
        Me.tsbChecksCancel.Size = New System.Drawing.Size(43, 22)
        Me.tsbChecksCancel.Text = "Cancel"
        '
        'pnlSplitBottom
        '
        Me.pnlSplitBottom.Controls.Add(Me.pnlFFTLBaseline)
        Me.pnlSplitBottom.Controls.Add(Me.pnlFFTLTestData)
        Me.pnlSplitBottom.Controls.Add(Me.pnlFFTLTestSummary)
        Me.pnlSplitBottom.Controls.Add(Me.tsChecks)
        Me.pnlSplitBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlSplitBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSplitBottom.Name = "pnlSplitBottom"
        Me.pnlSplitBottom.Size = New System.Drawing.Size(607, 294)
        Me.pnlSplitBottom.TabIndex = 0
        '
        'pnlFFTLBaseline
        '
        Me.pnlFFTLBaseline.AutoScroll = True
        Me.pnlFFTLBaseline.AutoScrollMinSize = New System.Drawing.Size(458, 303)
        Me.pnlFFTLBaseline.Controls.Add(Me.FftlBase)
        Me.pnlFFTLBaseline.Location = New System.Drawing.Point(339, 37)
        Me.pnlFFTLBaseline.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlFFTLBaseline.Name = "pnlFFTLBaseline"
        Me.pnlFFTLBaseline.Size = New System.Drawing.Size(234, 159)
        Me.pnlFFTLBaseline.TabIndex = 7
        '
        'pnlFFTLTestData
        '
        Me.pnlFFTLTestData.Controls.Add(Me.xgcFFTLHourlyData)
        Me.pnlFFTLTestData.Location = New System.Drawing.Point(50, 190)
        Me.pnlFFTLTestData.Name = "pnlFFTLTestData"
        Me.pnlFFTLTestData.Size = New System.Drawing.Size(193, 104)
        Me.pnlFFTLTestData.TabIndex = 6
        '
        'xgcFFTLHourlyData
        '
        Me.xgcFFTLHourlyData.DataRowTemplate = Me.dataRowTemplate3
        Me.xgcFFTLHourlyData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xgcFFTLHourlyData.FixedHeaderRows.Add(Me.ColumnManagerRow3)
        Me.xgcFFTLHourlyData.Location = New System.Drawing.Point(0, 0)
        Me.xgcFFTLHourlyData.Name = "xgcFFTLHourlyData"
        Me.xgcFFTLHourlyData.Size = New System.Drawing.Size(193, 104)
        Me.xgcFFTLHourlyData.TabIndex = 5
        '
        'pnlFFTLTestSummary
        '
        Me.pnlFFTLTestSummary.AutoScroll = True
        Me.pnlFFTLTestSummary.AutoScrollMinSize = New System.Drawing.Size(458, 303)
        Me.pnlFFTLTestSummary.Controls.Add(Me.FftlCheck)
        Me.pnlFFTLTestSummary.Location = New System.Drawing.Point(17, 34)
        Me.pnlFFTLTestSummary.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlFFTLTestSummary.Name = "pnlFFTLTestSummary"
        Me.pnlFFTLTestSummary.Size = New System.Drawing.Size(302, 162)
        Me.pnlFFTLTestSummary.TabIndex = 5
        '
        'tsChecks
        '
        Me.tsChecks.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsChecks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslTestSummary, Me.tssChecksLabel, Me.tsbCofire, Me.tsbRamping, Me.tsbLowLoad, Me.tssChecksExclusions, Me.tsbEvaluate, Me.tssChecksEvaluate, Me.tsbData, Me.tssChecksData, Me.tsbBaseline, Me.tssChecksBaseline, Me.tsbSummaryCancel, Me.tspbSummaryProgress})
        Me.tsChecks.Location = New System.Drawing.Point(0, 0)
        Me.tsChecks.Name = "tsChecks"
        Me.tsChecks.Size = New System.Drawing.Size(607, 25)
        Me.tsChecks.TabIndex = 0
        Me.tsChecks.Text = "Create Summary"
        '
        'tslTestSummary
        '
        Me.tslTestSummary.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslTestSummary.Name = "tslTestSummary"
        Me.tslTestSummary.Padding = New System.Windows.Forms.Padding(0, 0, 37, 0)
        Me.tslTestSummary.Size = New System.Drawing.Size(172, 22)
        Me.tslTestSummary.Text = "Test Summary Data"
        Me.tslTestSummary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tssChecksLabel
        '
        Me.tssChecksLabel.Name = "tssChecksLabel"
        Me.tssChecksLabel.Size = New System.Drawing.Size(6, 25)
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
        'tssChecksExclusions
        '
        Me.tssChecksExclusions.Name = "tssChecksExclusions"
        Me.tssChecksExclusions.Size = New System.Drawing.Size(6, 25)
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
        'tssChecksEvaluate
        '
        Me.tssChecksEvaluate.Name = "tssChecksEvaluate"
        Me.tssChecksEvaluate.Size = New System.Drawing.Size(6, 25)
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
        'tssChecksData
        '
        Me.tssChecksData.Name = "tssChecksData"
        Me.tssChecksData.Size = New System.Drawing.Size(6, 25)
        '
        'tsbBaseline
        '
        Me.tsbBaseline.CheckOnClick = True
        Me.tsbBaseline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbBaseline.Image = CType(resources.GetObject("tsbBaseline.Image"), System.Drawing.Image)
        Me.tsbBaseline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbBaseline.Name = "tsbBaseline"
        Me.tsbBaseline.Size = New System.Drawing.Size(50, 22)
        Me.tsbBaseline.Text = "Baseline"
        Me.tsbBaseline.ToolTipText = "Baseline"
        '
        'tssChecksBaseline
        '
        Me.tssChecksBaseline.Name = "tssChecksBaseline"
        Me.tssChecksBaseline.Size = New System.Drawing.Size(6, 25)
        '
        'tsbSummaryCancel
        '
        Me.tsbSummaryCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbSummaryCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSummaryCancel.Image = CType(resources.GetObject("tsbSummaryCancel.Image"), System.Drawing.Image)
        Me.tsbSummaryCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSummaryCancel.Name = "tsbSummaryCancel"
        Me.tsbSummaryCancel.Size = New System.Drawing.Size(43, 22)
        Me.tsbSummaryCancel.Text = "Cancel"
        '
        'tspbSummaryProgress
        '
        Me.tspbSummaryProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbSummaryProgress.Name = "tspbSummaryProgress"
        Me.tspbSummaryProgress.Size = New System.Drawing.Size(100, 22)
        '
        'FftlBase
        '
        Me.FftlBase.Location = New System.Drawing.Point(3, 3)
        Me.FftlBase.MonitorPlan = Nothing
        Me.FftlBase.Name = "FftlBase"
        Me.FftlBase.QATestSummaryData = Nothing
        Me.FftlBase.ReadOnly = True
        Me.FftlBase.Size = New System.Drawing.Size(446, 393)
        Me.FftlBase.TabIndex = 0
        '
        'FftlCheck
        '
        Me.FftlCheck.Location = New System.Drawing.Point(3, 3)
        Me.FftlCheck.MonitorPlan = Nothing
        Me.FftlCheck.Name = "FftlCheck"
        Me.FftlCheck.QATestSummaryData = Nothing
        Me.FftlCheck.ReadOnly = False
        Me.FftlCheck.Size = New System.Drawing.Size(446, 329)
        Me.FftlCheck.TabIndex = 0
        '
        'EditorFFTLCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "EditorFFTLCheck"
        Me.Size = New System.Drawing.Size(607, 392)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlSplitTop.ResumeLayout(False)
        Me.pnlSplitTop.PerformLayout()
        Me.pnlFFTLTopData.ResumeLayout(False)
        CType(Me.xgcFFTLChecks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsSummary.ResumeLayout(False)
        Me.tsSummary.PerformLayout()
        Me.pnlSplitBottom.ResumeLayout(False)
        Me.pnlSplitBottom.PerformLayout()
        Me.pnlFFTLBaseline.ResumeLayout(False)
        Me.pnlFFTLTestData.ResumeLayout(False)
        CType(Me.xgcFFTLHourlyData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFFTLTestSummary.ResumeLayout(False)
        Me.tsChecks.ResumeLayout(False)
        Me.tsChecks.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlSplitTop As System.Windows.Forms.Panel
    Friend WithEvents pnlFFTLTopData As System.Windows.Forms.Panel
    Friend WithEvents xgcFFTLChecks As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate2 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow2 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents tsSummary As System.Windows.Forms.ToolStrip
    Friend WithEvents tslFFTLChecks As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbCreate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tspbChecksProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbChecksCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlSplitBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlFFTLTestData As System.Windows.Forms.Panel
    Friend WithEvents xgcFFTLHourlyData As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate3 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow3 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents pnlFFTLTestSummary As System.Windows.Forms.Panel
    Friend WithEvents tsChecks As System.Windows.Forms.ToolStrip
    Friend WithEvents tslTestSummary As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tssChecksExclusions As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbEvaluate As System.Windows.Forms.ToolStripButton
    Friend WithEvents tssChecksData As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbData As System.Windows.Forms.ToolStripButton
    Friend WithEvents tssChecksLabel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tspbSummaryProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbSummaryCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents FftlCheck As FFTLCheck
    Friend WithEvents tsbCofire As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbRamping As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbLowLoad As System.Windows.Forms.ToolStripButton
    Friend WithEvents tssChecksEvaluate As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlFFTLBaseline As System.Windows.Forms.Panel
    Friend WithEvents FftlBase As FFTLBase
    Friend WithEvents tsbBaseline As System.Windows.Forms.ToolStripButton
    Friend WithEvents tssChecksBaseline As System.Windows.Forms.ToolStripSeparator

End Class
End Namespace
