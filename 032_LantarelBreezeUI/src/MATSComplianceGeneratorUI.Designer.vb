Namespace Lantarel.Breeze.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MATSComplianceGeneratorUI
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
        Me.buttonClearMsgs = New System.Windows.Forms.Button()
        Me.chkStopForErrors = New System.Windows.Forms.CheckBox()
        Me.ProgressAndErrorsList = New System.Windows.Forms.RichTextBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.txtLogFile = New System.Windows.Forms.TextBox()
        Me.buttonOpenEmissionsFile = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CreateFileBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.buttonOpenLogFile = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtEmissionsFile = New System.Windows.Forms.TextBox()
        Me.buttonStart = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'buttonClearMsgs
        '
        Me.buttonClearMsgs.Location = New System.Drawing.Point(3, 139)
        Me.buttonClearMsgs.Name = "buttonClearMsgs"
        Me.buttonClearMsgs.Size = New System.Drawing.Size(98, 23)
        Me.buttonClearMsgs.TabIndex = 16
        Me.buttonClearMsgs.Text = "Clear Messages"
        Me.buttonClearMsgs.UseVisualStyleBackColor = True
        '
        'chkStopForErrors
        '
        Me.chkStopForErrors.AutoSize = True
        Me.chkStopForErrors.Checked = True
        Me.chkStopForErrors.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopForErrors.Location = New System.Drawing.Point(107, 68)
        Me.chkStopForErrors.Name = "chkStopForErrors"
        Me.chkStopForErrors.Size = New System.Drawing.Size(92, 17)
        Me.chkStopForErrors.TabIndex = 24
        Me.chkStopForErrors.Text = "Stop for errors"
        Me.chkStopForErrors.UseVisualStyleBackColor = True
        '
        'ProgressAndErrorsList
        '
        Me.ProgressAndErrorsList.BackColor = System.Drawing.SystemColors.Window
        Me.ProgressAndErrorsList.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProgressAndErrorsList.Location = New System.Drawing.Point(3, 168)
        Me.ProgressAndErrorsList.Name = "ProgressAndErrorsList"
        Me.ProgressAndErrorsList.ReadOnly = True
        Me.ProgressAndErrorsList.Size = New System.Drawing.Size(570, 162)
        Me.ProgressAndErrorsList.TabIndex = 17
        Me.ProgressAndErrorsList.Text = ""
        Me.ProgressAndErrorsList.WordWrap = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(188, 91)
        Me.ProgressBar1.MaximumSize = New System.Drawing.Size(266, 23)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(266, 23)
        Me.ProgressBar1.TabIndex = 15
        Me.ProgressBar1.Visible = False
        '
        'buttonCancel
        '
        Me.buttonCancel.Enabled = False
        Me.buttonCancel.Location = New System.Drawing.Point(107, 91)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(75, 23)
        Me.buttonCancel.TabIndex = 14
        Me.buttonCancel.Text = "Cancel"
        Me.buttonCancel.UseVisualStyleBackColor = True
        Me.buttonCancel.Visible = False
        '
        'txtLogFile
        '
        Me.txtLogFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogFile.Location = New System.Drawing.Point(107, 42)
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.ReadOnly = True
        Me.txtLogFile.Size = New System.Drawing.Size(402, 20)
        Me.txtLogFile.TabIndex = 22
        '
        'buttonOpenEmissionsFile
        '
        Me.buttonOpenEmissionsFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonOpenEmissionsFile.Location = New System.Drawing.Point(515, 10)
        Me.buttonOpenEmissionsFile.Name = "buttonOpenEmissionsFile"
        Me.buttonOpenEmissionsFile.Size = New System.Drawing.Size(59, 23)
        Me.buttonOpenEmissionsFile.TabIndex = 20
        Me.buttonOpenEmissionsFile.Text = "Open"
        Me.buttonOpenEmissionsFile.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Compliance File:"
        '
        'CreateFileBackgroundWorker
        '
        Me.CreateFileBackgroundWorker.WorkerReportsProgress = True
        Me.CreateFileBackgroundWorker.WorkerSupportsCancellation = True
        '
        'buttonOpenLogFile
        '
        Me.buttonOpenLogFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonOpenLogFile.Location = New System.Drawing.Point(515, 40)
        Me.buttonOpenLogFile.Name = "buttonOpenLogFile"
        Me.buttonOpenLogFile.Size = New System.Drawing.Size(59, 23)
        Me.buttonOpenLogFile.TabIndex = 23
        Me.buttonOpenLogFile.Text = "Open"
        Me.buttonOpenLogFile.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Log File:"
        '
        'txtEmissionsFile
        '
        Me.txtEmissionsFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEmissionsFile.Location = New System.Drawing.Point(107, 13)
        Me.txtEmissionsFile.Name = "txtEmissionsFile"
        Me.txtEmissionsFile.ReadOnly = True
        Me.txtEmissionsFile.Size = New System.Drawing.Size(402, 20)
        Me.txtEmissionsFile.TabIndex = 19
        '
        'buttonStart
        '
        Me.buttonStart.Image = My.Resources.Resources.media_play_green
        Me.buttonStart.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonStart.Location = New System.Drawing.Point(3, 91)
        Me.buttonStart.Name = "buttonStart"
        Me.buttonStart.Size = New System.Drawing.Size(76, 23)
        Me.buttonStart.TabIndex = 13
        Me.buttonStart.Text = "Start"
        Me.buttonStart.UseVisualStyleBackColor = True
        '
        'MATSComplianceGeneratorUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.buttonClearMsgs)
        Me.Controls.Add(Me.chkStopForErrors)
        Me.Controls.Add(Me.ProgressAndErrorsList)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.txtLogFile)
        Me.Controls.Add(Me.buttonOpenEmissionsFile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.buttonOpenLogFile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtEmissionsFile)
        Me.Controls.Add(Me.buttonStart)
        Me.Name = "MATSComplianceGeneratorUI"
        Me.Size = New System.Drawing.Size(577, 333)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents buttonClearMsgs As System.Windows.Forms.Button
    Private WithEvents chkStopForErrors As System.Windows.Forms.CheckBox
    Private WithEvents ProgressAndErrorsList As System.Windows.Forms.RichTextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Private WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents txtLogFile As System.Windows.Forms.TextBox
    Private WithEvents buttonOpenEmissionsFile As System.Windows.Forms.Button
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents CreateFileBackgroundWorker As System.ComponentModel.BackgroundWorker
    Private WithEvents buttonOpenLogFile As System.Windows.Forms.Button
    Private WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtEmissionsFile As System.Windows.Forms.TextBox
    Private WithEvents buttonStart As System.Windows.Forms.Button

End Class
End Namespace
