<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
      Me.IOSSimulationActiveCheckbox = New System.Windows.Forms.CheckBox
      Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
      Me.Label5 = New System.Windows.Forms.Label
      Me.Label4 = New System.Windows.Forms.Label
      Me.Label3 = New System.Windows.Forms.Label
      Me.Label2 = New System.Windows.Forms.Label
      Me.Label1 = New System.Windows.Forms.Label
      Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
      Me.ChannelRow8 = New Lantarel.C6.IOS.Tester.ChannelRow
      Me.ChannelRow7 = New Lantarel.C6.IOS.Tester.ChannelRow
      Me.ChannelRow6 = New Lantarel.C6.IOS.Tester.ChannelRow
      Me.ChannelRow5 = New Lantarel.C6.IOS.Tester.ChannelRow
      Me.ChannelRow4 = New Lantarel.C6.IOS.Tester.ChannelRow
      Me.ChannelRow3 = New Lantarel.C6.IOS.Tester.ChannelRow
      Me.ChannelRow2 = New Lantarel.C6.IOS.Tester.ChannelRow
      Me.ChannelRow1 = New Lantarel.C6.IOS.Tester.ChannelRow
      Me.UpdateChannelRowsTimer = New System.Windows.Forms.Timer(Me.components)
      Me.ASCommSimulationActiveCheckbox = New System.Windows.Forms.CheckBox
      Me.UseQueueRequestDebugTimeoutCheckbox = New System.Windows.Forms.CheckBox
      Me.WriteToAllMCChannelsPanel = New System.Windows.Forms.Panel
      Me.Label7 = New System.Windows.Forms.Label
      Me.WriteToAllMCChannelsButton = New System.Windows.Forms.Button
      Me.WriteToAllMCChannelsMC = New System.Windows.Forms.TextBox
      Me.Label6 = New System.Windows.Forms.Label
      Me.ReadAllDataButton = New System.Windows.Forms.Button
      Me.Panel1 = New System.Windows.Forms.Panel
      Me.WriteZeroToAllChannelsButton = New System.Windows.Forms.Button
      Me.Label9 = New System.Windows.Forms.Label
      Me.TableLayoutPanel1.SuspendLayout()
      Me.TableLayoutPanel2.SuspendLayout()
      Me.WriteToAllMCChannelsPanel.SuspendLayout()
      Me.Panel1.SuspendLayout()
      Me.SuspendLayout()
      '
      'IOSSimulationActiveCheckbox
      '
      Me.IOSSimulationActiveCheckbox.AutoSize = True
      Me.IOSSimulationActiveCheckbox.Location = New System.Drawing.Point(16, 15)
      Me.IOSSimulationActiveCheckbox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
      Me.IOSSimulationActiveCheckbox.Name = "IOSSimulationActiveCheckbox"
      Me.IOSSimulationActiveCheckbox.Size = New System.Drawing.Size(181, 21)
      Me.IOSSimulationActiveCheckbox.TabIndex = 0
      Me.IOSSimulationActiveCheckbox.Text = "Simulate all IOS devices"
      Me.IOSSimulationActiveCheckbox.UseVisualStyleBackColor = True
      '
      'TableLayoutPanel1
      '
      Me.TableLayoutPanel1.ColumnCount = 5
      Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
      Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
      Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
      Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 187.0!))
      Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 113.0!))
      Me.TableLayoutPanel1.Controls.Add(Me.Label5, 4, 0)
      Me.TableLayoutPanel1.Controls.Add(Me.Label4, 3, 0)
      Me.TableLayoutPanel1.Controls.Add(Me.Label3, 2, 0)
      Me.TableLayoutPanel1.Controls.Add(Me.Label2, 1, 0)
      Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
      Me.TableLayoutPanel1.Location = New System.Drawing.Point(4, 4)
      Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
      Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
      Me.TableLayoutPanel1.RowCount = 2
      Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
      Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
      Me.TableLayoutPanel1.Size = New System.Drawing.Size(600, 24)
      Me.TableLayoutPanel1.TabIndex = 1
      '
      'Label5
      '
      Me.Label5.AutoSize = True
      Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label5.Location = New System.Drawing.Point(491, 0)
      Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.Label5.Name = "Label5"
      Me.Label5.Size = New System.Drawing.Size(68, 25)
      Me.Label5.TabIndex = 4
      Me.Label5.Text = "Change Value"
      '
      'Label4
      '
      Me.Label4.AutoSize = True
      Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label4.Location = New System.Drawing.Point(304, 0)
      Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.Label4.Name = "Label4"
      Me.Label4.Size = New System.Drawing.Size(86, 17)
      Me.Label4.TabIndex = 3
      Me.Label4.Text = "Timestamp"
      '
      'Label3
      '
      Me.Label3.AutoSize = True
      Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label3.Location = New System.Drawing.Point(184, 0)
      Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.Label3.Name = "Label3"
      Me.Label3.Size = New System.Drawing.Size(49, 17)
      Me.Label3.TabIndex = 2
      Me.Label3.Text = "Value"
      '
      'Label2
      '
      Me.Label2.AutoSize = True
      Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label2.Location = New System.Drawing.Point(64, 0)
      Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.Label2.Name = "Label2"
      Me.Label2.Size = New System.Drawing.Size(87, 17)
      Me.Label2.TabIndex = 1
      Me.Label2.Text = "Channel ID"
      '
      'Label1
      '
      Me.Label1.AutoSize = True
      Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label1.Location = New System.Drawing.Point(4, 0)
      Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.Label1.Name = "Label1"
      Me.Label1.Size = New System.Drawing.Size(46, 17)
      Me.Label1.TabIndex = 0
      Me.Label1.Text = "Read"
      '
      'TableLayoutPanel2
      '
      Me.TableLayoutPanel2.ColumnCount = 1
      Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
      Me.TableLayoutPanel2.Controls.Add(Me.ChannelRow8, 0, 8)
      Me.TableLayoutPanel2.Controls.Add(Me.ChannelRow7, 0, 7)
      Me.TableLayoutPanel2.Controls.Add(Me.ChannelRow6, 0, 6)
      Me.TableLayoutPanel2.Controls.Add(Me.ChannelRow5, 0, 5)
      Me.TableLayoutPanel2.Controls.Add(Me.ChannelRow4, 0, 4)
      Me.TableLayoutPanel2.Controls.Add(Me.ChannelRow3, 0, 3)
      Me.TableLayoutPanel2.Controls.Add(Me.ChannelRow2, 0, 2)
      Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel1, 0, 0)
      Me.TableLayoutPanel2.Controls.Add(Me.ChannelRow1, 0, 1)
      Me.TableLayoutPanel2.Location = New System.Drawing.Point(16, 66)
      Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
      Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
      Me.TableLayoutPanel2.RowCount = 9
      Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
      Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
      Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
      Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
      Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
      Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
      Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
      Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
      Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
      Me.TableLayoutPanel2.Size = New System.Drawing.Size(617, 340)
      Me.TableLayoutPanel2.TabIndex = 2
      '
      'ChannelRow8
      '
      Me.ChannelRow8.Location = New System.Drawing.Point(5, 310)
      Me.ChannelRow8.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
      Me.ChannelRow8.Name = "ChannelRow8"
      Me.ChannelRow8.Size = New System.Drawing.Size(600, 29)
      Me.ChannelRow8.TabIndex = 9
      '
      'ChannelRow7
      '
      Me.ChannelRow7.Location = New System.Drawing.Point(5, 271)
      Me.ChannelRow7.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
      Me.ChannelRow7.Name = "ChannelRow7"
      Me.ChannelRow7.Size = New System.Drawing.Size(600, 29)
      Me.ChannelRow7.TabIndex = 8
      '
      'ChannelRow6
      '
      Me.ChannelRow6.Location = New System.Drawing.Point(5, 232)
      Me.ChannelRow6.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
      Me.ChannelRow6.Name = "ChannelRow6"
      Me.ChannelRow6.Size = New System.Drawing.Size(600, 29)
      Me.ChannelRow6.TabIndex = 7
      '
      'ChannelRow5
      '
      Me.ChannelRow5.Location = New System.Drawing.Point(5, 193)
      Me.ChannelRow5.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
      Me.ChannelRow5.Name = "ChannelRow5"
      Me.ChannelRow5.Size = New System.Drawing.Size(600, 29)
      Me.ChannelRow5.TabIndex = 7
      '
      'ChannelRow4
      '
      Me.ChannelRow4.Location = New System.Drawing.Point(5, 154)
      Me.ChannelRow4.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
      Me.ChannelRow4.Name = "ChannelRow4"
      Me.ChannelRow4.Size = New System.Drawing.Size(600, 29)
      Me.ChannelRow4.TabIndex = 7
      '
      'ChannelRow3
      '
      Me.ChannelRow3.Location = New System.Drawing.Point(5, 115)
      Me.ChannelRow3.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
      Me.ChannelRow3.Name = "ChannelRow3"
      Me.ChannelRow3.Size = New System.Drawing.Size(600, 29)
      Me.ChannelRow3.TabIndex = 6
      '
      'ChannelRow2
      '
      Me.ChannelRow2.Location = New System.Drawing.Point(5, 76)
      Me.ChannelRow2.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
      Me.ChannelRow2.Name = "ChannelRow2"
      Me.ChannelRow2.Size = New System.Drawing.Size(600, 29)
      Me.ChannelRow2.TabIndex = 6
      '
      'ChannelRow1
      '
      Me.ChannelRow1.Location = New System.Drawing.Point(5, 37)
      Me.ChannelRow1.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
      Me.ChannelRow1.Name = "ChannelRow1"
      Me.ChannelRow1.Size = New System.Drawing.Size(600, 29)
      Me.ChannelRow1.TabIndex = 5
      '
      'UpdateChannelRowsTimer
      '
      Me.UpdateChannelRowsTimer.Enabled = True
      Me.UpdateChannelRowsTimer.Interval = 1000
      '
      'ASCommSimulationActiveCheckbox
      '
      Me.ASCommSimulationActiveCheckbox.AutoSize = True
      Me.ASCommSimulationActiveCheckbox.Location = New System.Drawing.Point(215, 15)
      Me.ASCommSimulationActiveCheckbox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
      Me.ASCommSimulationActiveCheckbox.Name = "ASCommSimulationActiveCheckbox"
      Me.ASCommSimulationActiveCheckbox.Size = New System.Drawing.Size(193, 21)
      Me.ASCommSimulationActiveCheckbox.TabIndex = 3
      Me.ASCommSimulationActiveCheckbox.Text = "ASComm simulation mode"
      Me.ASCommSimulationActiveCheckbox.UseVisualStyleBackColor = True
      '
      'UseQueueRequestDebugTimeoutCheckbox
      '
      Me.UseQueueRequestDebugTimeoutCheckbox.AutoSize = True
      Me.UseQueueRequestDebugTimeoutCheckbox.Location = New System.Drawing.Point(423, 15)
      Me.UseQueueRequestDebugTimeoutCheckbox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
      Me.UseQueueRequestDebugTimeoutCheckbox.Name = "UseQueueRequestDebugTimeoutCheckbox"
      Me.UseQueueRequestDebugTimeoutCheckbox.Size = New System.Drawing.Size(245, 21)
      Me.UseQueueRequestDebugTimeoutCheckbox.TabIndex = 4
      Me.UseQueueRequestDebugTimeoutCheckbox.Text = "Use queue request debug timeout"
      Me.UseQueueRequestDebugTimeoutCheckbox.UseVisualStyleBackColor = True
      '
      'WriteToAllMCChannelsPanel
      '
      Me.WriteToAllMCChannelsPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.WriteToAllMCChannelsPanel.Controls.Add(Me.Label7)
      Me.WriteToAllMCChannelsPanel.Controls.Add(Me.WriteToAllMCChannelsButton)
      Me.WriteToAllMCChannelsPanel.Controls.Add(Me.WriteToAllMCChannelsMC)
      Me.WriteToAllMCChannelsPanel.Controls.Add(Me.Label6)
      Me.WriteToAllMCChannelsPanel.Location = New System.Drawing.Point(643, 127)
      Me.WriteToAllMCChannelsPanel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
      Me.WriteToAllMCChannelsPanel.Name = "WriteToAllMCChannelsPanel"
      Me.WriteToAllMCChannelsPanel.Size = New System.Drawing.Size(205, 107)
      Me.WriteToAllMCChannelsPanel.TabIndex = 5
      '
      'Label7
      '
      Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label7.Location = New System.Drawing.Point(0, 52)
      Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.Label7.Name = "Label7"
      Me.Label7.Size = New System.Drawing.Size(195, 53)
      Me.Label7.TabIndex = 11
      Me.Label7.Text = "Affects all channels with HWAddress ending in 'MC60' or 'MC75'"
      '
      'WriteToAllMCChannelsButton
      '
      Me.WriteToAllMCChannelsButton.Enabled = False
      Me.WriteToAllMCChannelsButton.Location = New System.Drawing.Point(69, 23)
      Me.WriteToAllMCChannelsButton.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
      Me.WriteToAllMCChannelsButton.Name = "WriteToAllMCChannelsButton"
      Me.WriteToAllMCChannelsButton.Size = New System.Drawing.Size(100, 25)
      Me.WriteToAllMCChannelsButton.TabIndex = 10
      Me.WriteToAllMCChannelsButton.Text = "Write"
      Me.WriteToAllMCChannelsButton.UseVisualStyleBackColor = True
      '
      'WriteToAllMCChannelsMC
      '
      Me.WriteToAllMCChannelsMC.Location = New System.Drawing.Point(4, 23)
      Me.WriteToAllMCChannelsMC.Margin = New System.Windows.Forms.Padding(4, 7, 4, 4)
      Me.WriteToAllMCChannelsMC.Name = "WriteToAllMCChannelsMC"
      Me.WriteToAllMCChannelsMC.Size = New System.Drawing.Size(56, 22)
      Me.WriteToAllMCChannelsMC.TabIndex = 1
      Me.WriteToAllMCChannelsMC.Text = "13"
      '
      'Label6
      '
      Me.Label6.AutoSize = True
      Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label6.Location = New System.Drawing.Point(0, 0)
      Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.Label6.Name = "Label6"
      Me.Label6.Size = New System.Drawing.Size(184, 17)
      Me.Label6.TabIndex = 0
      Me.Label6.Text = "Write to all MC channels"
      '
      'ReadAllDataButton
      '
      Me.ReadAllDataButton.Location = New System.Drawing.Point(643, 242)
      Me.ReadAllDataButton.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
      Me.ReadAllDataButton.Name = "ReadAllDataButton"
      Me.ReadAllDataButton.Size = New System.Drawing.Size(205, 25)
      Me.ReadAllDataButton.TabIndex = 11
      Me.ReadAllDataButton.Text = "Get SQL to Read All Data"
      Me.ReadAllDataButton.UseVisualStyleBackColor = True
      '
      'Panel1
      '
      Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.Panel1.Controls.Add(Me.WriteZeroToAllChannelsButton)
      Me.Panel1.Controls.Add(Me.Label9)
      Me.Panel1.Location = New System.Drawing.Point(643, 66)
      Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
      Me.Panel1.Name = "Panel1"
      Me.Panel1.Size = New System.Drawing.Size(205, 53)
      Me.Panel1.TabIndex = 12
      '
      'WriteZeroToAllChannelsButton
      '
      Me.WriteZeroToAllChannelsButton.Enabled = False
      Me.WriteZeroToAllChannelsButton.Location = New System.Drawing.Point(4, 21)
      Me.WriteZeroToAllChannelsButton.Margin = New System.Windows.Forms.Padding(4)
      Me.WriteZeroToAllChannelsButton.Name = "WriteZeroToAllChannelsButton"
      Me.WriteZeroToAllChannelsButton.Size = New System.Drawing.Size(100, 25)
      Me.WriteZeroToAllChannelsButton.TabIndex = 10
      Me.WriteZeroToAllChannelsButton.Text = "Write"
      Me.WriteZeroToAllChannelsButton.UseVisualStyleBackColor = True
      '
      'Label9
      '
      Me.Label9.AutoSize = True
      Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label9.Location = New System.Drawing.Point(0, 0)
      Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.Label9.Name = "Label9"
      Me.Label9.Size = New System.Drawing.Size(194, 17)
      Me.Label9.TabIndex = 0
      Me.Label9.Text = "Write zero to all channels"
      '
      'MainForm
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(861, 421)
      Me.Controls.Add(Me.Panel1)
      Me.Controls.Add(Me.ReadAllDataButton)
      Me.Controls.Add(Me.WriteToAllMCChannelsPanel)
      Me.Controls.Add(Me.UseQueueRequestDebugTimeoutCheckbox)
      Me.Controls.Add(Me.ASCommSimulationActiveCheckbox)
      Me.Controls.Add(Me.TableLayoutPanel2)
      Me.Controls.Add(Me.IOSSimulationActiveCheckbox)
      Me.KeyPreview = True
      Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
      Me.Name = "MainForm"
      Me.Text = "Lantarel.C6.IOS.Test"
      Me.TableLayoutPanel1.ResumeLayout(False)
      Me.TableLayoutPanel1.PerformLayout()
      Me.TableLayoutPanel2.ResumeLayout(False)
      Me.WriteToAllMCChannelsPanel.ResumeLayout(False)
      Me.WriteToAllMCChannelsPanel.PerformLayout()
      Me.Panel1.ResumeLayout(False)
      Me.Panel1.PerformLayout()
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Private WithEvents IOSSimulationActiveCheckbox As System.Windows.Forms.CheckBox
   Private WithEvents Label2 As System.Windows.Forms.Label
   Private WithEvents Label1 As System.Windows.Forms.Label
   Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
   Private WithEvents Label5 As System.Windows.Forms.Label
   Private WithEvents Label4 As System.Windows.Forms.Label
   Private WithEvents Label3 As System.Windows.Forms.Label
   Private WithEvents ChannelRow3 As Lantarel.C6.IOS.Tester.ChannelRow
   Private WithEvents ChannelRow2 As Lantarel.C6.IOS.Tester.ChannelRow
   Private WithEvents ChannelRow1 As Lantarel.C6.IOS.Tester.ChannelRow
   Private WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
   Private WithEvents ChannelRow8 As Lantarel.C6.IOS.Tester.ChannelRow
   Private WithEvents ChannelRow7 As Lantarel.C6.IOS.Tester.ChannelRow
   Private WithEvents ChannelRow6 As Lantarel.C6.IOS.Tester.ChannelRow
   Private WithEvents ChannelRow5 As Lantarel.C6.IOS.Tester.ChannelRow
   Private WithEvents ChannelRow4 As Lantarel.C6.IOS.Tester.ChannelRow
   Private WithEvents UpdateChannelRowsTimer As System.Windows.Forms.Timer
   Friend WithEvents ASCommSimulationActiveCheckbox As System.Windows.Forms.CheckBox
   Friend WithEvents UseQueueRequestDebugTimeoutCheckbox As System.Windows.Forms.CheckBox
   Friend WithEvents WriteToAllMCChannelsPanel As System.Windows.Forms.Panel
   Private WithEvents Label6 As System.Windows.Forms.Label
   Private WithEvents WriteToAllMCChannelsMC As System.Windows.Forms.TextBox
   Private WithEvents WriteToAllMCChannelsButton As System.Windows.Forms.Button
   Private WithEvents Label7 As System.Windows.Forms.Label
   Private WithEvents ReadAllDataButton As System.Windows.Forms.Button
   Friend WithEvents Panel1 As System.Windows.Forms.Panel
   Private WithEvents WriteZeroToAllChannelsButton As System.Windows.Forms.Button
   Private WithEvents Label9 As System.Windows.Forms.Label

End Class
