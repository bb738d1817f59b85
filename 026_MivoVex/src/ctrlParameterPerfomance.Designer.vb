<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlParameterPerfomance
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbReportSheet = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbAttachmentSheet = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Report Sheet:"
        '
        'cmbReportSheet
        '
        Me.cmbReportSheet.FormattingEnabled = True
        Me.cmbReportSheet.Location = New System.Drawing.Point(112, 10)
        Me.cmbReportSheet.Name = "cmbReportSheet"
        Me.cmbReportSheet.Size = New System.Drawing.Size(217, 21)
        Me.cmbReportSheet.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(101, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Attachement Sheet:"
        '
        'cmbAttachmentSheet
        '
        Me.cmbAttachmentSheet.FormattingEnabled = True
        Me.cmbAttachmentSheet.Location = New System.Drawing.Point(112, 37)
        Me.cmbAttachmentSheet.Name = "cmbAttachmentSheet"
        Me.cmbAttachmentSheet.Size = New System.Drawing.Size(217, 21)
        Me.cmbAttachmentSheet.TabIndex = 3
        '
        'ctrlParameterPerfomance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmbAttachmentSheet)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbReportSheet)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ctrlParameterPerfomance"
        Me.Size = New System.Drawing.Size(338, 207)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbReportSheet As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbAttachmentSheet As System.Windows.Forms.ComboBox

End Class
