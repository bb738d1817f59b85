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
        Me.groupBox1 = New System.Windows.Forms.GroupBox()
        Me.comboBoxDeviceModel = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.textBoxDeviceConnectionTimeout = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.label12 = New System.Windows.Forms.Label()
        Me.textBoxDeviceTransactionTimeout = New System.Windows.Forms.TextBox()
        Me.label11 = New System.Windows.Forms.Label()
        Me.textBoxDeviceRoutePath = New System.Windows.Forms.TextBox()
        Me.label7 = New System.Windows.Forms.Label()
        Me.groupBox7 = New System.Windows.Forms.GroupBox()
        Me.buttonItemAsyncWrite = New System.Windows.Forms.Button()
        Me.buttonItemSyncWrite = New System.Windows.Forms.Button()
        Me.buttonItemAsyncRead = New System.Windows.Forms.Button()
        Me.buttonItemSyncRead = New System.Windows.Forms.Button()
        Me.textBoxItemWrite = New System.Windows.Forms.TextBox()
        Me.textBoxItemRead = New System.Windows.Forms.TextBox()
        Me.groupBox8 = New System.Windows.Forms.GroupBox()
        Me.comboBoxItemHWDataType = New System.Windows.Forms.ComboBox()
        Me.label19 = New System.Windows.Forms.Label()
        Me.textBoxItemStringLength = New System.Windows.Forms.TextBox()
        Me.label16 = New System.Windows.Forms.Label()
        Me.textBoxItemElements = New System.Windows.Forms.TextBox()
        Me.label20 = New System.Windows.Forms.Label()
        Me.textBoxItemHWTagName = New System.Windows.Forms.TextBox()
        Me.label22 = New System.Windows.Forms.Label()
        Me.listBoxMessage = New System.Windows.Forms.ListBox()
        Me.buttonClearEventViewer = New System.Windows.Forms.Button()
        Me.groupBox1.SuspendLayout()
        Me.groupBox7.SuspendLayout()
        Me.groupBox8.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupBox1
        '
        Me.groupBox1.Controls.Add(Me.comboBoxDeviceModel)
        Me.groupBox1.Controls.Add(Me.Label1)
        Me.groupBox1.Controls.Add(Me.Label3)
        Me.groupBox1.Controls.Add(Me.textBoxDeviceConnectionTimeout)
        Me.groupBox1.Controls.Add(Me.Label6)
        Me.groupBox1.Controls.Add(Me.label12)
        Me.groupBox1.Controls.Add(Me.textBoxDeviceTransactionTimeout)
        Me.groupBox1.Controls.Add(Me.label11)
        Me.groupBox1.Controls.Add(Me.textBoxDeviceRoutePath)
        Me.groupBox1.Controls.Add(Me.label7)
        Me.groupBox1.Location = New System.Drawing.Point(12, 12)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(745, 80)
        Me.groupBox1.TabIndex = 115
        Me.groupBox1.TabStop = False
        Me.groupBox1.Text = "Device"
        '
        'comboBoxDeviceModel
        '
        Me.comboBoxDeviceModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxDeviceModel.FormattingEnabled = True
        Me.comboBoxDeviceModel.Location = New System.Drawing.Point(117, 48)
        Me.comboBoxDeviceModel.Name = "comboBoxDeviceModel"
        Me.comboBoxDeviceModel.Size = New System.Drawing.Size(141, 21)
        Me.comboBoxDeviceModel.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(75, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 109
        Me.Label1.Text = "Model"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(466, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 13)
        Me.Label3.TabIndex = 105
        Me.Label3.Text = "mSec"
        '
        'textBoxDeviceConnectionTimeout
        '
        Me.textBoxDeviceConnectionTimeout.Location = New System.Drawing.Point(408, 48)
        Me.textBoxDeviceConnectionTimeout.Name = "textBoxDeviceConnectionTimeout"
        Me.textBoxDeviceConnectionTimeout.Size = New System.Drawing.Size(55, 20)
        Me.textBoxDeviceConnectionTimeout.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(301, 51)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(102, 13)
        Me.Label6.TabIndex = 104
        Me.Label6.Text = "Connection Timeout"
        '
        'label12
        '
        Me.label12.AutoSize = True
        Me.label12.Location = New System.Drawing.Point(466, 25)
        Me.label12.Name = "label12"
        Me.label12.Size = New System.Drawing.Size(34, 13)
        Me.label12.TabIndex = 17
        Me.label12.Text = "mSec"
        '
        'textBoxDeviceTransactionTimeout
        '
        Me.textBoxDeviceTransactionTimeout.Location = New System.Drawing.Point(408, 22)
        Me.textBoxDeviceTransactionTimeout.Name = "textBoxDeviceTransactionTimeout"
        Me.textBoxDeviceTransactionTimeout.Size = New System.Drawing.Size(55, 20)
        Me.textBoxDeviceTransactionTimeout.TabIndex = 3
        '
        'label11
        '
        Me.label11.AutoSize = True
        Me.label11.Location = New System.Drawing.Point(301, 25)
        Me.label11.Name = "label11"
        Me.label11.Size = New System.Drawing.Size(104, 13)
        Me.label11.TabIndex = 15
        Me.label11.Text = "Transaction Timeout"
        '
        'textBoxDeviceRoutePath
        '
        Me.textBoxDeviceRoutePath.Location = New System.Drawing.Point(117, 22)
        Me.textBoxDeviceRoutePath.Name = "textBoxDeviceRoutePath"
        Me.textBoxDeviceRoutePath.Size = New System.Drawing.Size(141, 20)
        Me.textBoxDeviceRoutePath.TabIndex = 2
        '
        'label7
        '
        Me.label7.AutoSize = True
        Me.label7.Location = New System.Drawing.Point(48, 25)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(63, 13)
        Me.label7.TabIndex = 7
        Me.label7.Text = "Route/Path"
        '
        'groupBox7
        '
        Me.groupBox7.Controls.Add(Me.buttonItemAsyncWrite)
        Me.groupBox7.Controls.Add(Me.buttonItemSyncWrite)
        Me.groupBox7.Controls.Add(Me.buttonItemAsyncRead)
        Me.groupBox7.Controls.Add(Me.buttonItemSyncRead)
        Me.groupBox7.Controls.Add(Me.textBoxItemWrite)
        Me.groupBox7.Controls.Add(Me.textBoxItemRead)
        Me.groupBox7.Controls.Add(Me.groupBox8)
        Me.groupBox7.Controls.Add(Me.textBoxItemElements)
        Me.groupBox7.Controls.Add(Me.label20)
        Me.groupBox7.Controls.Add(Me.textBoxItemHWTagName)
        Me.groupBox7.Controls.Add(Me.label22)
        Me.groupBox7.Location = New System.Drawing.Point(12, 98)
        Me.groupBox7.Name = "groupBox7"
        Me.groupBox7.Size = New System.Drawing.Size(745, 147)
        Me.groupBox7.TabIndex = 116
        Me.groupBox7.TabStop = False
        Me.groupBox7.Text = "Item"
        '
        'buttonItemAsyncWrite
        '
        Me.buttonItemAsyncWrite.Location = New System.Drawing.Point(92, 116)
        Me.buttonItemAsyncWrite.Name = "buttonItemAsyncWrite"
        Me.buttonItemAsyncWrite.Size = New System.Drawing.Size(74, 24)
        Me.buttonItemAsyncWrite.TabIndex = 43
        Me.buttonItemAsyncWrite.Text = "Async Write"
        Me.buttonItemAsyncWrite.UseVisualStyleBackColor = True
        '
        'buttonItemSyncWrite
        '
        Me.buttonItemSyncWrite.Location = New System.Drawing.Point(12, 116)
        Me.buttonItemSyncWrite.Name = "buttonItemSyncWrite"
        Me.buttonItemSyncWrite.Size = New System.Drawing.Size(74, 24)
        Me.buttonItemSyncWrite.TabIndex = 44
        Me.buttonItemSyncWrite.Text = "Sync Write"
        Me.buttonItemSyncWrite.UseVisualStyleBackColor = True
        '
        'buttonItemAsyncRead
        '
        Me.buttonItemAsyncRead.Location = New System.Drawing.Point(92, 86)
        Me.buttonItemAsyncRead.Name = "buttonItemAsyncRead"
        Me.buttonItemAsyncRead.Size = New System.Drawing.Size(74, 24)
        Me.buttonItemAsyncRead.TabIndex = 41
        Me.buttonItemAsyncRead.Text = "Async Read"
        Me.buttonItemAsyncRead.UseVisualStyleBackColor = True
        '
        'buttonItemSyncRead
        '
        Me.buttonItemSyncRead.Location = New System.Drawing.Point(12, 86)
        Me.buttonItemSyncRead.Name = "buttonItemSyncRead"
        Me.buttonItemSyncRead.Size = New System.Drawing.Size(74, 24)
        Me.buttonItemSyncRead.TabIndex = 42
        Me.buttonItemSyncRead.Text = "Sync Read"
        Me.buttonItemSyncRead.UseVisualStyleBackColor = True
        '
        'textBoxItemWrite
        '
        Me.textBoxItemWrite.Location = New System.Drawing.Point(172, 117)
        Me.textBoxItemWrite.Name = "textBoxItemWrite"
        Me.textBoxItemWrite.Size = New System.Drawing.Size(573, 20)
        Me.textBoxItemWrite.TabIndex = 23
        '
        'textBoxItemRead
        '
        Me.textBoxItemRead.Location = New System.Drawing.Point(172, 88)
        Me.textBoxItemRead.Name = "textBoxItemRead"
        Me.textBoxItemRead.ReadOnly = True
        Me.textBoxItemRead.Size = New System.Drawing.Size(573, 20)
        Me.textBoxItemRead.TabIndex = 28
        '
        'groupBox8
        '
        Me.groupBox8.Controls.Add(Me.comboBoxItemHWDataType)
        Me.groupBox8.Controls.Add(Me.label19)
        Me.groupBox8.Controls.Add(Me.textBoxItemStringLength)
        Me.groupBox8.Controls.Add(Me.label16)
        Me.groupBox8.Location = New System.Drawing.Point(315, 9)
        Me.groupBox8.Name = "groupBox8"
        Me.groupBox8.Size = New System.Drawing.Size(415, 50)
        Me.groupBox8.TabIndex = 26
        Me.groupBox8.TabStop = False
        Me.groupBox8.Text = "Data Formatting"
        '
        'comboBoxItemHWDataType
        '
        Me.comboBoxItemHWDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxItemHWDataType.FormattingEnabled = True
        Me.comboBoxItemHWDataType.Location = New System.Drawing.Point(79, 19)
        Me.comboBoxItemHWDataType.Name = "comboBoxItemHWDataType"
        Me.comboBoxItemHWDataType.Size = New System.Drawing.Size(172, 21)
        Me.comboBoxItemHWDataType.TabIndex = 18
        '
        'label19
        '
        Me.label19.AutoSize = True
        Me.label19.Location = New System.Drawing.Point(11, 22)
        Me.label19.Name = "label19"
        Me.label19.Size = New System.Drawing.Size(65, 13)
        Me.label19.TabIndex = 27
        Me.label19.Text = "Data Format"
        '
        'textBoxItemStringLength
        '
        Me.textBoxItemStringLength.Enabled = False
        Me.textBoxItemStringLength.Location = New System.Drawing.Point(351, 19)
        Me.textBoxItemStringLength.Name = "textBoxItemStringLength"
        Me.textBoxItemStringLength.Size = New System.Drawing.Size(55, 20)
        Me.textBoxItemStringLength.TabIndex = 19
        '
        'label16
        '
        Me.label16.AutoSize = True
        Me.label16.Location = New System.Drawing.Point(278, 22)
        Me.label16.Name = "label16"
        Me.label16.Size = New System.Drawing.Size(70, 13)
        Me.label16.TabIndex = 25
        Me.label16.Text = "String Length"
        '
        'textBoxItemElements
        '
        Me.textBoxItemElements.Location = New System.Drawing.Point(117, 53)
        Me.textBoxItemElements.Name = "textBoxItemElements"
        Me.textBoxItemElements.Size = New System.Drawing.Size(55, 20)
        Me.textBoxItemElements.TabIndex = 17
        '
        'label20
        '
        Me.label20.AutoSize = True
        Me.label20.Location = New System.Drawing.Point(64, 56)
        Me.label20.Name = "label20"
        Me.label20.Size = New System.Drawing.Size(50, 13)
        Me.label20.TabIndex = 15
        Me.label20.Text = "Elements"
        '
        'textBoxItemHWTagName
        '
        Me.textBoxItemHWTagName.Location = New System.Drawing.Point(117, 28)
        Me.textBoxItemHWTagName.Name = "textBoxItemHWTagName"
        Me.textBoxItemHWTagName.Size = New System.Drawing.Size(171, 20)
        Me.textBoxItemHWTagName.TabIndex = 16
        '
        'label22
        '
        Me.label22.AutoSize = True
        Me.label22.Location = New System.Drawing.Point(57, 31)
        Me.label22.Name = "label22"
        Me.label22.Size = New System.Drawing.Size(57, 13)
        Me.label22.TabIndex = 7
        Me.label22.Text = "Tag Name"
        '
        'listBoxMessage
        '
        Me.listBoxMessage.FormattingEnabled = True
        Me.listBoxMessage.HorizontalScrollbar = True
        Me.listBoxMessage.Location = New System.Drawing.Point(12, 251)
        Me.listBoxMessage.Name = "listBoxMessage"
        Me.listBoxMessage.ScrollAlwaysVisible = True
        Me.listBoxMessage.Size = New System.Drawing.Size(918, 264)
        Me.listBoxMessage.TabIndex = 117
        Me.listBoxMessage.TabStop = False
        '
        'buttonClearEventViewer
        '
        Me.buttonClearEventViewer.AutoSize = True
        Me.buttonClearEventViewer.Location = New System.Drawing.Point(763, 214)
        Me.buttonClearEventViewer.Name = "buttonClearEventViewer"
        Me.buttonClearEventViewer.Size = New System.Drawing.Size(150, 24)
        Me.buttonClearEventViewer.TabIndex = 118
        Me.buttonClearEventViewer.Text = "Clear Event Viewer"
        Me.buttonClearEventViewer.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(936, 524)
        Me.Controls.Add(Me.listBoxMessage)
        Me.Controls.Add(Me.buttonClearEventViewer)
        Me.Controls.Add(Me.groupBox7)
        Me.Controls.Add(Me.groupBox1)
        Me.Name = "MainForm"
        Me.Text = "LantaRel GE SRTP Test"
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox1.PerformLayout()
        Me.groupBox7.ResumeLayout(False)
        Me.groupBox7.PerformLayout()
        Me.groupBox8.ResumeLayout(False)
        Me.groupBox8.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents comboBoxDeviceModel As System.Windows.Forms.ComboBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents textBoxDeviceConnectionTimeout As System.Windows.Forms.TextBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents label12 As System.Windows.Forms.Label
    Private WithEvents textBoxDeviceTransactionTimeout As System.Windows.Forms.TextBox
    Private WithEvents label11 As System.Windows.Forms.Label
    Private WithEvents textBoxDeviceRoutePath As System.Windows.Forms.TextBox
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents groupBox7 As System.Windows.Forms.GroupBox
    Private WithEvents buttonItemAsyncWrite As System.Windows.Forms.Button
    Private WithEvents buttonItemSyncWrite As System.Windows.Forms.Button
    Private WithEvents buttonItemAsyncRead As System.Windows.Forms.Button
    Private WithEvents buttonItemSyncRead As System.Windows.Forms.Button
    Private WithEvents textBoxItemWrite As System.Windows.Forms.TextBox
    Private WithEvents textBoxItemRead As System.Windows.Forms.TextBox
    Private WithEvents groupBox8 As System.Windows.Forms.GroupBox
    Private WithEvents comboBoxItemHWDataType As System.Windows.Forms.ComboBox
    Private WithEvents label19 As System.Windows.Forms.Label
    Private WithEvents textBoxItemStringLength As System.Windows.Forms.TextBox
    Private WithEvents label16 As System.Windows.Forms.Label
    Private WithEvents textBoxItemElements As System.Windows.Forms.TextBox
    Private WithEvents label20 As System.Windows.Forms.Label
    Private WithEvents textBoxItemHWTagName As System.Windows.Forms.TextBox
    Private WithEvents label22 As System.Windows.Forms.Label
    Private WithEvents listBoxMessage As System.Windows.Forms.ListBox
    Private WithEvents buttonClearEventViewer As System.Windows.Forms.Button

End Class
