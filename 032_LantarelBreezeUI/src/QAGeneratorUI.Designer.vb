Namespace Lantarel.Breeze.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QAGeneratorUI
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
        Me.CreateXMLBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.fraQATests = New System.Windows.Forms.GroupBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.xgcQATests = New Xceed.Grid.GridControl()
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow()
        Me.cmdSelectAll = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtLogFile = New System.Windows.Forms.TextBox()
        Me.txtQAFile = New System.Windows.Forms.TextBox()
        Me.cmdOpenLogFile = New System.Windows.Forms.Button()
        Me.cmdOpenQAFile = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ProgressAndErrorsList = New System.Windows.Forms.RichTextBox()
        Me.cmdClearMsgs = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.chkStopForErrors = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.fraQATests.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.xgcQATests, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'CreateXMLBackgroundWorker
        '
        Me.CreateXMLBackgroundWorker.WorkerReportsProgress = True
        Me.CreateXMLBackgroundWorker.WorkerSupportsCancellation = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.fraQATests, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 66.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 35.77465!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 64.22535!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(330, 421)
        Me.TableLayoutPanel1.TabIndex = 13
        '
        'fraQATests
        '
        Me.fraQATests.Controls.Add(Me.Panel3)
        Me.fraQATests.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraQATests.Location = New System.Drawing.Point(3, 69)
        Me.fraQATests.Name = "fraQATests"
        Me.fraQATests.Size = New System.Drawing.Size(324, 121)
        Me.fraQATests.TabIndex = 7
        Me.fraQATests.TabStop = False
        Me.fraQATests.Text = "QA/Cert Data To Export:"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.xgcQATests)
        Me.Panel3.Controls.Add(Me.cmdSelectAll)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(3, 16)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(318, 102)
        Me.Panel3.TabIndex = 0
        '
        'xgcQATests
        '
        Me.xgcQATests.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.xgcQATests.DataRowTemplate = Me.dataRowTemplate1
        Me.xgcQATests.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.xgcQATests.Location = New System.Drawing.Point(0, 3)
        Me.xgcQATests.Name = "xgcQATests"
        Me.xgcQATests.Size = New System.Drawing.Size(233, 96)
        Me.xgcQATests.TabIndex = 4
        '
        'cmdSelectAll
        '
        Me.cmdSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectAll.Location = New System.Drawing.Point(239, 74)
        Me.cmdSelectAll.Name = "cmdSelectAll"
        Me.cmdSelectAll.Size = New System.Drawing.Size(76, 25)
        Me.cmdSelectAll.TabIndex = 3
        Me.cmdSelectAll.Text = "Select All"
        Me.cmdSelectAll.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtLogFile)
        Me.Panel1.Controls.Add(Me.txtQAFile)
        Me.Panel1.Controls.Add(Me.cmdOpenLogFile)
        Me.Panel1.Controls.Add(Me.cmdOpenQAFile)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(324, 60)
        Me.Panel1.TabIndex = 0
        '
        'txtLogFile
        '
        Me.txtLogFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogFile.Location = New System.Drawing.Point(99, 34)
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.ReadOnly = True
        Me.txtLogFile.Size = New System.Drawing.Size(157, 20)
        Me.txtLogFile.TabIndex = 17
        '
        'txtQAFile
        '
        Me.txtQAFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQAFile.Location = New System.Drawing.Point(99, 9)
        Me.txtQAFile.Name = "txtQAFile"
        Me.txtQAFile.ReadOnly = True
        Me.txtQAFile.Size = New System.Drawing.Size(157, 20)
        Me.txtQAFile.TabIndex = 16
        '
        'cmdOpenLogFile
        '
        Me.cmdOpenLogFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpenLogFile.Location = New System.Drawing.Point(262, 32)
        Me.cmdOpenLogFile.Name = "cmdOpenLogFile"
        Me.cmdOpenLogFile.Size = New System.Drawing.Size(59, 23)
        Me.cmdOpenLogFile.TabIndex = 11
        Me.cmdOpenLogFile.Text = "Open"
        Me.cmdOpenLogFile.UseVisualStyleBackColor = True
        '
        'cmdOpenQAFile
        '
        Me.cmdOpenQAFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpenQAFile.Location = New System.Drawing.Point(262, 7)
        Me.cmdOpenQAFile.Name = "cmdOpenQAFile"
        Me.cmdOpenQAFile.Size = New System.Drawing.Size(59, 23)
        Me.cmdOpenQAFile.TabIndex = 10
        Me.cmdOpenQAFile.Text = "Open"
        Me.cmdOpenQAFile.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Log File:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "QA/Cert XML File:"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ProgressAndErrorsList)
        Me.Panel2.Controls.Add(Me.cmdClearMsgs)
        Me.Panel2.Controls.Add(Me.cmdCancel)
        Me.Panel2.Controls.Add(Me.cmdStart)
        Me.Panel2.Controls.Add(Me.ProgressBar1)
        Me.Panel2.Controls.Add(Me.chkStopForErrors)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(3, 196)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(324, 222)
        Me.Panel2.TabIndex = 8
        '
        'ProgressAndErrorsList
        '
        Me.ProgressAndErrorsList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressAndErrorsList.BackColor = System.Drawing.SystemColors.Window
        Me.ProgressAndErrorsList.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProgressAndErrorsList.Location = New System.Drawing.Point(7, 86)
        Me.ProgressAndErrorsList.Name = "ProgressAndErrorsList"
        Me.ProgressAndErrorsList.ReadOnly = True
        Me.ProgressAndErrorsList.Size = New System.Drawing.Size(314, 133)
        Me.ProgressAndErrorsList.TabIndex = 18
        Me.ProgressAndErrorsList.Text = ""
        Me.ProgressAndErrorsList.WordWrap = False
        '
        'cmdClearMsgs
        '
        Me.cmdClearMsgs.Location = New System.Drawing.Point(6, 57)
        Me.cmdClearMsgs.Name = "cmdClearMsgs"
        Me.cmdClearMsgs.Size = New System.Drawing.Size(98, 23)
        Me.cmdClearMsgs.TabIndex = 17
        Me.cmdClearMsgs.Text = "Clear Messages"
        Me.cmdClearMsgs.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(103, 28)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 23)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.Visible = False
        '
        'cmdStart
        '
        Me.cmdStart.Image = My.Resources.Resources.media_play_green
        Me.cmdStart.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdStart.Location = New System.Drawing.Point(7, 28)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(76, 23)
        Me.cmdStart.TabIndex = 15
        Me.cmdStart.Text = "Start"
        Me.cmdStart.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(184, 28)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(137, 23)
        Me.ProgressBar1.TabIndex = 14
        Me.ProgressBar1.Visible = False
        '
        'chkStopForErrors
        '
        Me.chkStopForErrors.AutoSize = True
        Me.chkStopForErrors.Checked = True
        Me.chkStopForErrors.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopForErrors.Location = New System.Drawing.Point(103, 5)
        Me.chkStopForErrors.Name = "chkStopForErrors"
        Me.chkStopForErrors.Size = New System.Drawing.Size(92, 17)
        Me.chkStopForErrors.TabIndex = 13
        Me.chkStopForErrors.Text = "Stop for errors"
        Me.chkStopForErrors.UseVisualStyleBackColor = True
        '
        'QAGeneratorUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "QAGeneratorUI"
        Me.Size = New System.Drawing.Size(330, 421)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.fraQATests.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.xgcQATests, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CreateXMLBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents fraQATests As System.Windows.Forms.GroupBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdOpenLogFile As System.Windows.Forms.Button
    Friend WithEvents cmdOpenQAFile As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Private WithEvents ProgressAndErrorsList As System.Windows.Forms.RichTextBox
    Private WithEvents cmdClearMsgs As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents chkStopForErrors As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents xgcQATests As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents cmdSelectAll As System.Windows.Forms.Button
    Friend WithEvents txtLogFile As System.Windows.Forms.TextBox
    Friend WithEvents txtQAFile As System.Windows.Forms.TextBox

End Class
End Namespace
