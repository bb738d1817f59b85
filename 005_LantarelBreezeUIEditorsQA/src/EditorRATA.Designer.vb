Namespace Lantarel.Breeze.UI.Editors.QA
Partial Class EditorRATA
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditorRATA))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlSplitTop = New System.Windows.Forms.Panel()
        Me.pnlTopData = New System.Windows.Forms.Panel()
        Me.xgcRATAs = New Xceed.Grid.GridControl()
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow()
        Me.tsRATAs = New System.Windows.Forms.ToolStrip()
        Me.tslRATAs = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCreate = New System.Windows.Forms.ToolStripButton()
        Me.tsbLoad = New System.Windows.Forms.ToolStripButton()
        Me.tsbDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbNext = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrevious = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbSave = New System.Windows.Forms.ToolStripButton()
        Me.tspbRATAsProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsbRATAsCancel = New System.Windows.Forms.ToolStripButton()
        Me.pnlSplitBottom = New System.Windows.Forms.Panel()
        Me.pnlBottomData = New System.Windows.Forms.Panel()
        Me.tsRATAData = New System.Windows.Forms.ToolStrip()
        Me.tslSummaries = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbEvaluate = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbAddNode = New System.Windows.Forms.ToolStripButton()
        Me.tsbDeleteNode = New System.Windows.Forms.ToolStripButton()
        Me.tsbCalcNode = New System.Windows.Forms.ToolStripButton()
        Me.tsbAddNode2 = New System.Windows.Forms.ToolStripButton()
        Me.tsbDeleteNode2 = New System.Windows.Forms.ToolStripButton()
        Me.tssepNode = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbAddTestQual = New System.Windows.Forms.ToolStripButton()
        Me.tsbDeleteTestQual = New System.Windows.Forms.ToolStripButton()
        Me.tsbCalcLoadPercentages = New System.Windows.Forms.ToolStripButton()
        Me.tssepTestQual = New System.Windows.Forms.ToolStripSeparator()
        Me.tspbDataProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsbDataCancel = New System.Windows.Forms.ToolStripButton()
        Me.Rata1 = New Lantarel.Breeze.UI.Editors.QA.RATA()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlSplitTop.SuspendLayout()
        Me.pnlTopData.SuspendLayout()
        CType(Me.xgcRATAs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsRATAs.SuspendLayout()
        Me.pnlSplitBottom.SuspendLayout()
        Me.pnlBottomData.SuspendLayout()
        Me.tsRATAData.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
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
        Me.SplitContainer1.Size = New System.Drawing.Size(1089, 565)
        Me.SplitContainer1.SplitterDistance = 139
        Me.SplitContainer1.SplitterWidth = 5
        Me.SplitContainer1.TabIndex = 0
        '
        'pnlSplitTop
        '
        Me.pnlSplitTop.Controls.Add(Me.pnlTopData)
        Me.pnlSplitTop.Controls.Add(Me.tsRATAs)
        Me.pnlSplitTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlSplitTop.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlSplitTop.Name = "pnlSplitTop"
        Me.pnlSplitTop.Size = New System.Drawing.Size(1089, 139)
        Me.pnlSplitTop.TabIndex = 1
        '
        'pnlTopData
        '
        Me.pnlTopData.Controls.Add(Me.xgcRATAs)
        Me.pnlTopData.Location = New System.Drawing.Point(33, 34)
        Me.pnlTopData.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlTopData.Name = "pnlTopData"
        Me.pnlTopData.Size = New System.Drawing.Size(651, 101)
        Me.pnlTopData.TabIndex = 2
        '
        'xgcRATAs
        '
        Me.xgcRATAs.DataRowTemplate = Me.dataRowTemplate1
        Me.xgcRATAs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xgcRATAs.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.xgcRATAs.Location = New System.Drawing.Point(0, 0)
        Me.xgcRATAs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.xgcRATAs.Name = "xgcRATAs"
        Me.xgcRATAs.Size = New System.Drawing.Size(651, 101)
        Me.xgcRATAs.TabIndex = 1
        '
        'tsRATAs
        '
        Me.tsRATAs.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsRATAs.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsRATAs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslRATAs, Me.ToolStripSeparator1, Me.tsbCreate, Me.tsbLoad, Me.tsbDelete, Me.ToolStripSeparator2, Me.tsbNext, Me.tsbPrevious, Me.ToolStripSeparator3, Me.tsbSave, Me.tspbRATAsProgress, Me.tsbRATAsCancel})
        Me.tsRATAs.Location = New System.Drawing.Point(0, 0)
        Me.tsRATAs.Name = "tsRATAs"
        Me.tsRATAs.Size = New System.Drawing.Size(1089, 33)
        Me.tsRATAs.TabIndex = 1
        Me.tsRATAs.Text = "ToolStrip1"
        '
        'tslRATAs
        '
        Me.tslRATAs.AutoSize = False
        Me.tslRATAs.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslRATAs.Name = "tslRATAs"
        Me.tslRATAs.Size = New System.Drawing.Size(140, 22)
        Me.tslRATAs.Text = "RATAs"
        Me.tslRATAs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 33)
        '
        'tsbCreate
        '
        Me.tsbCreate.Image = CType(resources.GetObject("tsbCreate.Image"), System.Drawing.Image)
        Me.tsbCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCreate.Name = "tsbCreate"
        Me.tsbCreate.Size = New System.Drawing.Size(115, 30)
        Me.tsbCreate.Text = "Create RATA"
        '
        'tsbLoad
        '
        Me.tsbLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbLoad.Enabled = False
        Me.tsbLoad.Image = CType(resources.GetObject("tsbLoad.Image"), System.Drawing.Image)
        Me.tsbLoad.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLoad.Name = "tsbLoad"
        Me.tsbLoad.Size = New System.Drawing.Size(24, 30)
        Me.tsbLoad.ToolTipText = "Load databased RATAS"
        Me.tsbLoad.Visible = False
        '
        'tsbDelete
        '
        Me.tsbDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDelete.Image = CType(resources.GetObject("tsbDelete.Image"), System.Drawing.Image)
        Me.tsbDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDelete.Name = "tsbDelete"
        Me.tsbDelete.Size = New System.Drawing.Size(24, 30)
        Me.tsbDelete.ToolTipText = "Delete Test"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 33)
        '
        'tsbNext
        '
        Me.tsbNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNext.Image = CType(resources.GetObject("tsbNext.Image"), System.Drawing.Image)
        Me.tsbNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNext.Name = "tsbNext"
        Me.tsbNext.Size = New System.Drawing.Size(24, 30)
        Me.tsbNext.ToolTipText = "Next Rata Test"
        '
        'tsbPrevious
        '
        Me.tsbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrevious.Image = CType(resources.GetObject("tsbPrevious.Image"), System.Drawing.Image)
        Me.tsbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrevious.Name = "tsbPrevious"
        Me.tsbPrevious.Size = New System.Drawing.Size(24, 30)
        Me.tsbPrevious.ToolTipText = "Previous RATA Test"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 33)
        '
        'tsbSave
        '
        Me.tsbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSave.Enabled = False
        Me.tsbSave.Image = CType(resources.GetObject("tsbSave.Image"), System.Drawing.Image)
        Me.tsbSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSave.Name = "tsbSave"
        Me.tsbSave.Size = New System.Drawing.Size(24, 30)
        Me.tsbSave.ToolTipText = "Save RATAs to database"
        Me.tsbSave.Visible = False
        '
        'tspbRATAsProgress
        '
        Me.tspbRATAsProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbRATAsProgress.Name = "tspbRATAsProgress"
        Me.tspbRATAsProgress.Size = New System.Drawing.Size(133, 30)
        '
        'tsbRATAsCancel
        '
        Me.tsbRATAsCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbRATAsCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbRATAsCancel.Image = CType(resources.GetObject("tsbRATAsCancel.Image"), System.Drawing.Image)
        Me.tsbRATAsCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRATAsCancel.Name = "tsbRATAsCancel"
        Me.tsbRATAsCancel.Size = New System.Drawing.Size(57, 30)
        Me.tsbRATAsCancel.Text = "Cancel"
        '
        'pnlSplitBottom
        '
        Me.pnlSplitBottom.Controls.Add(Me.pnlBottomData)
        Me.pnlSplitBottom.Controls.Add(Me.tsRATAData)
        Me.pnlSplitBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlSplitBottom.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlSplitBottom.Name = "pnlSplitBottom"
        Me.pnlSplitBottom.Size = New System.Drawing.Size(1089, 421)
        Me.pnlSplitBottom.TabIndex = 1
        '
        'pnlBottomData
        '
        Me.pnlBottomData.Controls.Add(Me.Rata1)
        Me.pnlBottomData.Location = New System.Drawing.Point(4, 34)
        Me.pnlBottomData.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlBottomData.Name = "pnlBottomData"
        Me.pnlBottomData.Size = New System.Drawing.Size(853, 383)
        Me.pnlBottomData.TabIndex = 2
        '
        'tsRATAData
        '
        Me.tsRATAData.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsRATAData.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsRATAData.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslSummaries, Me.ToolStripSeparator4, Me.tsbEvaluate, Me.ToolStripSeparator5, Me.tsbAddNode, Me.tsbDeleteNode, Me.tsbCalcNode, Me.tsbAddNode2, Me.tsbDeleteNode2, Me.tssepNode, Me.tsbAddTestQual, Me.tsbDeleteTestQual, Me.tsbCalcLoadPercentages, Me.tssepTestQual, Me.tspbDataProgress, Me.tsbDataCancel})
        Me.tsRATAData.Location = New System.Drawing.Point(0, 0)
        Me.tsRATAData.Name = "tsRATAData"
        Me.tsRATAData.Size = New System.Drawing.Size(1089, 27)
        Me.tsRATAData.TabIndex = 1
        Me.tsRATAData.Text = "ToolStrip2"
        '
        'tslSummaries
        '
        Me.tslSummaries.AutoSize = False
        Me.tslSummaries.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslSummaries.Name = "tslSummaries"
        Me.tslSummaries.Size = New System.Drawing.Size(140, 22)
        Me.tslSummaries.Text = "Test Summary Data"
        Me.tslSummaries.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 27)
        '
        'tsbEvaluate
        '
        Me.tsbEvaluate.CheckOnClick = True
        Me.tsbEvaluate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbEvaluate.Image = CType(resources.GetObject("tsbEvaluate.Image"), System.Drawing.Image)
        Me.tsbEvaluate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEvaluate.Name = "tsbEvaluate"
        Me.tsbEvaluate.Size = New System.Drawing.Size(69, 24)
        Me.tsbEvaluate.Text = "Evaluate"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 27)
        '
        'tsbAddNode
        '
        Me.tsbAddNode.Image = CType(resources.GetObject("tsbAddNode.Image"), System.Drawing.Image)
        Me.tsbAddNode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAddNode.Name = "tsbAddNode"
        Me.tsbAddNode.Size = New System.Drawing.Size(102, 24)
        Me.tsbAddNode.Text = "Add Node"
        '
        'tsbDeleteNode
        '
        Me.tsbDeleteNode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDeleteNode.Image = CType(resources.GetObject("tsbDeleteNode.Image"), System.Drawing.Image)
        Me.tsbDeleteNode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDeleteNode.Name = "tsbDeleteNode"
        Me.tsbDeleteNode.Size = New System.Drawing.Size(24, 24)
        Me.tsbDeleteNode.ToolTipText = "Delete Node"
        '
        'tsbCalcNode
        '
        Me.tsbCalcNode.Image = CType(resources.GetObject("tsbCalcNode.Image"), System.Drawing.Image)
        Me.tsbCalcNode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCalcNode.Name = "tsbCalcNode"
        Me.tsbCalcNode.Size = New System.Drawing.Size(160, 24)
        Me.tsbCalcNode.Text = "Get Unit Load Data"
        Me.tsbCalcNode.ToolTipText = "Calculate Node"
        '
        'tsbAddNode2
        '
        Me.tsbAddNode2.Image = CType(resources.GetObject("tsbAddNode2.Image"), System.Drawing.Image)
        Me.tsbAddNode2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAddNode2.Name = "tsbAddNode2"
        Me.tsbAddNode2.Size = New System.Drawing.Size(110, 24)
        Me.tsbAddNode2.Text = "Add Node2"
        '
        'tsbDeleteNode2
        '
        Me.tsbDeleteNode2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDeleteNode2.Image = CType(resources.GetObject("tsbDeleteNode2.Image"), System.Drawing.Image)
        Me.tsbDeleteNode2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDeleteNode2.Name = "tsbDeleteNode2"
        Me.tsbDeleteNode2.Size = New System.Drawing.Size(24, 24)
        Me.tsbDeleteNode2.Text = "Delete Node2"
        '
        'tssepNode
        '
        Me.tssepNode.Name = "tssepNode"
        Me.tssepNode.Size = New System.Drawing.Size(6, 27)
        '
        'tsbAddTestQual
        '
        Me.tsbAddTestQual.Image = CType(resources.GetObject("tsbAddTestQual.Image"), System.Drawing.Image)
        Me.tsbAddTestQual.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAddTestQual.Name = "tsbAddTestQual"
        Me.tsbAddTestQual.Size = New System.Drawing.Size(180, 24)
        Me.tsbAddTestQual.Text = "Add Test Qualification"
        '
        'tsbDeleteTestQual
        '
        Me.tsbDeleteTestQual.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDeleteTestQual.Image = CType(resources.GetObject("tsbDeleteTestQual.Image"), System.Drawing.Image)
        Me.tsbDeleteTestQual.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDeleteTestQual.Name = "tsbDeleteTestQual"
        Me.tsbDeleteTestQual.Size = New System.Drawing.Size(24, 24)
        Me.tsbDeleteTestQual.Text = "Delete Test Qualification"
        '
        'tsbCalcLoadPercentages
        '
        Me.tsbCalcLoadPercentages.Image = CType(resources.GetObject("tsbCalcLoadPercentages.Image"), System.Drawing.Image)
        Me.tsbCalcLoadPercentages.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCalcLoadPercentages.Name = "tsbCalcLoadPercentages"
        Me.tsbCalcLoadPercentages.Size = New System.Drawing.Size(168, 24)
        Me.tsbCalcLoadPercentages.Text = "Calc Op Level Usage"
        '
        'tssepTestQual
        '
        Me.tssepTestQual.Name = "tssepTestQual"
        Me.tssepTestQual.Size = New System.Drawing.Size(6, 27)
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
        Me.tsbDataCancel.Size = New System.Drawing.Size(57, 24)
        Me.tsbDataCancel.Text = "Cancel"
        '
        'Rata1
        '
        Me.Rata1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Rata1.Location = New System.Drawing.Point(0, 0)
        Me.Rata1.Margin = New System.Windows.Forms.Padding(5)
        Me.Rata1.MonitorPlan = Nothing
        Me.Rata1.Name = "Rata1"
        Me.Rata1.QATestSummaryData = Nothing
        Me.Rata1.ReadOnly = False
        Me.Rata1.Size = New System.Drawing.Size(853, 383)
        Me.Rata1.TabIndex = 0
        '
        'EditorRATA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "EditorRATA"
        Me.Size = New System.Drawing.Size(1089, 565)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlSplitTop.ResumeLayout(False)
        Me.pnlSplitTop.PerformLayout()
        Me.pnlTopData.ResumeLayout(False)
        CType(Me.xgcRATAs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsRATAs.ResumeLayout(False)
        Me.tsRATAs.PerformLayout()
        Me.pnlSplitBottom.ResumeLayout(False)
        Me.pnlSplitBottom.PerformLayout()
        Me.pnlBottomData.ResumeLayout(False)
        Me.tsRATAData.ResumeLayout(False)
        Me.tsRATAData.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlSplitTop As System.Windows.Forms.Panel
    Friend WithEvents pnlSplitBottom As System.Windows.Forms.Panel
    Friend WithEvents tsRATAs As System.Windows.Forms.ToolStrip
    Friend WithEvents tslRATAs As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbCreate As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsRATAData As System.Windows.Forms.ToolStrip
    Friend WithEvents pnlTopData As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomData As System.Windows.Forms.Panel
    Friend WithEvents tslSummaries As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbEvaluate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
