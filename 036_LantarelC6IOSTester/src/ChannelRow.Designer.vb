<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChannelRow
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.ReadRowCheckbox = New System.Windows.Forms.CheckBox
        Me.ChannelIDTextbox = New System.Windows.Forms.TextBox
        Me.ValueTextbox = New System.Windows.Forms.TextBox
        Me.TimestampTextbox = New System.Windows.Forms.TextBox
        Me.WriteButton = New System.Windows.Forms.Button
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 85.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ReadRowCheckbox, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ChannelIDTextbox, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ValueTextbox, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TimestampTextbox, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.WriteButton, 4, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(450, 26)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'ReadRowCheckbox
        '
        Me.ReadRowCheckbox.AutoSize = True
        Me.ReadRowCheckbox.Checked = True
        Me.ReadRowCheckbox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ReadRowCheckbox.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReadRowCheckbox.Location = New System.Drawing.Point(3, 3)
        Me.ReadRowCheckbox.Name = "ReadRowCheckbox"
        Me.ReadRowCheckbox.Size = New System.Drawing.Size(15, 20)
        Me.ReadRowCheckbox.TabIndex = 5
        Me.ReadRowCheckbox.UseVisualStyleBackColor = True
        '
        'ChannelIDTextbox
        '
        Me.ChannelIDTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChannelIDTextbox.Location = New System.Drawing.Point(48, 3)
        Me.ChannelIDTextbox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.ChannelIDTextbox.Name = "ChannelIDTextbox"
        Me.ChannelIDTextbox.Size = New System.Drawing.Size(84, 20)
        Me.ChannelIDTextbox.TabIndex = 6
        '
        'ValueTextbox
        '
        Me.ValueTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValueTextbox.Location = New System.Drawing.Point(138, 3)
        Me.ValueTextbox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.ValueTextbox.Name = "ValueTextbox"
        Me.ValueTextbox.ReadOnly = True
        Me.ValueTextbox.Size = New System.Drawing.Size(84, 20)
        Me.ValueTextbox.TabIndex = 7
        '
        'TimestampTextbox
        '
        Me.TimestampTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimestampTextbox.Location = New System.Drawing.Point(228, 3)
        Me.TimestampTextbox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.TimestampTextbox.Name = "TimestampTextbox"
        Me.TimestampTextbox.ReadOnly = True
        Me.TimestampTextbox.Size = New System.Drawing.Size(134, 20)
        Me.TimestampTextbox.TabIndex = 8
        Me.TimestampTextbox.Text = "0000/00/00 00:00:00 PM"
        '
        'WriteButton
        '
        Me.WriteButton.Enabled = False
        Me.WriteButton.Location = New System.Drawing.Point(368, 3)
        Me.WriteButton.Name = "WriteButton"
        Me.WriteButton.Size = New System.Drawing.Size(75, 20)
        Me.WriteButton.TabIndex = 9
        Me.WriteButton.Text = "Write"
        Me.WriteButton.UseVisualStyleBackColor = True
        '
        'ChannelRow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ChannelRow"
        Me.Size = New System.Drawing.Size(450, 26)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents ReadRowCheckbox As System.Windows.Forms.CheckBox
    Private WithEvents ChannelIDTextbox As System.Windows.Forms.TextBox
    Private WithEvents ValueTextbox As System.Windows.Forms.TextBox
    Private WithEvents TimestampTextbox As System.Windows.Forms.TextBox
    Private WithEvents WriteButton As System.Windows.Forms.Button

End Class
