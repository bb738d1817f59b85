Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RangeEvaluation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RangeEvaluation))
        Me.ttToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpPercentageLayout = New System.Windows.Forms.TableLayoutPanel
        Me.lblLessThan20 = New System.Windows.Forms.Label
        Me.lblBetween20And80 = New System.Windows.Forms.Label
        Me.lblGreaterThan80 = New System.Windows.Forms.Label
        Me.grfRangeUsage = New EvaluationBarGraph
        Me.lblMinimumValue = New System.Windows.Forms.Label
        Me.lblMaximumValue = New System.Windows.Forms.Label
        Me.lblLine0PNG = New System.Windows.Forms.Label
        Me.lblLine1PNG = New System.Windows.Forms.Label
        Me.lblLine2PNG = New System.Windows.Forms.Label
        Me.lblLine3PNG = New System.Windows.Forms.Label
        Me.lbl20Percent = New System.Windows.Forms.Label
        Me.lbl80Percent = New System.Windows.Forms.Label
        Me.lblLine0Info = New System.Windows.Forms.Label
        Me.lblLine1Info = New System.Windows.Forms.Label
        Me.lblLine2Info = New System.Windows.Forms.Label
        Me.lblLine3Info = New System.Windows.Forms.Label
        Me.lbl0Percent = New System.Windows.Forms.Label
        Me.lblFullRange = New System.Windows.Forms.Label
        Me.lbl20PercentValue = New System.Windows.Forms.Label
        Me.lbl80PercentValue = New System.Windows.Forms.Label
        Me.lblLine4Info = New System.Windows.Forms.Label
        Me.lblLine4PNG = New System.Windows.Forms.Label
        Me.tlpPercentageLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpPercentageLayout
        '
        Me.tlpPercentageLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpPercentageLayout.ColumnCount = 3
        Me.tlpPercentageLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpPercentageLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpPercentageLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpPercentageLayout.Controls.Add(Me.lblLessThan20, 0, 0)
        Me.tlpPercentageLayout.Controls.Add(Me.lblBetween20And80, 1, 0)
        Me.tlpPercentageLayout.Controls.Add(Me.lblGreaterThan80, 2, 0)
        Me.tlpPercentageLayout.Location = New System.Drawing.Point(0, 0)
        Me.tlpPercentageLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpPercentageLayout.Name = "tlpPercentageLayout"
        Me.tlpPercentageLayout.RowCount = 1
        Me.tlpPercentageLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPercentageLayout.Size = New System.Drawing.Size(474, 19)
        Me.tlpPercentageLayout.TabIndex = 0
        '
        'lblLessThan20
        '
        Me.lblLessThan20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLessThan20.Location = New System.Drawing.Point(0, 0)
        Me.lblLessThan20.Margin = New System.Windows.Forms.Padding(0)
        Me.lblLessThan20.Name = "lblLessThan20"
        Me.lblLessThan20.Size = New System.Drawing.Size(118, 19)
        Me.lblLessThan20.TabIndex = 0
        Me.lblLessThan20.Text = "000.0%"
        Me.lblLessThan20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBetween20And80
        '
        Me.lblBetween20And80.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBetween20And80.Location = New System.Drawing.Point(118, 0)
        Me.lblBetween20And80.Margin = New System.Windows.Forms.Padding(0)
        Me.lblBetween20And80.Name = "lblBetween20And80"
        Me.lblBetween20And80.Size = New System.Drawing.Size(237, 19)
        Me.lblBetween20And80.TabIndex = 1
        Me.lblBetween20And80.Text = "000.0%"
        Me.lblBetween20And80.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGreaterThan80
        '
        Me.lblGreaterThan80.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblGreaterThan80.Location = New System.Drawing.Point(355, 0)
        Me.lblGreaterThan80.Margin = New System.Windows.Forms.Padding(0)
        Me.lblGreaterThan80.Name = "lblGreaterThan80"
        Me.lblGreaterThan80.Size = New System.Drawing.Size(119, 19)
        Me.lblGreaterThan80.TabIndex = 2
        Me.lblGreaterThan80.Text = "000.0%"
        Me.lblGreaterThan80.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grfRangeUsage
        '
        Me.grfRangeUsage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grfRangeUsage.Location = New System.Drawing.Point(0, 23)
        Me.grfRangeUsage.Margin = New System.Windows.Forms.Padding(0)
        Me.grfRangeUsage.Name = "grfRangeUsage"
        Me.grfRangeUsage.Size = New System.Drawing.Size(474, 236)
        Me.grfRangeUsage.TabIndex = 1
        '
        'lblMinimumValue
        '
        Me.lblMinimumValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMinimumValue.AutoSize = True
        Me.lblMinimumValue.Location = New System.Drawing.Point(0, 259)
        Me.lblMinimumValue.Name = "lblMinimumValue"
        Me.lblMinimumValue.Size = New System.Drawing.Size(55, 13)
        Me.lblMinimumValue.TabIndex = 2
        Me.lblMinimumValue.Text = "00000000"
        '
        'lblMaximumValue
        '
        Me.lblMaximumValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMaximumValue.AutoSize = True
        Me.lblMaximumValue.Location = New System.Drawing.Point(416, 259)
        Me.lblMaximumValue.Name = "lblMaximumValue"
        Me.lblMaximumValue.Size = New System.Drawing.Size(55, 13)
        Me.lblMaximumValue.TabIndex = 3
        Me.lblMaximumValue.Text = "00000000"
        '
        'lblLine0PNG
        '
        Me.lblLine0PNG.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine0PNG.Image = CType(resources.GetObject("lblLine0PNG.Image"), System.Drawing.Image)
        Me.lblLine0PNG.Location = New System.Drawing.Point(0, 289)
        Me.lblLine0PNG.Margin = New System.Windows.Forms.Padding(0)
        Me.lblLine0PNG.Name = "lblLine0PNG"
        Me.lblLine0PNG.Size = New System.Drawing.Size(16, 16)
        Me.lblLine0PNG.TabIndex = 4
        '
        'lblLine1PNG
        '
        Me.lblLine1PNG.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine1PNG.Image = CType(resources.GetObject("lblLine1PNG.Image"), System.Drawing.Image)
        Me.lblLine1PNG.Location = New System.Drawing.Point(0, 305)
        Me.lblLine1PNG.Name = "lblLine1PNG"
        Me.lblLine1PNG.Size = New System.Drawing.Size(16, 16)
        Me.lblLine1PNG.TabIndex = 5
        '
        'lblLine2PNG
        '
        Me.lblLine2PNG.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine2PNG.Image = CType(resources.GetObject("lblLine2PNG.Image"), System.Drawing.Image)
        Me.lblLine2PNG.Location = New System.Drawing.Point(0, 321)
        Me.lblLine2PNG.Name = "lblLine2PNG"
        Me.lblLine2PNG.Size = New System.Drawing.Size(16, 16)
        Me.lblLine2PNG.TabIndex = 6
        '
        'lblLine3PNG
        '
        Me.lblLine3PNG.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine3PNG.Image = CType(resources.GetObject("lblLine3PNG.Image"), System.Drawing.Image)
        Me.lblLine3PNG.Location = New System.Drawing.Point(0, 337)
        Me.lblLine3PNG.Name = "lblLine3PNG"
        Me.lblLine3PNG.Size = New System.Drawing.Size(16, 16)
        Me.lblLine3PNG.TabIndex = 7
        '
        'lbl20Percent
        '
        Me.lbl20Percent.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lbl20Percent.AutoSize = True
        Me.lbl20Percent.Location = New System.Drawing.Point(141, 272)
        Me.lbl20Percent.Name = "lbl20Percent"
        Me.lbl20Percent.Size = New System.Drawing.Size(27, 13)
        Me.lbl20Percent.TabIndex = 8
        Me.lbl20Percent.Text = "20%"
        '
        'lbl80Percent
        '
        Me.lbl80Percent.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lbl80Percent.AutoSize = True
        Me.lbl80Percent.Location = New System.Drawing.Point(276, 272)
        Me.lbl80Percent.Name = "lbl80Percent"
        Me.lbl80Percent.Size = New System.Drawing.Size(27, 13)
        Me.lbl80Percent.TabIndex = 9
        Me.lbl80Percent.Text = "80%"
        '
        'lblLine0Info
        '
        Me.lblLine0Info.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine0Info.AutoSize = True
        Me.lblLine0Info.Location = New System.Drawing.Point(19, 290)
        Me.lblLine0Info.Name = "lblLine0Info"
        Me.lblLine0Info.Size = New System.Drawing.Size(173, 13)
        Me.lblLine0Info.TabIndex = 10
        Me.lblLine0Info.Text = "0000 Hour(s) over instrument range"
        '
        'lblLine1Info
        '
        Me.lblLine1Info.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine1Info.AutoSize = True
        Me.lblLine1Info.Location = New System.Drawing.Point(19, 306)
        Me.lblLine1Info.Name = "lblLine1Info"
        Me.lblLine1Info.Size = New System.Drawing.Size(145, 13)
        Me.lblLine1Info.TabIndex = 11
        Me.lblLine1Info.Text = "0000 Hour(s) over MPC/MPF"
        '
        'lblLine2Info
        '
        Me.lblLine2Info.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine2Info.AutoSize = True
        Me.lblLine2Info.Location = New System.Drawing.Point(19, 322)
        Me.lblLine2Info.Name = "lblLine2Info"
        Me.lblLine2Info.Size = New System.Drawing.Size(156, 13)
        Me.lblLine2Info.TabIndex = 12
        Me.lblLine2Info.Text = "0000 Hour(s) marked over MEC"
        '
        'lblLine3Info
        '
        Me.lblLine3Info.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine3Info.AutoSize = True
        Me.lblLine3Info.Location = New System.Drawing.Point(19, 338)
        Me.lblLine3Info.Name = "lblLine3Info"
        Me.lblLine3Info.Size = New System.Drawing.Size(218, 13)
        Me.lblLine3Info.TabIndex = 13
        Me.lblLine3Info.Text = "0000 Hour(s) marked with 200% replacement"
        '
        'lbl0Percent
        '
        Me.lbl0Percent.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl0Percent.AutoSize = True
        Me.lbl0Percent.Location = New System.Drawing.Point(0, 272)
        Me.lbl0Percent.Name = "lbl0Percent"
        Me.lbl0Percent.Size = New System.Drawing.Size(21, 13)
        Me.lbl0Percent.TabIndex = 14
        Me.lbl0Percent.Text = "0%"
        '
        'lblFullRange
        '
        Me.lblFullRange.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFullRange.AutoSize = True
        Me.lblFullRange.Location = New System.Drawing.Point(438, 272)
        Me.lblFullRange.Name = "lblFullRange"
        Me.lblFullRange.Size = New System.Drawing.Size(33, 13)
        Me.lblFullRange.TabIndex = 15
        Me.lblFullRange.Text = "100%"
        '
        'lbl20PercentValue
        '
        Me.lbl20PercentValue.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lbl20PercentValue.AutoSize = True
        Me.lbl20PercentValue.Location = New System.Drawing.Point(126, 259)
        Me.lbl20PercentValue.Name = "lbl20PercentValue"
        Me.lbl20PercentValue.Size = New System.Drawing.Size(55, 13)
        Me.lbl20PercentValue.TabIndex = 16
        Me.lbl20PercentValue.Text = "00000000"
        '
        'lbl80PercentValue
        '
        Me.lbl80PercentValue.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lbl80PercentValue.AutoSize = True
        Me.lbl80PercentValue.Location = New System.Drawing.Point(257, 259)
        Me.lbl80PercentValue.Name = "lbl80PercentValue"
        Me.lbl80PercentValue.Size = New System.Drawing.Size(55, 13)
        Me.lbl80PercentValue.TabIndex = 17
        Me.lbl80PercentValue.Text = "00000000"
        '
        'lblLine4Info
        '
        Me.lblLine4Info.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine4Info.AutoSize = True
        Me.lblLine4Info.Location = New System.Drawing.Point(19, 354)
        Me.lblLine4Info.Name = "lblLine4Info"
        Me.lblLine4Info.Size = New System.Drawing.Size(100, 13)
        Me.lblLine4Info.TabIndex = 19
        Me.lblLine4Info.Text = "0000 Invalid hour(s)"
        '
        'lblLine4PNG
        '
        Me.lblLine4PNG.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine4PNG.Image = CType(resources.GetObject("lblLine4PNG.Image"), System.Drawing.Image)
        Me.lblLine4PNG.Location = New System.Drawing.Point(0, 353)
        Me.lblLine4PNG.Name = "lblLine4PNG"
        Me.lblLine4PNG.Size = New System.Drawing.Size(16, 16)
        Me.lblLine4PNG.TabIndex = 18
        '
        'RangeEvaluation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblLine4Info)
        Me.Controls.Add(Me.lblLine4PNG)
        Me.Controls.Add(Me.lbl80PercentValue)
        Me.Controls.Add(Me.lbl20PercentValue)
        Me.Controls.Add(Me.lblFullRange)
        Me.Controls.Add(Me.lbl0Percent)
        Me.Controls.Add(Me.lblLine3Info)
        Me.Controls.Add(Me.lblLine2Info)
        Me.Controls.Add(Me.lblLine1Info)
        Me.Controls.Add(Me.lblLine0Info)
        Me.Controls.Add(Me.lbl80Percent)
        Me.Controls.Add(Me.lbl20Percent)
        Me.Controls.Add(Me.lblLine3PNG)
        Me.Controls.Add(Me.lblLine2PNG)
        Me.Controls.Add(Me.lblLine1PNG)
        Me.Controls.Add(Me.lblLine0PNG)
        Me.Controls.Add(Me.lblMaximumValue)
        Me.Controls.Add(Me.lblMinimumValue)
        Me.Controls.Add(Me.grfRangeUsage)
        Me.Controls.Add(Me.tlpPercentageLayout)
        Me.Name = "RangeEvaluation"
        Me.Size = New System.Drawing.Size(474, 371)
        Me.tlpPercentageLayout.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ttToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents tlpPercentageLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblLessThan20 As System.Windows.Forms.Label
    Friend WithEvents lblBetween20And80 As System.Windows.Forms.Label
    Friend WithEvents lblGreaterThan80 As System.Windows.Forms.Label
    Friend WithEvents grfRangeUsage As Lantarel.Breeze.UI.Editors.QA.EvaluationBarGraph
    Friend WithEvents lblMinimumValue As System.Windows.Forms.Label
    Friend WithEvents lblMaximumValue As System.Windows.Forms.Label
    Friend WithEvents lblLine0PNG As System.Windows.Forms.Label
    Friend WithEvents lblLine1PNG As System.Windows.Forms.Label
    Friend WithEvents lblLine2PNG As System.Windows.Forms.Label
    Friend WithEvents lblLine3PNG As System.Windows.Forms.Label
    Friend WithEvents lbl20Percent As System.Windows.Forms.Label
    Friend WithEvents lbl80Percent As System.Windows.Forms.Label
    Friend WithEvents lblLine0Info As System.Windows.Forms.Label
    Friend WithEvents lblLine1Info As System.Windows.Forms.Label
    Friend WithEvents lblLine2Info As System.Windows.Forms.Label
    Friend WithEvents lblLine3Info As System.Windows.Forms.Label
    Friend WithEvents lbl0Percent As System.Windows.Forms.Label
    Friend WithEvents lblFullRange As System.Windows.Forms.Label
    Friend WithEvents lbl20PercentValue As System.Windows.Forms.Label
    Friend WithEvents lbl80PercentValue As System.Windows.Forms.Label
    Friend WithEvents lblLine4Info As System.Windows.Forms.Label
    Friend WithEvents lblLine4PNG As System.Windows.Forms.Label

End Class
End Namespace
