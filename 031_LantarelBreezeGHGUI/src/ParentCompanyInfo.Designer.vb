<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParentCompanyInfo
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
        Me.AddressPanel = New System.Windows.Forms.Panel
        Me.AddressStateCombobox = New System.Windows.Forms.ComboBox
        Me.AddressZipTextbox = New System.Windows.Forms.TextBox
        Me.AddressZipLabel = New System.Windows.Forms.Label
        Me.AddressStateLabel = New System.Windows.Forms.Label
        Me.AddressCityTextbox = New System.Windows.Forms.TextBox
        Me.AddressCityLabel = New System.Windows.Forms.Label
        Me.AddressStreetLabel = New System.Windows.Forms.Label
        Me.AddressStreetTextbox = New System.Windows.Forms.TextBox
        Me.AddressTitleLabel = New System.Windows.Forms.Label
        Me.ParentCompanyPanel = New System.Windows.Forms.Panel
        Me.ParentCompanyTextbox = New System.Windows.Forms.TextBox
        Me.ParentCompanyTitleLabel = New System.Windows.Forms.Label
        Me.OwnershipPanel = New System.Windows.Forms.Panel
        Me.OwnershipTextbox = New System.Windows.Forms.TextBox
        Me.OwnershipTitleLabel = New System.Windows.Forms.Label
        Me.DeletePanel = New System.Windows.Forms.Panel
        Me.DeleteButton = New System.Windows.Forms.Button
        Me.TableLayoutPanel1.SuspendLayout()
        Me.AddressPanel.SuspendLayout()
        Me.ParentCompanyPanel.SuspendLayout()
        Me.OwnershipPanel.SuspendLayout()
        Me.DeletePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.AddressPanel, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ParentCompanyPanel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OwnershipPanel, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DeletePanel, 3, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(726, 88)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'AddressPanel
        '
        Me.AddressPanel.Controls.Add(Me.AddressStateCombobox)
        Me.AddressPanel.Controls.Add(Me.AddressZipTextbox)
        Me.AddressPanel.Controls.Add(Me.AddressZipLabel)
        Me.AddressPanel.Controls.Add(Me.AddressStateLabel)
        Me.AddressPanel.Controls.Add(Me.AddressCityTextbox)
        Me.AddressPanel.Controls.Add(Me.AddressCityLabel)
        Me.AddressPanel.Controls.Add(Me.AddressStreetLabel)
        Me.AddressPanel.Controls.Add(Me.AddressStreetTextbox)
        Me.AddressPanel.Controls.Add(Me.AddressTitleLabel)
        Me.AddressPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AddressPanel.Location = New System.Drawing.Point(239, 3)
        Me.AddressPanel.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.AddressPanel.Name = "AddressPanel"
        Me.AddressPanel.Size = New System.Drawing.Size(286, 85)
        Me.AddressPanel.TabIndex = 1
        '
        'AddressStateCombobox
        '
        Me.AddressStateCombobox.DisplayMember = "Description"
        Me.AddressStateCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AddressStateCombobox.FormattingEnabled = True
        Me.AddressStateCombobox.Location = New System.Drawing.Point(45, 57)
        Me.AddressStateCombobox.Name = "AddressStateCombobox"
        Me.AddressStateCombobox.Size = New System.Drawing.Size(50, 23)
        Me.AddressStateCombobox.TabIndex = 6
        Me.AddressStateCombobox.ValueMember = "Value"
        '
        'AddressZipTextbox
        '
        Me.AddressZipTextbox.Location = New System.Drawing.Point(151, 57)
        Me.AddressZipTextbox.Name = "AddressZipTextbox"
        Me.AddressZipTextbox.Size = New System.Drawing.Size(63, 21)
        Me.AddressZipTextbox.TabIndex = 8
        '
        'AddressZipLabel
        '
        Me.AddressZipLabel.AutoSize = True
        Me.AddressZipLabel.Location = New System.Drawing.Point(121, 60)
        Me.AddressZipLabel.Name = "AddressZipLabel"
        Me.AddressZipLabel.Size = New System.Drawing.Size(24, 15)
        Me.AddressZipLabel.TabIndex = 7
        Me.AddressZipLabel.Text = "Zip"
        '
        'AddressStateLabel
        '
        Me.AddressStateLabel.AutoSize = True
        Me.AddressStateLabel.Location = New System.Drawing.Point(0, 60)
        Me.AddressStateLabel.Name = "AddressStateLabel"
        Me.AddressStateLabel.Size = New System.Drawing.Size(35, 15)
        Me.AddressStateLabel.TabIndex = 5
        Me.AddressStateLabel.Text = "State"
        '
        'AddressCityTextbox
        '
        Me.AddressCityTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddressCityTextbox.Location = New System.Drawing.Point(45, 30)
        Me.AddressCityTextbox.Name = "AddressCityTextbox"
        Me.AddressCityTextbox.Size = New System.Drawing.Size(241, 21)
        Me.AddressCityTextbox.TabIndex = 4
        '
        'AddressCityLabel
        '
        Me.AddressCityLabel.AutoSize = True
        Me.AddressCityLabel.Location = New System.Drawing.Point(0, 33)
        Me.AddressCityLabel.Name = "AddressCityLabel"
        Me.AddressCityLabel.Size = New System.Drawing.Size(26, 15)
        Me.AddressCityLabel.TabIndex = 3
        Me.AddressCityLabel.Text = "City"
        '
        'AddressStreetLabel
        '
        Me.AddressStreetLabel.AutoSize = True
        Me.AddressStreetLabel.Location = New System.Drawing.Point(0, 6)
        Me.AddressStreetLabel.Name = "AddressStreetLabel"
        Me.AddressStreetLabel.Size = New System.Drawing.Size(39, 15)
        Me.AddressStreetLabel.TabIndex = 1
        Me.AddressStreetLabel.Text = "Street"
        '
        'AddressStreetTextbox
        '
        Me.AddressStreetTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddressStreetTextbox.Location = New System.Drawing.Point(45, 3)
        Me.AddressStreetTextbox.Name = "AddressStreetTextbox"
        Me.AddressStreetTextbox.Size = New System.Drawing.Size(241, 21)
        Me.AddressStreetTextbox.TabIndex = 2
        '
        'AddressTitleLabel
        '
        Me.AddressTitleLabel.AutoSize = True
        Me.AddressTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AddressTitleLabel.Location = New System.Drawing.Point(3, 0)
        Me.AddressTitleLabel.Name = "AddressTitleLabel"
        Me.AddressTitleLabel.Size = New System.Drawing.Size(58, 15)
        Me.AddressTitleLabel.TabIndex = 0
        Me.AddressTitleLabel.Text = "Address"
        Me.AddressTitleLabel.Visible = False
        '
        'ParentCompanyPanel
        '
        Me.ParentCompanyPanel.Controls.Add(Me.ParentCompanyTextbox)
        Me.ParentCompanyPanel.Controls.Add(Me.ParentCompanyTitleLabel)
        Me.ParentCompanyPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ParentCompanyPanel.Location = New System.Drawing.Point(3, 3)
        Me.ParentCompanyPanel.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.ParentCompanyPanel.Name = "ParentCompanyPanel"
        Me.ParentCompanyPanel.Size = New System.Drawing.Size(233, 85)
        Me.ParentCompanyPanel.TabIndex = 0
        '
        'ParentCompanyTextbox
        '
        Me.ParentCompanyTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ParentCompanyTextbox.Location = New System.Drawing.Point(3, 3)
        Me.ParentCompanyTextbox.Name = "ParentCompanyTextbox"
        Me.ParentCompanyTextbox.Size = New System.Drawing.Size(227, 21)
        Me.ParentCompanyTextbox.TabIndex = 1
        '
        'ParentCompanyTitleLabel
        '
        Me.ParentCompanyTitleLabel.AutoSize = True
        Me.ParentCompanyTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ParentCompanyTitleLabel.Location = New System.Drawing.Point(3, 0)
        Me.ParentCompanyTitleLabel.Name = "ParentCompanyTitleLabel"
        Me.ParentCompanyTitleLabel.Size = New System.Drawing.Size(112, 15)
        Me.ParentCompanyTitleLabel.TabIndex = 0
        Me.ParentCompanyTitleLabel.Text = "Parent Company"
        Me.ParentCompanyTitleLabel.Visible = False
        '
        'OwnershipPanel
        '
        Me.OwnershipPanel.Controls.Add(Me.OwnershipTextbox)
        Me.OwnershipPanel.Controls.Add(Me.OwnershipTitleLabel)
        Me.OwnershipPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OwnershipPanel.Location = New System.Drawing.Point(528, 3)
        Me.OwnershipPanel.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.OwnershipPanel.Name = "OwnershipPanel"
        Me.OwnershipPanel.Size = New System.Drawing.Size(117, 85)
        Me.OwnershipPanel.TabIndex = 2
        '
        'OwnershipTextbox
        '
        Me.OwnershipTextbox.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.OwnershipTextbox.Location = New System.Drawing.Point(39, 3)
        Me.OwnershipTextbox.Name = "OwnershipTextbox"
        Me.OwnershipTextbox.Size = New System.Drawing.Size(50, 21)
        Me.OwnershipTextbox.TabIndex = 1
        '
        'OwnershipTitleLabel
        '
        Me.OwnershipTitleLabel.AutoSize = True
        Me.OwnershipTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OwnershipTitleLabel.Location = New System.Drawing.Point(3, 0)
        Me.OwnershipTitleLabel.Name = "OwnershipTitleLabel"
        Me.OwnershipTitleLabel.Size = New System.Drawing.Size(107, 15)
        Me.OwnershipTitleLabel.TabIndex = 0
        Me.OwnershipTitleLabel.Text = "% of Ownership"
        Me.OwnershipTitleLabel.Visible = False
        '
        'DeletePanel
        '
        Me.DeletePanel.Controls.Add(Me.DeleteButton)
        Me.DeletePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DeletePanel.Location = New System.Drawing.Point(648, 3)
        Me.DeletePanel.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.DeletePanel.Name = "DeletePanel"
        Me.DeletePanel.Size = New System.Drawing.Size(78, 85)
        Me.DeletePanel.TabIndex = 3
        '
        'DeleteButton
        '
        Me.DeleteButton.Location = New System.Drawing.Point(0, 2)
        Me.DeleteButton.Name = "DeleteButton"
        Me.DeleteButton.Size = New System.Drawing.Size(75, 23)
        Me.DeleteButton.TabIndex = 0
        Me.DeleteButton.Text = "Delete"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'ParentCompanyInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ParentCompanyInfo"
        Me.Size = New System.Drawing.Size(726, 88)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.AddressPanel.ResumeLayout(False)
        Me.AddressPanel.PerformLayout()
        Me.ParentCompanyPanel.ResumeLayout(False)
        Me.ParentCompanyPanel.PerformLayout()
        Me.OwnershipPanel.ResumeLayout(False)
        Me.OwnershipPanel.PerformLayout()
        Me.DeletePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents AddressPanel As System.Windows.Forms.Panel
    Private WithEvents AddressTitleLabel As System.Windows.Forms.Label
    Private WithEvents ParentCompanyPanel As System.Windows.Forms.Panel
    Friend WithEvents ParentCompanyTextbox As System.Windows.Forms.TextBox
    Private WithEvents ParentCompanyTitleLabel As System.Windows.Forms.Label
    Private WithEvents OwnershipPanel As System.Windows.Forms.Panel
    Private WithEvents OwnershipTitleLabel As System.Windows.Forms.Label
    Private WithEvents DeletePanel As System.Windows.Forms.Panel
    Private WithEvents DeleteButton As System.Windows.Forms.Button
    Private WithEvents AddressStreetTextbox As System.Windows.Forms.TextBox
    Private WithEvents OwnershipTextbox As System.Windows.Forms.TextBox
    Private WithEvents AddressZipTextbox As System.Windows.Forms.TextBox
    Private WithEvents AddressZipLabel As System.Windows.Forms.Label
    Private WithEvents AddressStateLabel As System.Windows.Forms.Label
    Private WithEvents AddressCityTextbox As System.Windows.Forms.TextBox
    Private WithEvents AddressCityLabel As System.Windows.Forms.Label
    Private WithEvents AddressStreetLabel As System.Windows.Forms.Label
    Private WithEvents AddressStateCombobox As System.Windows.Forms.ComboBox

End Class
