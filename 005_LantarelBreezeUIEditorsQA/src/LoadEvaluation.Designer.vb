Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoadEvaluation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoadEvaluation))
        Me.tlpPercentageLayout = New System.Windows.Forms.TableLayoutPanel
        Me.lblHighLoadPercentage = New System.Windows.Forms.Label
        Me.lblMidLoadPercentage = New System.Windows.Forms.Label
        Me.lblLowLoadPercentage = New System.Windows.Forms.Label
        Me.lblMin = New System.Windows.Forms.Label
        Me.lblMax = New System.Windows.Forms.Label
        Me.lbl30 = New System.Windows.Forms.Label
        Me.lbl60 = New System.Windows.Forms.Label
        Me.lblMinValue = New System.Windows.Forms.Label
        Me.lblMaxValue = New System.Windows.Forms.Label
        Me.lbl30Value = New System.Windows.Forms.Label
        Me.lbl60Value = New System.Windows.Forms.Label
        Me.lblOverMax = New System.Windows.Forms.Label
        Me.lblBelowMin = New System.Windows.Forms.Label
        Me.grfLoads = New EvaluationBarGraph
        Me.ttToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpPercentageLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpPercentageLayout
        '
        Me.tlpPercentageLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpPercentageLayout.ColumnCount = 3
        Me.tlpPercentageLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tlpPercentageLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tlpPercentageLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tlpPercentageLayout.Controls.Add(Me.lblHighLoadPercentage, 2, 0)
        Me.tlpPercentageLayout.Controls.Add(Me.lblMidLoadPercentage, 1, 0)
        Me.tlpPercentageLayout.Controls.Add(Me.lblLowLoadPercentage, 0, 0)
        Me.tlpPercentageLayout.Location = New System.Drawing.Point(0, 0)
        Me.tlpPercentageLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpPercentageLayout.Name = "tlpPercentageLayout"
        Me.tlpPercentageLayout.RowCount = 1
        Me.tlpPercentageLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPercentageLayout.Size = New System.Drawing.Size(447, 13)
        Me.tlpPercentageLayout.TabIndex = 0
        '
        'lblHighLoadPercentage
        '
        Me.lblHighLoadPercentage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHighLoadPercentage.Location = New System.Drawing.Point(268, 0)
        Me.lblHighLoadPercentage.Margin = New System.Windows.Forms.Padding(0)
        Me.lblHighLoadPercentage.Name = "lblHighLoadPercentage"
        Me.lblHighLoadPercentage.Size = New System.Drawing.Size(179, 13)
        Me.lblHighLoadPercentage.TabIndex = 2
        Me.lblHighLoadPercentage.Text = "000.0% High Op Load"
        Me.lblHighLoadPercentage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMidLoadPercentage
        '
        Me.lblMidLoadPercentage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMidLoadPercentage.Location = New System.Drawing.Point(134, 0)
        Me.lblMidLoadPercentage.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMidLoadPercentage.Name = "lblMidLoadPercentage"
        Me.lblMidLoadPercentage.Size = New System.Drawing.Size(134, 13)
        Me.lblMidLoadPercentage.TabIndex = 1
        Me.lblMidLoadPercentage.Text = "000.0% Mid Op Load"
        Me.lblMidLoadPercentage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLowLoadPercentage
        '
        Me.lblLowLoadPercentage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLowLoadPercentage.Location = New System.Drawing.Point(0, 0)
        Me.lblLowLoadPercentage.Margin = New System.Windows.Forms.Padding(0)
        Me.lblLowLoadPercentage.Name = "lblLowLoadPercentage"
        Me.lblLowLoadPercentage.Size = New System.Drawing.Size(134, 13)
        Me.lblLowLoadPercentage.TabIndex = 0
        Me.lblLowLoadPercentage.Text = "000.0% Low Op Load"
        Me.lblLowLoadPercentage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMin
        '
        Me.lblMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMin.AutoSize = True
        Me.lblMin.Location = New System.Drawing.Point(0, 335)
        Me.lblMin.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblMin.Name = "lblMin"
        Me.lblMin.Size = New System.Drawing.Size(48, 13)
        Me.lblMin.TabIndex = 2
        Me.lblMin.Text = "Minimum"
        '
        'lblMax
        '
        Me.lblMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMax.AutoSize = True
        Me.lblMax.Location = New System.Drawing.Point(396, 335)
        Me.lblMax.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblMax.Name = "lblMax"
        Me.lblMax.Size = New System.Drawing.Size(51, 13)
        Me.lblMax.TabIndex = 3
        Me.lblMax.Text = "Maximum"
        Me.lblMax.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl30
        '
        Me.lbl30.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lbl30.AutoSize = True
        Me.lbl30.Location = New System.Drawing.Point(125, 335)
        Me.lbl30.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lbl30.Name = "lbl30"
        Me.lbl30.Size = New System.Drawing.Size(27, 13)
        Me.lbl30.TabIndex = 4
        Me.lbl30.Text = "30%"
        Me.lbl30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl60
        '
        Me.lbl60.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lbl60.AutoSize = True
        Me.lbl60.Location = New System.Drawing.Point(266, 335)
        Me.lbl60.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lbl60.Name = "lbl60"
        Me.lbl60.Size = New System.Drawing.Size(27, 13)
        Me.lbl60.TabIndex = 5
        Me.lbl60.Text = "60%"
        Me.lbl60.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMinValue
        '
        Me.lblMinValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMinValue.AutoSize = True
        Me.lblMinValue.Location = New System.Drawing.Point(0, 319)
        Me.lblMinValue.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblMinValue.Name = "lblMinValue"
        Me.lblMinValue.Size = New System.Drawing.Size(46, 13)
        Me.lblMinValue.TabIndex = 6
        Me.lblMinValue.Text = "00000.0"
        '
        'lblMaxValue
        '
        Me.lblMaxValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMaxValue.AutoSize = True
        Me.lblMaxValue.Location = New System.Drawing.Point(401, 319)
        Me.lblMaxValue.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblMaxValue.Name = "lblMaxValue"
        Me.lblMaxValue.Size = New System.Drawing.Size(46, 13)
        Me.lblMaxValue.TabIndex = 7
        Me.lblMaxValue.Text = "00000.0"
        Me.lblMaxValue.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl30Value
        '
        Me.lbl30Value.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lbl30Value.AutoSize = True
        Me.lbl30Value.Location = New System.Drawing.Point(125, 319)
        Me.lbl30Value.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lbl30Value.Name = "lbl30Value"
        Me.lbl30Value.Size = New System.Drawing.Size(46, 13)
        Me.lbl30Value.TabIndex = 8
        Me.lbl30Value.Text = "00000.0"
        Me.lbl30Value.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl60Value
        '
        Me.lbl60Value.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lbl60Value.AutoSize = True
        Me.lbl60Value.Location = New System.Drawing.Point(266, 319)
        Me.lbl60Value.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lbl60Value.Name = "lbl60Value"
        Me.lbl60Value.Size = New System.Drawing.Size(46, 13)
        Me.lbl60Value.TabIndex = 9
        Me.lbl60Value.Text = "00000.0"
        Me.lbl60Value.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOverMax
        '
        Me.lblOverMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOverMax.Image = CType(resources.GetObject("lblOverMax.Image"), System.Drawing.Image)
        Me.lblOverMax.Location = New System.Drawing.Point(428, 348)
        Me.lblOverMax.Name = "lblOverMax"
        Me.lblOverMax.Size = New System.Drawing.Size(16, 16)
        Me.lblOverMax.TabIndex = 11
        '
        'lblBelowMin
        '
        Me.lblBelowMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBelowMin.Image = CType(resources.GetObject("lblBelowMin.Image"), System.Drawing.Image)
        Me.lblBelowMin.Location = New System.Drawing.Point(3, 348)
        Me.lblBelowMin.Name = "lblBelowMin"
        Me.lblBelowMin.Size = New System.Drawing.Size(16, 16)
        Me.lblBelowMin.TabIndex = 10
        '
        'grfLoads
        '
        Me.grfLoads.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grfLoads.Location = New System.Drawing.Point(0, 22)
        Me.grfLoads.Margin = New System.Windows.Forms.Padding(0)
        Me.grfLoads.Name = "grfLoads"
        Me.grfLoads.Size = New System.Drawing.Size(447, 294)
        Me.grfLoads.TabIndex = 1
        '
        'LoadEvaluation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblOverMax)
        Me.Controls.Add(Me.lblBelowMin)
        Me.Controls.Add(Me.lbl60Value)
        Me.Controls.Add(Me.lbl30Value)
        Me.Controls.Add(Me.lblMaxValue)
        Me.Controls.Add(Me.lblMinValue)
        Me.Controls.Add(Me.lbl60)
        Me.Controls.Add(Me.lbl30)
        Me.Controls.Add(Me.lblMax)
        Me.Controls.Add(Me.lblMin)
        Me.Controls.Add(Me.grfLoads)
        Me.Controls.Add(Me.tlpPercentageLayout)
        Me.Name = "LoadEvaluation"
        Me.Size = New System.Drawing.Size(447, 364)
        Me.tlpPercentageLayout.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlpPercentageLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblLowLoadPercentage As System.Windows.Forms.Label
    Friend WithEvents lblHighLoadPercentage As System.Windows.Forms.Label
    Friend WithEvents lblMidLoadPercentage As System.Windows.Forms.Label
    Friend WithEvents grfLoads As Lantarel.Breeze.UI.Editors.QA.EvaluationBarGraph
    Friend WithEvents lblMin As System.Windows.Forms.Label
    Friend WithEvents lblMax As System.Windows.Forms.Label
    Friend WithEvents lbl30 As System.Windows.Forms.Label
    Friend WithEvents lbl60 As System.Windows.Forms.Label
    Friend WithEvents lblMinValue As System.Windows.Forms.Label
    Friend WithEvents lblMaxValue As System.Windows.Forms.Label
    Friend WithEvents lbl30Value As System.Windows.Forms.Label
    Friend WithEvents lbl60Value As System.Windows.Forms.Label
    Friend WithEvents lblOverMax As System.Windows.Forms.Label
    Friend WithEvents lblBelowMin As System.Windows.Forms.Label
    Friend WithEvents ttToolTip As System.Windows.Forms.ToolTip

End Class
End Namespace
