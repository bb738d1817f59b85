Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditorLinearity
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
        Dim ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
        Dim tslTestSummary As System.Windows.Forms.ToolStripLabel
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditorLinearity))
        Me.spcSplitContainer = New System.Windows.Forms.SplitContainer
        Me.xgcLinearities = New Xceed.Grid.GridControl
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow
        Me.tsSummaryData = New System.Windows.Forms.ToolStrip
        Me.tslLinearities = New System.Windows.Forms.ToolStripLabel
        Me.tsbReload = New System.Windows.Forms.ToolStripButton
        Me.tsbAdd = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbNext = New System.Windows.Forms.ToolStripButton
        Me.tsbPrevious = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tspbLinearities = New System.Windows.Forms.ToolStripProgressBar
        Me.tsbLinearitiesCancel = New System.Windows.Forms.ToolStripButton
        Me.pnlTest = New System.Windows.Forms.Panel
        Me.LinearityCheckDisplay = New Lantarel.Breeze.UI.Editors.QA.LinearityCheck
        Me.tsLinearities = New System.Windows.Forms.ToolStrip
        Me.tsbEvaluate = New System.Windows.Forms.ToolStripButton
        Me.tssNode = New System.Windows.Forms.ToolStripSeparator
        Me.tsbSaveEdits = New System.Windows.Forms.ToolStripButton
        Me.tspbTestSummary = New System.Windows.Forms.ToolStripProgressBar
        Me.tsbSummaryCancel = New System.Windows.Forms.ToolStripButton
        Me.ttToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.bwSaveTest = New System.ComponentModel.BackgroundWorker
        Me.tsbAddNode = New System.Windows.Forms.ToolStripButton
        Me.tsbDeleteNode = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        tslTestSummary = New System.Windows.Forms.ToolStripLabel
        Me.spcSplitContainer.Panel1.SuspendLayout()
        Me.spcSplitContainer.Panel2.SuspendLayout()
        Me.spcSplitContainer.SuspendLayout()
        CType(Me.xgcLinearities, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsSummaryData.SuspendLayout()
        Me.pnlTest.SuspendLayout()
        Me.tsLinearities.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripSeparator1
        '
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSeparator2
        '
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tslTestSummary
        '
        tslTestSummary.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        tslTestSummary.Margin = New System.Windows.Forms.Padding(0, 1, 15, 2)
        tslTestSummary.Name = "tslTestSummary"
        tslTestSummary.Size = New System.Drawing.Size(135, 22)
        tslTestSummary.Text = "Test Summary Data"
        '
        'spcSplitContainer
        '
        Me.spcSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.spcSplitContainer.Name = "spcSplitContainer"
        Me.spcSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcSplitContainer.Panel1
        '
        Me.spcSplitContainer.Panel1.AutoScroll = True
        Me.spcSplitContainer.Panel1.Controls.Add(Me.xgcLinearities)
        Me.spcSplitContainer.Panel1.Controls.Add(Me.tsSummaryData)
        '
        'spcSplitContainer.Panel2
        '
        Me.spcSplitContainer.Panel2.Controls.Add(Me.pnlTest)
        Me.spcSplitContainer.Panel2.Controls.Add(Me.tsLinearities)
        Me.spcSplitContainer.Size = New System.Drawing.Size(510, 435)
        Me.spcSplitContainer.SplitterDistance = 120
        Me.spcSplitContainer.TabIndex = 0
        '
        'xgcLinearities
        '
        Me.xgcLinearities.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xgcLinearities.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.xgcLinearities.Location = New System.Drawing.Point(0, 25)
        Me.xgcLinearities.Name = "xgcLinearities"
        Me.xgcLinearities.Size = New System.Drawing.Size(510, 95)
        Me.xgcLinearities.TabIndex = 2
        '
        'tsSummaryData
        '
        Me.tsSummaryData.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsSummaryData.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslLinearities, ToolStripSeparator1, Me.tsbReload, Me.tsbAdd, Me.ToolStripSeparator3, Me.tsbNext, Me.tsbPrevious, Me.ToolStripSeparator4, Me.tspbLinearities, Me.tsbLinearitiesCancel})
        Me.tsSummaryData.Location = New System.Drawing.Point(0, 0)
        Me.tsSummaryData.Name = "tsSummaryData"
        Me.tsSummaryData.Size = New System.Drawing.Size(510, 25)
        Me.tsSummaryData.TabIndex = 0
        Me.tsSummaryData.Text = "ToolStrip1"
        '
        'tslLinearities
        '
        Me.tslLinearities.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslLinearities.Margin = New System.Windows.Forms.Padding(0, 1, 75, 2)
        Me.tslLinearities.Name = "tslLinearities"
        Me.tslLinearities.Size = New System.Drawing.Size(75, 22)
        Me.tslLinearities.Text = "Linearities"
        '
        'tsbReload
        '
        Me.tsbReload.Image = CType(resources.GetObject("tsbReload.Image"), System.Drawing.Image)
        Me.tsbReload.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbReload.Name = "tsbReload"
        Me.tsbReload.Size = New System.Drawing.Size(138, 22)
        Me.tsbReload.Text = "Load CeDAR Linearities"
        Me.tsbReload.ToolTipText = "Load Data Based Linearities"
        '
        'tsbAdd
        '
        Me.tsbAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbAdd.Image = CType(resources.GetObject("tsbAdd.Image"), System.Drawing.Image)
        Me.tsbAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAdd.Name = "tsbAdd"
        Me.tsbAdd.Size = New System.Drawing.Size(23, 22)
        Me.tsbAdd.ToolTipText = "Create New Linearity"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tsbNext
        '
        Me.tsbNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNext.Image = CType(resources.GetObject("tsbNext.Image"), System.Drawing.Image)
        Me.tsbNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNext.Name = "tsbNext"
        Me.tsbNext.Size = New System.Drawing.Size(23, 22)
        Me.tsbNext.ToolTipText = "Next Linearity"
        '
        'tsbPrevious
        '
        Me.tsbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrevious.Image = CType(resources.GetObject("tsbPrevious.Image"), System.Drawing.Image)
        Me.tsbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrevious.Name = "tsbPrevious"
        Me.tsbPrevious.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrevious.ToolTipText = "Previous Linearity"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tspbLinearities
        '
        Me.tspbLinearities.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbLinearities.Name = "tspbLinearities"
        Me.tspbLinearities.Size = New System.Drawing.Size(100, 22)
        '
        'tsbLinearitiesCancel
        '
        Me.tsbLinearitiesCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbLinearitiesCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbLinearitiesCancel.Image = CType(resources.GetObject("tsbLinearitiesCancel.Image"), System.Drawing.Image)
        Me.tsbLinearitiesCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLinearitiesCancel.Name = "tsbLinearitiesCancel"
        Me.tsbLinearitiesCancel.Size = New System.Drawing.Size(43, 17)
        Me.tsbLinearitiesCancel.Text = "Cancel"
        '
        'pnlTest
        '
        Me.pnlTest.AutoScroll = True
        Me.pnlTest.AutoScrollMinSize = New System.Drawing.Size(450, 260)
        Me.pnlTest.Controls.Add(Me.LinearityCheckDisplay)
        Me.pnlTest.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTest.Location = New System.Drawing.Point(0, 25)
        Me.pnlTest.Name = "pnlTest"
        Me.pnlTest.Size = New System.Drawing.Size(510, 286)
        Me.pnlTest.TabIndex = 1
        '
        'LinearityCheckDisplay
        '
        Me.LinearityCheckDisplay.Location = New System.Drawing.Point(20, 9)
        Me.LinearityCheckDisplay.MinimumSize = New System.Drawing.Size(400, 270)
        Me.LinearityCheckDisplay.MonitorPlan = Nothing
        Me.LinearityCheckDisplay.Name = "LinearityCheckDisplay"
        Me.LinearityCheckDisplay.QATestSummaryData = Nothing
        Me.LinearityCheckDisplay.ReadOnly = False
        Me.LinearityCheckDisplay.Size = New System.Drawing.Size(423, 276)
        Me.LinearityCheckDisplay.TabIndex = 4
        '
        'tsLinearities
        '
        Me.tsLinearities.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsLinearities.Items.AddRange(New System.Windows.Forms.ToolStripItem() {tslTestSummary, ToolStripSeparator2, Me.tsbEvaluate, Me.tssNode, Me.tsbAddNode, Me.tsbDeleteNode, Me.ToolStripSeparator6, Me.tsbSaveEdits, Me.tspbTestSummary, Me.tsbSummaryCancel})
        Me.tsLinearities.Location = New System.Drawing.Point(0, 0)
        Me.tsLinearities.Name = "tsLinearities"
        Me.tsLinearities.Size = New System.Drawing.Size(510, 25)
        Me.tsLinearities.TabIndex = 0
        Me.tsLinearities.Text = "ToolStrip2"
        '
        'tsbEvaluate
        '
        Me.tsbEvaluate.CheckOnClick = True
        Me.tsbEvaluate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbEvaluate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEvaluate.Name = "tsbEvaluate"
        Me.tsbEvaluate.Size = New System.Drawing.Size(53, 22)
        Me.tsbEvaluate.Text = "Evaluate"
        '
        'tssNode
        '
        Me.tssNode.Name = "tssNode"
        Me.tssNode.Size = New System.Drawing.Size(6, 25)
        '
        'tsbSaveEdits
        '
        Me.tsbSaveEdits.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSaveEdits.Image = CType(resources.GetObject("tsbSaveEdits.Image"), System.Drawing.Image)
        Me.tsbSaveEdits.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSaveEdits.Name = "tsbSaveEdits"
        Me.tsbSaveEdits.Size = New System.Drawing.Size(23, 22)
        Me.tsbSaveEdits.ToolTipText = "Save Edits"
        '
        'tspbTestSummary
        '
        Me.tspbTestSummary.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbTestSummary.Name = "tspbTestSummary"
        Me.tspbTestSummary.Size = New System.Drawing.Size(100, 22)
        '
        'tsbSummaryCancel
        '
        Me.tsbSummaryCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbSummaryCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSummaryCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSummaryCancel.Name = "tsbSummaryCancel"
        Me.tsbSummaryCancel.Size = New System.Drawing.Size(43, 22)
        Me.tsbSummaryCancel.Text = "Cancel"
        '
        'tsbAddNode
        '
        Me.tsbAddNode.Image = CType(resources.GetObject("tsbAddNode.Image"), System.Drawing.Image)
        Me.tsbAddNode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAddNode.Name = "tsbAddNode"
        Me.tsbAddNode.Size = New System.Drawing.Size(74, 22)
        Me.tsbAddNode.Text = "Add Node"
        '
        'tsbDeleteNode
        '
        Me.tsbDeleteNode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDeleteNode.Image = CType(resources.GetObject("tsbDeleteNode.Image"), System.Drawing.Image)
        Me.tsbDeleteNode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDeleteNode.Name = "tsbDeleteNode"
        Me.tsbDeleteNode.Size = New System.Drawing.Size(23, 22)
        Me.tsbDeleteNode.ToolTipText = "Delete Node"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'EditorLinearity
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.spcSplitContainer)
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = "EditorLinearity"
        Me.Size = New System.Drawing.Size(510, 435)
        Me.spcSplitContainer.Panel1.ResumeLayout(False)
        Me.spcSplitContainer.Panel1.PerformLayout()
        Me.spcSplitContainer.Panel2.ResumeLayout(False)
        Me.spcSplitContainer.Panel2.PerformLayout()
        Me.spcSplitContainer.ResumeLayout(False)
        CType(Me.xgcLinearities, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsSummaryData.ResumeLayout(False)
        Me.tsSummaryData.PerformLayout()
        Me.pnlTest.ResumeLayout(False)
        Me.tsLinearities.ResumeLayout(False)
        Me.tsLinearities.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents spcSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents tsSummaryData As System.Windows.Forms.ToolStrip
    Friend WithEvents tsLinearities As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ttToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents bwSaveTest As System.ComponentModel.BackgroundWorker
    Friend WithEvents xgcLinearities As Xceed.Grid.GridControl
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents tslLinearities As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsbAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbReload As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbEvaluate As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSaveEdits As System.Windows.Forms.ToolStripButton
    Friend WithEvents tspbLinearities As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbLinearitiesCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tssNode As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tspbTestSummary As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbSummaryCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlTest As System.Windows.Forms.Panel
    Friend WithEvents LinearityCheckDisplay As Lantarel.Breeze.UI.Editors.QA.LinearityCheck
    Friend WithEvents tsbAddNode As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDeleteNode As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
