Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EvaluatorRange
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EvaluatorRange))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.pnlRangeEvaluations = New System.Windows.Forms.Panel
        Me.xcgRangeEvaluations = New Xceed.Grid.GridControl
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow
        Me.tsRangeEvaluations = New System.Windows.Forms.ToolStrip
        Me.tslRangeEvaluations = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbLoad = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbNext = New System.Windows.Forms.ToolStripButton
        Me.tsbPrevious = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tspbProgress = New System.Windows.Forms.ToolStripProgressBar
        Me.pnlRangeEvaluationDisplay = New System.Windows.Forms.Panel
        Me.fraRangeEvaluationDisplay = New System.Windows.Forms.GroupBox
        Me.RangeEvaluation1 = New Lantarel.Breeze.UI.Editors.QA.RangeEvaluation
        Me.tsRangeEvaluationGraph = New System.Windows.Forms.ToolStrip
        Me.tslEvaluationData = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbSave = New System.Windows.Forms.ToolStripButton
        Me.dialSave = New System.Windows.Forms.SaveFileDialog
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlRangeEvaluations.SuspendLayout()
        CType(Me.xcgRangeEvaluations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsRangeEvaluations.SuspendLayout()
        Me.pnlRangeEvaluationDisplay.SuspendLayout()
        Me.fraRangeEvaluationDisplay.SuspendLayout()
        Me.tsRangeEvaluationGraph.SuspendLayout()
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
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlRangeEvaluations)
        Me.SplitContainer1.Panel1.Controls.Add(Me.tsRangeEvaluations)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlRangeEvaluationDisplay)
        Me.SplitContainer1.Panel2.Controls.Add(Me.tsRangeEvaluationGraph)
        Me.SplitContainer1.Size = New System.Drawing.Size(473, 354)
        Me.SplitContainer1.SplitterDistance = 97
        Me.SplitContainer1.TabIndex = 0
        '
        'pnlRangeEvaluations
        '
        Me.pnlRangeEvaluations.Controls.Add(Me.xcgRangeEvaluations)
        Me.pnlRangeEvaluations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRangeEvaluations.Location = New System.Drawing.Point(0, 25)
        Me.pnlRangeEvaluations.Name = "pnlRangeEvaluations"
        Me.pnlRangeEvaluations.Size = New System.Drawing.Size(473, 72)
        Me.pnlRangeEvaluations.TabIndex = 1
        '
        'xcgRangeEvaluations
        '
        Me.xcgRangeEvaluations.DataRowTemplate = Me.dataRowTemplate1
        Me.xcgRangeEvaluations.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.xcgRangeEvaluations.Location = New System.Drawing.Point(30, 20)
        Me.xcgRangeEvaluations.Name = "xcgRangeEvaluations"
        Me.xcgRangeEvaluations.Size = New System.Drawing.Size(174, 82)
        Me.xcgRangeEvaluations.TabIndex = 0
        '
        'tsRangeEvaluations
        '
        Me.tsRangeEvaluations.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsRangeEvaluations.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslRangeEvaluations, Me.ToolStripSeparator1, Me.tsbLoad, Me.ToolStripSeparator4, Me.tsbNext, Me.tsbPrevious, Me.ToolStripSeparator3, Me.tspbProgress})
        Me.tsRangeEvaluations.Location = New System.Drawing.Point(0, 0)
        Me.tsRangeEvaluations.Name = "tsRangeEvaluations"
        Me.tsRangeEvaluations.Size = New System.Drawing.Size(473, 25)
        Me.tsRangeEvaluations.TabIndex = 0
        Me.tsRangeEvaluations.Text = "ToolStrip1"
        '
        'tslRangeEvaluations
        '
        Me.tslRangeEvaluations.AutoSize = False
        Me.tslRangeEvaluations.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslRangeEvaluations.Name = "tslRangeEvaluations"
        Me.tslRangeEvaluations.Size = New System.Drawing.Size(155, 22)
        Me.tslRangeEvaluations.Text = "Range Evaluations"
        Me.tslRangeEvaluations.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbLoad
        '
        Me.tsbLoad.Image = CType(resources.GetObject("tsbLoad.Image"), System.Drawing.Image)
        Me.tsbLoad.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLoad.Name = "tsbLoad"
        Me.tsbLoad.Size = New System.Drawing.Size(108, 22)
        Me.tsbLoad.Text = "Evaluate Ranges"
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
        Me.tsbNext.ToolTipText = "Next"
        '
        'tsbPrevious
        '
        Me.tsbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrevious.Image = CType(resources.GetObject("tsbPrevious.Image"), System.Drawing.Image)
        Me.tsbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrevious.Name = "tsbPrevious"
        Me.tsbPrevious.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrevious.ToolTipText = "Previous"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tspbProgress
        '
        Me.tspbProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbProgress.Name = "tspbProgress"
        Me.tspbProgress.Size = New System.Drawing.Size(100, 22)
        '
        'pnlRangeEvaluationDisplay
        '
        Me.pnlRangeEvaluationDisplay.Controls.Add(Me.fraRangeEvaluationDisplay)
        Me.pnlRangeEvaluationDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRangeEvaluationDisplay.Location = New System.Drawing.Point(0, 25)
        Me.pnlRangeEvaluationDisplay.Name = "pnlRangeEvaluationDisplay"
        Me.pnlRangeEvaluationDisplay.Size = New System.Drawing.Size(473, 228)
        Me.pnlRangeEvaluationDisplay.TabIndex = 1
        '
        'fraRangeEvaluationDisplay
        '
        Me.fraRangeEvaluationDisplay.Controls.Add(Me.RangeEvaluation1)
        Me.fraRangeEvaluationDisplay.Location = New System.Drawing.Point(30, 7)
        Me.fraRangeEvaluationDisplay.Name = "fraRangeEvaluationDisplay"
        Me.fraRangeEvaluationDisplay.Size = New System.Drawing.Size(428, 218)
        Me.fraRangeEvaluationDisplay.TabIndex = 0
        Me.fraRangeEvaluationDisplay.TabStop = False
        '
        'RangeEvaluation1
        '
        Me.RangeEvaluation1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RangeEvaluation1.Location = New System.Drawing.Point(3, 16)
        Me.RangeEvaluation1.Name = "RangeEvaluation1"
        Me.RangeEvaluation1.Padding = New System.Windows.Forms.Padding(10)
        Me.RangeEvaluation1.RangeEvaluationData = Nothing
        Me.RangeEvaluation1.Size = New System.Drawing.Size(422, 199)
        Me.RangeEvaluation1.TabIndex = 1
        '
        'tsRangeEvaluationGraph
        '
        Me.tsRangeEvaluationGraph.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsRangeEvaluationGraph.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslEvaluationData, Me.ToolStripSeparator2, Me.tsbSave})
        Me.tsRangeEvaluationGraph.Location = New System.Drawing.Point(0, 0)
        Me.tsRangeEvaluationGraph.Name = "tsRangeEvaluationGraph"
        Me.tsRangeEvaluationGraph.Size = New System.Drawing.Size(473, 25)
        Me.tsRangeEvaluationGraph.TabIndex = 0
        Me.tsRangeEvaluationGraph.Text = "ToolStrip1"
        '
        'tslEvaluationData
        '
        Me.tslEvaluationData.AutoSize = False
        Me.tslEvaluationData.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslEvaluationData.Name = "tslEvaluationData"
        Me.tslEvaluationData.Size = New System.Drawing.Size(155, 22)
        Me.tslEvaluationData.Text = "Range Evaluation Data"
        Me.tslEvaluationData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tsbSave
        '
        Me.tsbSave.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSave.Image = CType(resources.GetObject("tsbSave.Image"), System.Drawing.Image)
        Me.tsbSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSave.Name = "tsbSave"
        Me.tsbSave.Size = New System.Drawing.Size(23, 22)
        Me.tsbSave.ToolTipText = "Save evaluation"
        '
        'EvaluatorRange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "EvaluatorRange"
        Me.Size = New System.Drawing.Size(473, 354)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlRangeEvaluations.ResumeLayout(False)
        CType(Me.xcgRangeEvaluations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsRangeEvaluations.ResumeLayout(False)
        Me.tsRangeEvaluations.PerformLayout()
        Me.pnlRangeEvaluationDisplay.ResumeLayout(False)
        Me.fraRangeEvaluationDisplay.ResumeLayout(False)
        Me.tsRangeEvaluationGraph.ResumeLayout(False)
        Me.tsRangeEvaluationGraph.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents tsRangeEvaluations As System.Windows.Forms.ToolStrip
    Friend WithEvents tsRangeEvaluationGraph As System.Windows.Forms.ToolStrip
    Friend WithEvents pnlRangeEvaluations As System.Windows.Forms.Panel
    Friend WithEvents pnlRangeEvaluationDisplay As System.Windows.Forms.Panel
    Friend WithEvents xcgRangeEvaluations As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents tslRangeEvaluations As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tspbProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tslEvaluationData As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbLoad As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents fraRangeEvaluationDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents RangeEvaluation1 As Lantarel.Breeze.UI.Editors.QA.RangeEvaluation
    Friend WithEvents tsbSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents dialSave As System.Windows.Forms.SaveFileDialog

End Class
End Namespace
