Namespace Lantarel.Breeze.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmissionsGeneratorUI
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
        Me.buttonStart = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.buttonOpenEmissionsFile = New System.Windows.Forms.Button()
        Me.buttonOpenLogFile = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CreateXMLBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ProgressAndErrorsList = New System.Windows.Forms.RichTextBox()
        Me.chkStopForErrors = New System.Windows.Forms.CheckBox()
        Me.buttonClearMsgs = New System.Windows.Forms.Button()
        Me.txtLogFile = New System.Windows.Forms.TextBox()
        Me.txtEmissionsFile = New System.Windows.Forms.TextBox()
        Me.chkMakeCsvFiles = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'buttonStart
        '
        Me.buttonStart.Image = My.Resources.Resources.media_play_green
        Me.buttonStart.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonStart.Location = New System.Drawing.Point(4, 114)
        Me.buttonStart.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.buttonStart.Name = "buttonStart"
        Me.buttonStart.Size = New System.Drawing.Size(101, 28)
        Me.buttonStart.TabIndex = 0
        Me.buttonStart.Text = "Start"
        Me.buttonStart.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 22)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(133, 17)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Emissions XML File:"
        '
        'buttonOpenEmissionsFile
        '
        Me.buttonOpenEmissionsFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonOpenEmissionsFile.Location = New System.Drawing.Point(527, 16)
        Me.buttonOpenEmissionsFile.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.buttonOpenEmissionsFile.Name = "buttonOpenEmissionsFile"
        Me.buttonOpenEmissionsFile.Size = New System.Drawing.Size(79, 28)
        Me.buttonOpenEmissionsFile.TabIndex = 7
        Me.buttonOpenEmissionsFile.Text = "Open"
        Me.buttonOpenEmissionsFile.UseVisualStyleBackColor = True
        '
        'buttonOpenLogFile
        '
        Me.buttonOpenLogFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonOpenLogFile.Location = New System.Drawing.Point(527, 52)
        Me.buttonOpenLogFile.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.buttonOpenLogFile.Name = "buttonOpenLogFile"
        Me.buttonOpenLogFile.Size = New System.Drawing.Size(79, 28)
        Me.buttonOpenLogFile.TabIndex = 10
        Me.buttonOpenLogFile.Text = "Open"
        Me.buttonOpenLogFile.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 58)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 17)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Log File:"
        '
        'CreateXMLBackgroundWorker
        '
        Me.CreateXMLBackgroundWorker.WorkerReportsProgress = True
        Me.CreateXMLBackgroundWorker.WorkerSupportsCancellation = True
        '
        'buttonCancel
        '
        Me.buttonCancel.Enabled = False
        Me.buttonCancel.Location = New System.Drawing.Point(143, 114)
        Me.buttonCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(100, 28)
        Me.buttonCancel.TabIndex = 1
        Me.buttonCancel.Text = "Cancel"
        Me.buttonCancel.UseVisualStyleBackColor = True
        Me.buttonCancel.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(251, 114)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ProgressBar1.MaximumSize = New System.Drawing.Size(355, 28)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(355, 28)
        Me.ProgressBar1.TabIndex = 2
        Me.ProgressBar1.Visible = False
        '
        'ProgressAndErrorsList
        '
        Me.ProgressAndErrorsList.BackColor = System.Drawing.SystemColors.Window
        Me.ProgressAndErrorsList.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProgressAndErrorsList.Location = New System.Drawing.Point(4, 209)
        Me.ProgressAndErrorsList.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ProgressAndErrorsList.Name = "ProgressAndErrorsList"
        Me.ProgressAndErrorsList.ReadOnly = True
        Me.ProgressAndErrorsList.Size = New System.Drawing.Size(600, 132)
        Me.ProgressAndErrorsList.TabIndex = 4
        Me.ProgressAndErrorsList.Text = ""
        '
        'chkStopForErrors
        '
        Me.chkStopForErrors.AutoSize = True
        Me.chkStopForErrors.Checked = True
        Me.chkStopForErrors.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopForErrors.Location = New System.Drawing.Point(143, 86)
        Me.chkStopForErrors.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkStopForErrors.Name = "chkStopForErrors"
        Me.chkStopForErrors.Size = New System.Drawing.Size(122, 21)
        Me.chkStopForErrors.TabIndex = 11
        Me.chkStopForErrors.Text = "Stop for errors"
        Me.chkStopForErrors.UseVisualStyleBackColor = True
        '
        'buttonClearMsgs
        '
        Me.buttonClearMsgs.Location = New System.Drawing.Point(4, 174)
        Me.buttonClearMsgs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.buttonClearMsgs.Name = "buttonClearMsgs"
        Me.buttonClearMsgs.Size = New System.Drawing.Size(131, 28)
        Me.buttonClearMsgs.TabIndex = 3
        Me.buttonClearMsgs.Text = "Clear Messages"
        Me.buttonClearMsgs.UseVisualStyleBackColor = True
        '
        'txtLogFile
        '
        Me.txtLogFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogFile.Location = New System.Drawing.Point(143, 54)
        Me.txtLogFile.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.ReadOnly = True
        Me.txtLogFile.Size = New System.Drawing.Size(375, 22)
        Me.txtLogFile.TabIndex = 9
        '
        'txtEmissionsFile
        '
        Me.txtEmissionsFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEmissionsFile.Location = New System.Drawing.Point(143, 18)
        Me.txtEmissionsFile.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtEmissionsFile.Name = "txtEmissionsFile"
        Me.txtEmissionsFile.ReadOnly = True
        Me.txtEmissionsFile.Size = New System.Drawing.Size(375, 22)
        Me.txtEmissionsFile.TabIndex = 6
        '
        'chkMakeCsvFiles
        '
        Me.chkMakeCsvFiles.AutoSize = True
        Me.chkMakeCsvFiles.Location = New System.Drawing.Point(361, 86)
        Me.chkMakeCsvFiles.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkMakeCsvFiles.Name = "chkMakeCsvFiles"
        Me.chkMakeCsvFiles.Size = New System.Drawing.Size(144, 21)
        Me.chkMakeCsvFiles.TabIndex = 12
        Me.chkMakeCsvFiles.Text = "Additional log files"
        Me.chkMakeCsvFiles.UseVisualStyleBackColor = True
        Me.chkMakeCsvFiles.Visible = False
        '
        'EmissionsGeneratorUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkMakeCsvFiles)
        Me.Controls.Add(Me.buttonClearMsgs)
        Me.Controls.Add(Me.chkStopForErrors)
        Me.Controls.Add(Me.ProgressAndErrorsList)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonOpenLogFile)
        Me.Controls.Add(Me.txtLogFile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.buttonOpenEmissionsFile)
        Me.Controls.Add(Me.txtEmissionsFile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.buttonStart)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "EmissionsGeneratorUI"
        Me.Size = New System.Drawing.Size(609, 346)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents buttonStart As System.Windows.Forms.Button
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents buttonOpenLogFile As System.Windows.Forms.Button
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents buttonOpenEmissionsFile As System.Windows.Forms.Button
    Private WithEvents CreateXMLBackgroundWorker As System.ComponentModel.BackgroundWorker
    Private WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Private WithEvents ProgressAndErrorsList As System.Windows.Forms.RichTextBox
    Private WithEvents chkStopForErrors As System.Windows.Forms.CheckBox
    Private WithEvents buttonClearMsgs As System.Windows.Forms.Button
    Friend WithEvents txtLogFile As System.Windows.Forms.TextBox
    Friend WithEvents txtEmissionsFile As System.Windows.Forms.TextBox
    Private WithEvents chkMakeCsvFiles As System.Windows.Forms.CheckBox

End Class
End Namespace
