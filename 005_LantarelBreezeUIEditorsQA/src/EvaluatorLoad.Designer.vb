Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EvaluatorLoad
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EvaluatorLoad))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.pnlLoadEvaluations = New System.Windows.Forms.Panel
        Me.xcgLoadEvaluations = New Xceed.Grid.GridControl
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow
        Me.tsLoadEvaluations = New System.Windows.Forms.ToolStrip
        Me.tslLoadEvaluations = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbLoad = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbNext = New System.Windows.Forms.ToolStripButton
        Me.tsbPrevious = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbSaveMP = New System.Windows.Forms.ToolStripButton
        Me.tspbEvaluationProgress = New System.Windows.Forms.ToolStripProgressBar
        Me.pnlLoadEvaluationDisplay = New System.Windows.Forms.Panel
        Me.fraLoadEvaluationDisplay = New System.Windows.Forms.GroupBox
        Me.LoadEvaluation1 = New Lantarel.Breeze.UI.Editors.QA.LoadEvaluation
        Me.tsLoadEvaluationGraph = New System.Windows.Forms.ToolStrip
        Me.tslLoadEvaluationData = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbSaveEval = New System.Windows.Forms.ToolStripButton
        Me.dialSave = New System.Windows.Forms.SaveFileDialog
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlLoadEvaluations.SuspendLayout()
        CType(Me.xcgLoadEvaluations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsLoadEvaluations.SuspendLayout()
        Me.pnlLoadEvaluationDisplay.SuspendLayout()
        Me.fraLoadEvaluationDisplay.SuspendLayout()
        Me.tsLoadEvaluationGraph.SuspendLayout()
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
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlLoadEvaluations)
        Me.SplitContainer1.Panel1.Controls.Add(Me.tsLoadEvaluations)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlLoadEvaluationDisplay)
        Me.SplitContainer1.Panel2.Controls.Add(Me.tsLoadEvaluationGraph)
        Me.SplitContainer1.Size = New System.Drawing.Size(476, 307)
        Me.SplitContainer1.SplitterDistance = 76
        Me.SplitContainer1.TabIndex = 0
        '
        'pnlLoadEvaluations
        '
        Me.pnlLoadEvaluations.Controls.Add(Me.xcgLoadEvaluations)
        Me.pnlLoadEvaluations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLoadEvaluations.Location = New System.Drawing.Point(0, 25)
        Me.pnlLoadEvaluations.Name = "pnlLoadEvaluations"
        Me.pnlLoadEvaluations.Size = New System.Drawing.Size(476, 51)
        Me.pnlLoadEvaluations.TabIndex = 1
        '
        'xcgLoadEvaluations
        '
        Me.xcgLoadEvaluations.DataRowTemplate = Me.dataRowTemplate1
        Me.xcgLoadEvaluations.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.xcgLoadEvaluations.Location = New System.Drawing.Point(64, 7)
        Me.xcgLoadEvaluations.Name = "xcgLoadEvaluations"
        Me.xcgLoadEvaluations.Size = New System.Drawing.Size(142, 76)
        Me.xcgLoadEvaluations.TabIndex = 0
        '
        'tsLoadEvaluations
        '
        Me.tsLoadEvaluations.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsLoadEvaluations.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslLoadEvaluations, Me.ToolStripSeparator1, Me.tsbLoad, Me.ToolStripSeparator2, Me.tsbNext, Me.tsbPrevious, Me.ToolStripSeparator3, Me.tsbSaveMP, Me.tspbEvaluationProgress})
        Me.tsLoadEvaluations.Location = New System.Drawing.Point(0, 0)
        Me.tsLoadEvaluations.Name = "tsLoadEvaluations"
        Me.tsLoadEvaluations.Size = New System.Drawing.Size(476, 25)
        Me.tsLoadEvaluations.TabIndex = 0
        Me.tsLoadEvaluations.Text = "ToolStrip1"
        '
        'tslLoadEvaluations
        '
        Me.tslLoadEvaluations.AutoSize = False
        Me.tslLoadEvaluations.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslLoadEvaluations.Name = "tslLoadEvaluations"
        Me.tslLoadEvaluations.Size = New System.Drawing.Size(145, 22)
        Me.tslLoadEvaluations.Text = "Load Evaluations"
        Me.tslLoadEvaluations.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        Me.tsbLoad.Size = New System.Drawing.Size(100, 22)
        Me.tsbLoad.Text = "Evaluate Loads"
        Me.tsbLoad.ToolTipText = "Evaluate Loads"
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
        Me.tsbNext.ToolTipText = "Next Evaluation"
        '
        'tsbPrevious
        '
        Me.tsbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrevious.Image = CType(resources.GetObject("tsbPrevious.Image"), System.Drawing.Image)
        Me.tsbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrevious.Name = "tsbPrevious"
        Me.tsbPrevious.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrevious.ToolTipText = "Previous Evaluation"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tsbSaveMP
        '
        Me.tsbSaveMP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSaveMP.Image = CType(resources.GetObject("tsbSaveMP.Image"), System.Drawing.Image)
        Me.tsbSaveMP.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSaveMP.Name = "tsbSaveMP"
        Me.tsbSaveMP.Size = New System.Drawing.Size(23, 22)
        Me.tsbSaveMP.ToolTipText = "Export Evaluation changes to candidate folder"
        '
        'tspbEvaluationProgress
        '
        Me.tspbEvaluationProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbEvaluationProgress.Name = "tspbEvaluationProgress"
        Me.tspbEvaluationProgress.Size = New System.Drawing.Size(100, 22)
        '
        'pnlLoadEvaluationDisplay
        '
        Me.pnlLoadEvaluationDisplay.Controls.Add(Me.fraLoadEvaluationDisplay)
        Me.pnlLoadEvaluationDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLoadEvaluationDisplay.Location = New System.Drawing.Point(0, 25)
        Me.pnlLoadEvaluationDisplay.Name = "pnlLoadEvaluationDisplay"
        Me.pnlLoadEvaluationDisplay.Size = New System.Drawing.Size(476, 202)
        Me.pnlLoadEvaluationDisplay.TabIndex = 1
        '
        'fraLoadEvaluationDisplay
        '
        Me.fraLoadEvaluationDisplay.Controls.Add(Me.LoadEvaluation1)
        Me.fraLoadEvaluationDisplay.Location = New System.Drawing.Point(37, 9)
        Me.fraLoadEvaluationDisplay.Name = "fraLoadEvaluationDisplay"
        Me.fraLoadEvaluationDisplay.Size = New System.Drawing.Size(414, 174)
        Me.fraLoadEvaluationDisplay.TabIndex = 0
        Me.fraLoadEvaluationDisplay.TabStop = False
        '
        'LoadEvaluation1
        '
        Me.LoadEvaluation1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LoadEvaluation1.LoadEvaluationData = Nothing
        Me.LoadEvaluation1.Location = New System.Drawing.Point(3, 16)
        Me.LoadEvaluation1.Name = "LoadEvaluation1"
        Me.LoadEvaluation1.Padding = New System.Windows.Forms.Padding(10)
        Me.LoadEvaluation1.Size = New System.Drawing.Size(408, 155)
        Me.LoadEvaluation1.TabIndex = 1
        '
        'tsLoadEvaluationGraph
        '
        Me.tsLoadEvaluationGraph.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsLoadEvaluationGraph.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslLoadEvaluationData, Me.ToolStripSeparator4, Me.tsbSaveEval})
        Me.tsLoadEvaluationGraph.Location = New System.Drawing.Point(0, 0)
        Me.tsLoadEvaluationGraph.Name = "tsLoadEvaluationGraph"
        Me.tsLoadEvaluationGraph.Size = New System.Drawing.Size(476, 25)
        Me.tsLoadEvaluationGraph.TabIndex = 0
        Me.tsLoadEvaluationGraph.Text = "ToolStrip2"
        '
        'tslLoadEvaluationData
        '
        Me.tslLoadEvaluationData.AutoSize = False
        Me.tslLoadEvaluationData.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslLoadEvaluationData.Name = "tslLoadEvaluationData"
        Me.tslLoadEvaluationData.Size = New System.Drawing.Size(145, 22)
        Me.tslLoadEvaluationData.Text = "Load Evaluation Data"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tsbSaveEval
        '
        Me.tsbSaveEval.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbSaveEval.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSaveEval.Image = CType(resources.GetObject("tsbSaveEval.Image"), System.Drawing.Image)
        Me.tsbSaveEval.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSaveEval.Name = "tsbSaveEval"
        Me.tsbSaveEval.Size = New System.Drawing.Size(23, 22)
        Me.tsbSaveEval.Text = "Export Evaluation to PDF file"
        '
        'EvaluatorLoad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "EvaluatorLoad"
        Me.Size = New System.Drawing.Size(476, 307)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlLoadEvaluations.ResumeLayout(False)
        CType(Me.xcgLoadEvaluations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsLoadEvaluations.ResumeLayout(False)
        Me.tsLoadEvaluations.PerformLayout()
        Me.pnlLoadEvaluationDisplay.ResumeLayout(False)
        Me.fraLoadEvaluationDisplay.ResumeLayout(False)
        Me.tsLoadEvaluationGraph.ResumeLayout(False)
        Me.tsLoadEvaluationGraph.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlLoadEvaluations As System.Windows.Forms.Panel
    Friend WithEvents xcgLoadEvaluations As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents tsLoadEvaluations As System.Windows.Forms.ToolStrip
    Friend WithEvents pnlLoadEvaluationDisplay As System.Windows.Forms.Panel
    Friend WithEvents tsLoadEvaluationGraph As System.Windows.Forms.ToolStrip
    Friend WithEvents tslLoadEvaluations As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbLoad As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbSaveMP As System.Windows.Forms.ToolStripButton
    Friend WithEvents tspbEvaluationProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tslLoadEvaluationData As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents fraLoadEvaluationDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents LoadEvaluation1 As Lantarel.Breeze.UI.Editors.QA.LoadEvaluation
    Friend WithEvents tsbSaveEval As System.Windows.Forms.ToolStripButton
    Friend WithEvents dialSave As System.Windows.Forms.SaveFileDialog

End Class
End Namespace
