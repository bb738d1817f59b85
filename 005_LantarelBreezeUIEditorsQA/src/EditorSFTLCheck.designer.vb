Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditorSFTLCheck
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditorSFTLCheck))
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.pnlSplitTop = New System.Windows.Forms.Panel
        Me.pnlSFTLTopData = New System.Windows.Forms.Panel
        Me.xgcSFTLChecks = New Xceed.Grid.GridControl
        Me.dataRowTemplate2 = New Xceed.Grid.DataRow
        Me.ColumnManagerRow2 = New Xceed.Grid.ColumnManagerRow
        Me.tsSummary = New System.Windows.Forms.ToolStrip
        Me.tslSFTLChecks = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbCreate = New System.Windows.Forms.ToolStripButton
        Me.tsbDelete = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbNext = New System.Windows.Forms.ToolStripButton
        Me.tsbPrevious = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tspbChecksProgress = New System.Windows.Forms.ToolStripProgressBar
        Me.tsbChecksCancel = New System.Windows.Forms.ToolStripButton
        Me.pnlSplitBottom = New System.Windows.Forms.Panel
        Me.pnlSFTLTestData = New System.Windows.Forms.Panel
        Me.xgcSFTLHourlyData = New Xceed.Grid.GridControl
        Me.dataRowTemplate3 = New Xceed.Grid.DataRow
        Me.ColumnManagerRow3 = New Xceed.Grid.ColumnManagerRow
        Me.pnlSFTLTestSummary = New System.Windows.Forms.Panel
        Me.tsChecks = New System.Windows.Forms.ToolStrip
        Me.tslTestSummary = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbEvaluate = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbData = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbReference = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.tspbSummaryProgress = New System.Windows.Forms.ToolStripProgressBar
        Me.tsbSummaryCancel = New System.Windows.Forms.ToolStripButton
        Me.SftlCheck = New Lantarel.Breeze.UI.Editors.QA.SFTLCheck
        Me.pnlSFTLReference = New System.Windows.Forms.Panel
        Me.SftlReference = New Lantarel.Breeze.UI.Editors.QA.SFTLReference
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlSplitTop.SuspendLayout()
        Me.pnlSFTLTopData.SuspendLayout()
        CType(Me.xgcSFTLChecks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsSummary.SuspendLayout()
        Me.pnlSplitBottom.SuspendLayout()
        Me.pnlSFTLTestData.SuspendLayout()
        CType(Me.xgcSFTLHourlyData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSFTLTestSummary.SuspendLayout()
        Me.tsChecks.SuspendLayout()
        Me.pnlSFTLReference.SuspendLayout()
        Me.SuspendLayout()
        '
        'ColumnManagerRow1
        '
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
        Me.SplitContainer1.Size = New System.Drawing.Size(624, 419)
        Me.SplitContainer1.SplitterDistance = 106
        Me.SplitContainer1.TabIndex = 0
        '
        'pnlSplitTop
        '
        Me.pnlSplitTop.Controls.Add(Me.pnlSFTLTopData)
        Me.pnlSplitTop.Controls.Add(Me.tsSummary)
        Me.pnlSplitTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlSplitTop.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSplitTop.Name = "pnlSplitTop"
        Me.pnlSplitTop.Size = New System.Drawing.Size(624, 106)
        Me.pnlSplitTop.TabIndex = 0
        '
        'pnlSFTLTopData
        '
        Me.pnlSFTLTopData.Controls.Add(Me.xgcSFTLChecks)
        Me.pnlSFTLTopData.Location = New System.Drawing.Point(37, 36)
        Me.pnlSFTLTopData.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSFTLTopData.Name = "pnlSFTLTopData"
        Me.pnlSFTLTopData.Size = New System.Drawing.Size(321, 94)
        Me.pnlSFTLTopData.TabIndex = 1
        '
        'xgcSFTLChecks
        '
        Me.xgcSFTLChecks.DataRowTemplate = Me.dataRowTemplate2
        Me.xgcSFTLChecks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xgcSFTLChecks.FixedHeaderRows.Add(Me.ColumnManagerRow2)
        Me.xgcSFTLChecks.Location = New System.Drawing.Point(0, 0)
        Me.xgcSFTLChecks.Name = "xgcSFTLChecks"
        Me.xgcSFTLChecks.Size = New System.Drawing.Size(321, 94)
        Me.xgcSFTLChecks.TabIndex = 0
        '
        'ColumnManagerRow2
        '
        '
        'tsSummary
        '
        Me.tsSummary.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsSummary.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslSFTLChecks, Me.ToolStripSeparator1, Me.tsbCreate, Me.tsbDelete, Me.ToolStripSeparator2, Me.tsbNext, Me.tsbPrevious, Me.ToolStripSeparator3, Me.tspbChecksProgress, Me.tsbChecksCancel})
        Me.tsSummary.Location = New System.Drawing.Point(0, 0)
        Me.tsSummary.Name = "tsSummary"
        Me.tsSummary.Size = New System.Drawing.Size(624, 25)
        Me.tsSummary.TabIndex = 0
        Me.tsSummary.Text = "ToolStrip2"
        '
        'tslSFTLChecks
        '
        Me.tslSFTLChecks.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslSFTLChecks.Name = "tslSFTLChecks"
        Me.tslSFTLChecks.Size = New System.Drawing.Size(182, 22)
        Me.tslSFTLChecks.Text = "Stack Flow-to-Load Checks"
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
        Me.tsbCreate.Size = New System.Drawing.Size(187, 22)
        Me.tsbCreate.Text = "Create Stack Flow-to-Load Check"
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
        Me.tsbNext.ToolTipText = "Next Stack Flow-to-Load Check"
        '
        'tsbPrevious
        '
        Me.tsbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrevious.Image = CType(resources.GetObject("tsbPrevious.Image"), System.Drawing.Image)
        Me.tsbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrevious.Name = "tsbPrevious"
        Me.tsbPrevious.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrevious.Text = "ToolStripButton2"
        Me.tsbPrevious.ToolTipText = "Previous Stack Flow-to-Load Check"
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
        Me.pnlSplitBottom.Controls.Add(Me.pnlSFTLReference)
        Me.pnlSplitBottom.Controls.Add(Me.pnlSFTLTestData)
        Me.pnlSplitBottom.Controls.Add(Me.pnlSFTLTestSummary)
        Me.pnlSplitBottom.Controls.Add(Me.tsChecks)
        Me.pnlSplitBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlSplitBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSplitBottom.Name = "pnlSplitBottom"
        Me.pnlSplitBottom.Size = New System.Drawing.Size(624, 309)
        Me.pnlSplitBottom.TabIndex = 0
        '
        'pnlSFTLTestData
        '
        Me.pnlSFTLTestData.Controls.Add(Me.xgcSFTLHourlyData)
        Me.pnlSFTLTestData.Location = New System.Drawing.Point(58, 200)
        Me.pnlSFTLTestData.Name = "pnlSFTLTestData"
        Me.pnlSFTLTestData.Size = New System.Drawing.Size(193, 104)
        Me.pnlSFTLTestData.TabIndex = 6
        '
        'xgcSFTLHourlyData
        '
        Me.xgcSFTLHourlyData.DataRowTemplate = Me.dataRowTemplate3
        Me.xgcSFTLHourlyData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xgcSFTLHourlyData.FixedHeaderRows.Add(Me.ColumnManagerRow3)
        Me.xgcSFTLHourlyData.Location = New System.Drawing.Point(0, 0)
        Me.xgcSFTLHourlyData.Name = "xgcSFTLHourlyData"
        Me.xgcSFTLHourlyData.Size = New System.Drawing.Size(193, 104)
        Me.xgcSFTLHourlyData.TabIndex = 5
        '
        'ColumnManagerRow3
        '
        '
        'pnlSFTLTestSummary
        '
        Me.pnlSFTLTestSummary.AutoScroll = True
        Me.pnlSFTLTestSummary.AutoScrollMinSize = New System.Drawing.Size(500, 430)
        Me.pnlSFTLTestSummary.Controls.Add(Me.SftlCheck)
        Me.pnlSFTLTestSummary.Location = New System.Drawing.Point(37, 53)
        Me.pnlSFTLTestSummary.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSFTLTestSummary.Name = "pnlSFTLTestSummary"
        Me.pnlSFTLTestSummary.Size = New System.Drawing.Size(214, 102)
        Me.pnlSFTLTestSummary.TabIndex = 5
        '
        'tsChecks
        '
        Me.tsChecks.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsChecks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslTestSummary, Me.ToolStripSeparator5, Me.tsbEvaluate, Me.ToolStripSeparator6, Me.tsbData, Me.ToolStripSeparator4, Me.tsbReference, Me.ToolStripSeparator7, Me.tspbSummaryProgress, Me.tsbSummaryCancel})
        Me.tsChecks.Location = New System.Drawing.Point(0, 0)
        Me.tsChecks.Name = "tsChecks"
        Me.tsChecks.Size = New System.Drawing.Size(624, 25)
        Me.tsChecks.TabIndex = 0
        Me.tsChecks.Text = "Create Summary"
        '
        'tslTestSummary
        '
        Me.tslTestSummary.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslTestSummary.Name = "tslTestSummary"
        Me.tslTestSummary.Padding = New System.Windows.Forms.Padding(0, 0, 47, 0)
        Me.tslTestSummary.Size = New System.Drawing.Size(182, 22)
        Me.tslTestSummary.Text = "Test Summary Data"
        Me.tslTestSummary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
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
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tsbReference
        '
        Me.tsbReference.CheckOnClick = True
        Me.tsbReference.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbReference.Image = CType(resources.GetObject("tsbReference.Image"), System.Drawing.Image)
        Me.tsbReference.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbReference.Name = "tsbReference"
        Me.tsbReference.Size = New System.Drawing.Size(61, 22)
        Me.tsbReference.Text = "Reference"
        Me.tsbReference.ToolTipText = "Reference"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'tspbSummaryProgress
        '
        Me.tspbSummaryProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbSummaryProgress.Name = "tspbSummaryProgress"
        Me.tspbSummaryProgress.Size = New System.Drawing.Size(100, 22)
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
        'SftlCheck
        '
        Me.SftlCheck.Location = New System.Drawing.Point(9, 3)
        Me.SftlCheck.MonitorPlan = Nothing
        Me.SftlCheck.Name = "SftlCheck"
        Me.SftlCheck.QATestSummaryData = Nothing
        Me.SftlCheck.ReadOnly = False
        Me.SftlCheck.Size = New System.Drawing.Size(478, 420)
        Me.SftlCheck.TabIndex = 1
        '
        'pnlSFTLReference
        '
        Me.pnlSFTLReference.AutoScroll = True
        Me.pnlSFTLReference.AutoScrollMinSize = New System.Drawing.Size(478, 313)
        Me.pnlSFTLReference.Controls.Add(Me.SftlReference)
        Me.pnlSFTLReference.Location = New System.Drawing.Point(297, 108)
        Me.pnlSFTLReference.Name = "pnlSFTLReference"
        Me.pnlSFTLReference.Size = New System.Drawing.Size(247, 119)
        Me.pnlSFTLReference.TabIndex = 8
        '
        'SftlReference
        '
        Me.SftlReference.Location = New System.Drawing.Point(0, 0)
        Me.SftlReference.MonitorPlan = Nothing
        Me.SftlReference.Name = "SftlReference"
        Me.SftlReference.QATestSummaryData = Nothing
        Me.SftlReference.ReadOnly = True
        Me.SftlReference.Size = New System.Drawing.Size(478, 313)
        Me.SftlReference.TabIndex = 0
        '
        'EditorSFTLCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "EditorSFTLCheck"
        Me.Size = New System.Drawing.Size(624, 419)
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlSplitTop.ResumeLayout(False)
        Me.pnlSplitTop.PerformLayout()
        Me.pnlSFTLTopData.ResumeLayout(False)
        CType(Me.xgcSFTLChecks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsSummary.ResumeLayout(False)
        Me.tsSummary.PerformLayout()
        Me.pnlSplitBottom.ResumeLayout(False)
        Me.pnlSplitBottom.PerformLayout()
        Me.pnlSFTLTestData.ResumeLayout(False)
        CType(Me.xgcSFTLHourlyData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSFTLTestSummary.ResumeLayout(False)
        Me.tsChecks.ResumeLayout(False)
        Me.tsChecks.PerformLayout()
        Me.pnlSFTLReference.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlSplitTop As System.Windows.Forms.Panel
    Friend WithEvents tsSummary As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pnlSplitBottom As System.Windows.Forms.Panel
    Friend WithEvents tsChecks As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pnlSFTLTopData As System.Windows.Forms.Panel
    Friend WithEvents xgcSFTLChecks As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate2 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow2 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents pnlSFTLTestSummary As System.Windows.Forms.Panel
    Friend WithEvents SftlCheck As Lantarel.Breeze.UI.Editors.QA.SFTLCheck
    Friend WithEvents pnlSFTLTestData As System.Windows.Forms.Panel
    Friend WithEvents xgcSFTLHourlyData As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate3 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow3 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents tslSFTLChecks As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsbCreate As System.Windows.Forms.ToolStripButton
    Friend WithEvents tslTestSummary As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsbEvaluate As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbData As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tspbChecksProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbChecksCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tspbSummaryProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbSummaryCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbReference As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pnlSFTLReference As System.Windows.Forms.Panel
    Friend WithEvents SftlReference As Lantarel.Breeze.UI.Editors.QA.SFTLReference
End Class
End Namespace
