<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProgress))
        Me.lblStep = New System.Windows.Forms.Label
        Me.prgStep = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'lblStep
        '
        Me.lblStep.Location = New System.Drawing.Point(2, 9)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(348, 19)
        Me.lblStep.TabIndex = 0
        Me.lblStep.Text = "Processing..."
        Me.lblStep.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'prgStep
        '
        Me.prgStep.Location = New System.Drawing.Point(5, 31)
        Me.prgStep.Name = "prgStep"
        Me.prgStep.Size = New System.Drawing.Size(345, 20)
        Me.prgStep.TabIndex = 1
        '
        'frmProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(355, 68)
        Me.ControlBox = False
        Me.Controls.Add(Me.prgStep)
        Me.Controls.Add(Me.lblStep)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmProgress"
        Me.Text = "Processing PADEP EDR"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents prgStep As System.Windows.Forms.ProgressBar
End Class
