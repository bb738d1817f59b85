Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditorSFTLReference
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditorSFTLReference))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlSplitTop = New System.Windows.Forms.Panel()
        Me.xgcReferences = New Xceed.Grid.GridControl()
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow()
        Me.tsSFTLRefs = New System.Windows.Forms.ToolStrip()
        Me.tslReferences = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCreate = New System.Windows.Forms.ToolStripButton()
        Me.tsbDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbNext = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrevious = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tspbReferences = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsbRefCancel = New System.Windows.Forms.ToolStripButton()
        Me.pnlSplitBottom = New System.Windows.Forms.Panel()
        Me.pnlSummaryData = New System.Windows.Forms.Panel()
        Me.tsSFTLRefData = New System.Windows.Forms.ToolStrip()
        Me.tslSummaries = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbEvaluate = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbRATA = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tspbTestSummary = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsbSummaryCancel = New System.Windows.Forms.ToolStripButton()
        Me.SftlReference1 = New Lantarel.Breeze.UI.Editors.QA.SFTLReference()
        Me.Rata1 = New Lantarel.Breeze.UI.Editors.QA.RATA()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlSplitTop.SuspendLayout()
        CType(Me.xgcReferences, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsSFTLRefs.SuspendLayout()
        Me.pnlSplitBottom.SuspendLayout()
        Me.pnlSummaryData.SuspendLayout()
        Me.tsSFTLRefData.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(0)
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
        Me.SplitContainer1.Size = New System.Drawing.Size(521, 442)
        Me.SplitContainer1.SplitterDistance = 133
        Me.SplitContainer1.TabIndex = 0
        '
        'pnlSplitTop
        '
        Me.pnlSplitTop.Controls.Add(Me.xgcReferences)
        Me.pnlSplitTop.Controls.Add(Me.tsSFTLRefs)
        Me.pnlSplitTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlSplitTop.Name = "pnlSplitTop"
        Me.pnlSplitTop.Size = New System.Drawing.Size(521, 133)
        Me.pnlSplitTop.TabIndex = 1
        '
        'xgcReferences
        '
        Me.xgcReferences.DataRowTemplate = Me.dataRowTemplate1
        Me.xgcReferences.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.xgcReferences.Location = New System.Drawing.Point(17, 28)
        Me.xgcReferences.Name = "xgcReferences"
        Me.xgcReferences.Size = New System.Drawing.Size(292, 83)
        Me.xgcReferences.TabIndex = 2
        '
        'tsSFTLRefs
        '
        Me.tsSFTLRefs.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsSFTLRefs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslReferences, Me.ToolStripSeparator1, Me.tsbCreate, Me.tsbDelete, Me.ToolStripSeparator2, Me.tsbNext, Me.tsbPrevious, Me.ToolStripSeparator3, Me.tspbReferences, Me.tsbRefCancel})
        Me.tsSFTLRefs.Location = New System.Drawing.Point(0, 0)
        Me.tsSFTLRefs.Name = "tsSFTLRefs"
        Me.tsSFTLRefs.Size = New System.Drawing.Size(521, 25)
        Me.tsSFTLRefs.TabIndex = 1
        Me.tsSFTLRefs.Text = "ToolStrip1"
        '
        'tslReferences
        '
        Me.tslReferences.AutoSize = False
        Me.tslReferences.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslReferences.Name = "tslReferences"
        Me.tslReferences.Size = New System.Drawing.Size(135, 22)
        Me.tslReferences.Text = "Flow References"
        Me.tslReferences.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        Me.tsbCreate.Size = New System.Drawing.Size(138, 22)
        Me.tsbCreate.Text = "Create Flow Reference"
        Me.tsbCreate.ToolTipText = "Create Stack Flow-to-Load Reference"
        '
        'tsbDelete
        '
        Me.tsbDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDelete.Image = CType(resources.GetObject("tsbDelete.Image"), System.Drawing.Image)
        Me.tsbDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDelete.Name = "tsbDelete"
        Me.tsbDelete.Size = New System.Drawing.Size(23, 22)
        Me.tsbDelete.Text = "ToolStripButton2"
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
        Me.tsbNext.ToolTipText = "Next SFTL Reference"
        '
        'tsbPrevious
        '
        Me.tsbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrevious.Image = CType(resources.GetObject("tsbPrevious.Image"), System.Drawing.Image)
        Me.tsbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrevious.Name = "tsbPrevious"
        Me.tsbPrevious.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrevious.ToolTipText = "Previous SFTL Reference"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tspbReferences
        '
        Me.tspbReferences.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbReferences.Name = "tspbReferences"
        Me.tspbReferences.Size = New System.Drawing.Size(100, 22)
        '
        'tsbRefCancel
        '
        Me.tsbRefCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbRefCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbRefCancel.Image = CType(resources.GetObject("tsbRefCancel.Image"), System.Drawing.Image)
        Me.tsbRefCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRefCancel.Name = "tsbRefCancel"
        Me.tsbRefCancel.Size = New System.Drawing.Size(43, 22)
        Me.tsbRefCancel.Text = "Cancel"
        '
        'pnlSplitBottom
        '
        Me.pnlSplitBottom.Controls.Add(Me.pnlSummaryData)
        Me.pnlSplitBottom.Controls.Add(Me.tsSFTLRefData)
        Me.pnlSplitBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlSplitBottom.Name = "pnlSplitBottom"
        Me.pnlSplitBottom.Size = New System.Drawing.Size(521, 305)
        Me.pnlSplitBottom.TabIndex = 1
        '
        'pnlSummaryData
        '
        Me.pnlSummaryData.AutoScroll = True
        Me.pnlSummaryData.AutoScrollMinSize = New System.Drawing.Size(475, 290)
        Me.pnlSummaryData.Controls.Add(Me.SftlReference1)
        Me.pnlSummaryData.Controls.Add(Me.Rata1)
        Me.pnlSummaryData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummaryData.Location = New System.Drawing.Point(0, 25)
        Me.pnlSummaryData.Name = "pnlSummaryData"
        Me.pnlSummaryData.Size = New System.Drawing.Size(521, 280)
        Me.pnlSummaryData.TabIndex = 2
        '
        'tsSFTLRefData
        '
        Me.tsSFTLRefData.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsSFTLRefData.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslSummaries, Me.ToolStripSeparator4, Me.tsbEvaluate, Me.ToolStripSeparator5, Me.tsbRATA, Me.ToolStripSeparator6, Me.tspbTestSummary, Me.tsbSummaryCancel})
        Me.tsSFTLRefData.Location = New System.Drawing.Point(0, 0)
        Me.tsSFTLRefData.Name = "tsSFTLRefData"
        Me.tsSFTLRefData.Size = New System.Drawing.Size(521, 25)
        Me.tsSFTLRefData.TabIndex = 1
        Me.tsSFTLRefData.Text = "ToolStrip2"
        '
        'tslSummaries
        '
        Me.tslSummaries.AutoSize = False
        Me.tslSummaries.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tslSummaries.Name = "tslSummaries"
        Me.tslSummaries.Size = New System.Drawing.Size(135, 22)
        Me.tslSummaries.Text = "Test Summary Data"
        Me.tslSummaries.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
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
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tsbRATA
        '
        Me.tsbRATA.CheckOnClick = True
        Me.tsbRATA.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbRATA.Image = CType(resources.GetObject("tsbRATA.Image"), System.Drawing.Image)
        Me.tsbRATA.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRATA.Name = "tsbRATA"
        Me.tsbRATA.Size = New System.Drawing.Size(38, 22)
        Me.tsbRATA.Text = "RATA"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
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
        Me.tsbSummaryCancel.Image = CType(resources.GetObject("tsbSummaryCancel.Image"), System.Drawing.Image)
        Me.tsbSummaryCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSummaryCancel.Name = "tsbSummaryCancel"
        Me.tsbSummaryCancel.Size = New System.Drawing.Size(43, 22)
        Me.tsbSummaryCancel.Text = "Cancel"
        '
        'SftlReference1
        '
        Me.SftlReference1.Location = New System.Drawing.Point(3, 3)
        Me.SftlReference1.MonitorPlan = Nothing
        Me.SftlReference1.Name = "SftlReference1"
        Me.SftlReference1.Padding = New System.Windows.Forms.Padding(3)
        Me.SftlReference1.QATestSummaryData = Nothing
        Me.SftlReference1.ReadOnly = False
        Me.SftlReference1.Size = New System.Drawing.Size(464, 283)
        Me.SftlReference1.TabIndex = 0
        '
        'Rata1
        '
        Me.Rata1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Rata1.Location = New System.Drawing.Point(0, 0)
        Me.Rata1.MonitorPlan = Nothing
        Me.Rata1.Name = "Rata1"
        Me.Rata1.Padding = New System.Windows.Forms.Padding(3)
        Me.Rata1.QATestSummaryData = Nothing
        Me.Rata1.ReadOnly = True
        Me.Rata1.Size = New System.Drawing.Size(504, 290)
        Me.Rata1.TabIndex = 1
        '
        'EditorSFTLReference
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "EditorSFTLReference"
        Me.Size = New System.Drawing.Size(521, 442)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlSplitTop.ResumeLayout(False)
        Me.pnlSplitTop.PerformLayout()
        CType(Me.xgcReferences, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsSFTLRefs.ResumeLayout(False)
        Me.tsSFTLRefs.PerformLayout()
        Me.pnlSplitBottom.ResumeLayout(False)
        Me.pnlSplitBottom.PerformLayout()
        Me.pnlSummaryData.ResumeLayout(False)
        Me.tsSFTLRefData.ResumeLayout(False)
        Me.tsSFTLRefData.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlSplitTop As System.Windows.Forms.Panel
    Friend WithEvents pnlSplitBottom As System.Windows.Forms.Panel
    Friend WithEvents tsSFTLRefs As System.Windows.Forms.ToolStrip
    Friend WithEvents tsSFTLRefData As System.Windows.Forms.ToolStrip
    Friend WithEvents tslReferences As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbCreate As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents xgcReferences As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents tspbReferences As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbRefCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tslSummaries As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbEvaluate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbRATA As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tspbTestSummary As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbSummaryCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlSummaryData As System.Windows.Forms.Panel
    Friend WithEvents SftlReference1 As Lantarel.Breeze.UI.Editors.QA.SFTLReference
    Friend WithEvents Rata1 As Lantarel.Breeze.UI.Editors.QA.RATA

End Class
End Namespace
