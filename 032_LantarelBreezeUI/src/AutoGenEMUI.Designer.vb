Namespace Lantarel.Breeze.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoGenEMUI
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AutoGenEMUI))
        Me.CreateXMLBackgroundWorker = New System.ComponentModel.BackgroundWorker
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.lblProgress = New System.Windows.Forms.Label
        Me.lblError = New System.Windows.Forms.Label
        Me.lblUnit = New System.Windows.Forms.Label
        Me.CloseWindowTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'CreateXMLBackgroundWorker
        '
        Me.CreateXMLBackgroundWorker.WorkerReportsProgress = True
        Me.CreateXMLBackgroundWorker.WorkerSupportsCancellation = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(35, 59)
        Me.ProgressBar1.MaximumSize = New System.Drawing.Size(266, 23)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(266, 23)
        Me.ProgressBar1.TabIndex = 3
        Me.ProgressBar1.Visible = False
        '
        'buttonCancel
        '
        Me.buttonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancel.Location = New System.Drawing.Point(226, 91)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(75, 23)
        Me.buttonCancel.TabIndex = 4
        Me.buttonCancel.Text = "Cancel"
        Me.buttonCancel.UseVisualStyleBackColor = True
        Me.buttonCancel.Visible = False
        '
        'lblProgress
        '
        Me.lblProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProgress.Location = New System.Drawing.Point(35, 27)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(266, 29)
        Me.lblProgress.TabIndex = 5
        Me.lblProgress.Text = "(progress)"
        Me.lblProgress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblError
        '
        Me.lblError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblError.ForeColor = System.Drawing.Color.Red
        Me.lblError.Location = New System.Drawing.Point(35, 85)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(185, 29)
        Me.lblError.TabIndex = 6
        Me.lblError.Text = "(error)"
        Me.lblError.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblError.Visible = False
        '
        'lblUnit
        '
        Me.lblUnit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnit.Location = New System.Drawing.Point(35, 9)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.Size = New System.Drawing.Size(266, 18)
        Me.lblUnit.TabIndex = 7
        Me.lblUnit.Text = "(unit)"
        '
        'CloseWindowTimer
        '
        Me.CloseWindowTimer.Interval = 1000
        '
        'AutoGenEMUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(338, 120)
        Me.Controls.Add(Me.lblUnit)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "AutoGenEMUI"
        Me.Opacity = 0.7
        Me.Text = "Breeze75"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents CreateXMLBackgroundWorker As System.ComponentModel.BackgroundWorker
    Private WithEvents buttonCancel As System.Windows.Forms.Button
    Private WithEvents lblProgress As System.Windows.Forms.Label
    Private WithEvents lblError As System.Windows.Forms.Label
    Private WithEvents lblUnit As System.Windows.Forms.Label
    Private WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Private WithEvents CloseWindowTimer As System.Windows.Forms.Timer
End Class
End Namespace
