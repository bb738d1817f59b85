<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SubpartCType1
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
        Me.UnitInfoPanel = New System.Windows.Forms.Panel
        Me.MaxHeatInputCapacityUOMTextbox = New System.Windows.Forms.TextBox
        Me.MaxHeatInputCapacityTextbox = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label34 = New System.Windows.Forms.Label
        Me.UnitTypeCombobox = New System.Windows.Forms.ComboBox
        Me.RemoveUnitButton = New System.Windows.Forms.Button
        Me.OtherUnitNameTextbox = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.UnitDescriptionTextbox = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.UnitNameTextbox = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.TotalAnnualBioCO2MetricTonsTextbox = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.TotalAnnualCO2MetricTonsTextbox = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.FuelDetailsTabControl = New System.Windows.Forms.TabControl
        Me.Fuel1TabPage = New System.Windows.Forms.TabPage
        Me.FuelDetailsPanel = New System.Windows.Forms.Panel
        Me.ShowFuelDetailsCheckbox = New System.Windows.Forms.CheckBox
        Me.RemoveFuelButton = New System.Windows.Forms.Button
        Me.AddFuelButton = New System.Windows.Forms.Button
        Me.Label23 = New System.Windows.Forms.Label
        Me.UnitInfoPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.FuelDetailsTabControl.SuspendLayout()
        Me.FuelDetailsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'UnitInfoPanel
        '
        Me.UnitInfoPanel.Controls.Add(Me.MaxHeatInputCapacityUOMTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.MaxHeatInputCapacityTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label8)
        Me.UnitInfoPanel.Controls.Add(Me.Label34)
        Me.UnitInfoPanel.Controls.Add(Me.UnitTypeCombobox)
        Me.UnitInfoPanel.Controls.Add(Me.RemoveUnitButton)
        Me.UnitInfoPanel.Controls.Add(Me.OtherUnitNameTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label2)
        Me.UnitInfoPanel.Controls.Add(Me.Label1)
        Me.UnitInfoPanel.Controls.Add(Me.Label13)
        Me.UnitInfoPanel.Controls.Add(Me.UnitDescriptionTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label4)
        Me.UnitInfoPanel.Controls.Add(Me.UnitNameTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label3)
        Me.UnitInfoPanel.Location = New System.Drawing.Point(3, 3)
        Me.UnitInfoPanel.Name = "UnitInfoPanel"
        Me.UnitInfoPanel.Size = New System.Drawing.Size(436, 186)
        Me.UnitInfoPanel.TabIndex = 3
        '
        'MaxHeatInputCapacityUOMTextbox
        '
        Me.MaxHeatInputCapacityUOMTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxHeatInputCapacityUOMTextbox.Location = New System.Drawing.Point(275, 144)
        Me.MaxHeatInputCapacityUOMTextbox.Name = "MaxHeatInputCapacityUOMTextbox"
        Me.MaxHeatInputCapacityUOMTextbox.Size = New System.Drawing.Size(97, 21)
        Me.MaxHeatInputCapacityUOMTextbox.TabIndex = 20
        Me.MaxHeatInputCapacityUOMTextbox.Text = "mmBtu/hr"
        '
        'MaxHeatInputCapacityTextbox
        '
        Me.MaxHeatInputCapacityTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxHeatInputCapacityTextbox.Location = New System.Drawing.Point(172, 144)
        Me.MaxHeatInputCapacityTextbox.Name = "MaxHeatInputCapacityTextbox"
        Me.MaxHeatInputCapacityTextbox.Size = New System.Drawing.Size(97, 21)
        Me.MaxHeatInputCapacityTextbox.TabIndex = 19
        Me.MaxHeatInputCapacityTextbox.Text = "0"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(4, 147)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(162, 36)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "Maximum Rated Heat Input Capacity"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.ForeColor = System.Drawing.Color.DimGray
        Me.Label34.Location = New System.Drawing.Point(30, 128)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(297, 13)
        Me.Label34.TabIndex = 17
        Me.Label34.Text = "* Complete only if 'OCS (Other combustion source)' is selected"
        '
        'UnitTypeCombobox
        '
        Me.UnitTypeCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UnitTypeCombobox.FormattingEnabled = True
        Me.UnitTypeCombobox.Location = New System.Drawing.Point(172, 77)
        Me.UnitTypeCombobox.Name = "UnitTypeCombobox"
        Me.UnitTypeCombobox.Size = New System.Drawing.Size(261, 23)
        Me.UnitTypeCombobox.TabIndex = 16
        '
        'RemoveUnitButton
        '
        Me.RemoveUnitButton.Location = New System.Drawing.Point(336, -1)
        Me.RemoveUnitButton.Name = "RemoveUnitButton"
        Me.RemoveUnitButton.Size = New System.Drawing.Size(97, 23)
        Me.RemoveUnitButton.TabIndex = 15
        Me.RemoveUnitButton.TabStop = False
        Me.RemoveUnitButton.Text = "Remove Unit"
        Me.RemoveUnitButton.UseVisualStyleBackColor = True
        '
        'OtherUnitNameTextbox
        '
        Me.OtherUnitNameTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OtherUnitNameTextbox.Location = New System.Drawing.Point(172, 104)
        Me.OtherUnitNameTextbox.Name = "OtherUnitNameTextbox"
        Me.OtherUnitNameTextbox.Size = New System.Drawing.Size(261, 21)
        Me.OtherUnitNameTextbox.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(4, 108)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 15)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Other unit type *"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 78)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 15)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Unit type"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.Label13.Location = New System.Drawing.Point(3, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(123, 20)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Unit Information"
        '
        'UnitDescriptionTextbox
        '
        Me.UnitDescriptionTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UnitDescriptionTextbox.Location = New System.Drawing.Point(172, 50)
        Me.UnitDescriptionTextbox.Name = "UnitDescriptionTextbox"
        Me.UnitDescriptionTextbox.Size = New System.Drawing.Size(261, 21)
        Me.UnitDescriptionTextbox.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(4, 54)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(147, 15)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Unit description (optional)"
        '
        'UnitNameTextbox
        '
        Me.UnitNameTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UnitNameTextbox.Location = New System.Drawing.Point(172, 23)
        Me.UnitNameTextbox.MaxLength = 6
        Me.UnitNameTextbox.Name = "UnitNameTextbox"
        Me.UnitNameTextbox.ReadOnly = True
        Me.UnitNameTextbox.Size = New System.Drawing.Size(132, 21)
        Me.UnitNameTextbox.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 15)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Unit Name"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.TotalAnnualBioCO2MetricTonsTextbox)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.TotalAnnualCO2MetricTonsTextbox)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label16)
        Me.Panel1.Location = New System.Drawing.Point(3, 195)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(436, 87)
        Me.Panel1.TabIndex = 6
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(356, 57)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(67, 15)
        Me.Label15.TabIndex = 15
        Me.Label15.Text = "metric tons"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(356, 30)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(67, 15)
        Me.Label14.TabIndex = 12
        Me.Label14.Text = "metric tons"
        '
        'TotalAnnualBioCO2MetricTonsTextbox
        '
        Me.TotalAnnualBioCO2MetricTonsTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TotalAnnualBioCO2MetricTonsTextbox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TotalAnnualBioCO2MetricTonsTextbox.Location = New System.Drawing.Point(253, 54)
        Me.TotalAnnualBioCO2MetricTonsTextbox.Name = "TotalAnnualBioCO2MetricTonsTextbox"
        Me.TotalAnnualBioCO2MetricTonsTextbox.Size = New System.Drawing.Size(97, 21)
        Me.TotalAnnualBioCO2MetricTonsTextbox.TabIndex = 14
        Me.TotalAnnualBioCO2MetricTonsTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(4, 54)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(211, 15)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "Total annual biogenic CO2 emissions"
        '
        'TotalAnnualCO2MetricTonsTextbox
        '
        Me.TotalAnnualCO2MetricTonsTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TotalAnnualCO2MetricTonsTextbox.Location = New System.Drawing.Point(253, 27)
        Me.TotalAnnualCO2MetricTonsTextbox.Name = "TotalAnnualCO2MetricTonsTextbox"
        Me.TotalAnnualCO2MetricTonsTextbox.Size = New System.Drawing.Size(97, 21)
        Me.TotalAnnualCO2MetricTonsTextbox.TabIndex = 11
        Me.TotalAnnualCO2MetricTonsTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(4, 27)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(233, 15)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Total annual CO2 emissions from sorbent"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.Label16.Location = New System.Drawing.Point(3, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(117, 20)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "CO2 Emissions"
        '
        'FuelDetailsTabControl
        '
        Me.FuelDetailsTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FuelDetailsTabControl.Controls.Add(Me.Fuel1TabPage)
        Me.FuelDetailsTabControl.Location = New System.Drawing.Point(0, 52)
        Me.FuelDetailsTabControl.Name = "FuelDetailsTabControl"
        Me.FuelDetailsTabControl.SelectedIndex = 0
        Me.FuelDetailsTabControl.Size = New System.Drawing.Size(833, 296)
        Me.FuelDetailsTabControl.TabIndex = 4
        '
        'Fuel1TabPage
        '
        Me.Fuel1TabPage.Location = New System.Drawing.Point(4, 24)
        Me.Fuel1TabPage.Name = "Fuel1TabPage"
        Me.Fuel1TabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.Fuel1TabPage.Size = New System.Drawing.Size(825, 268)
        Me.Fuel1TabPage.TabIndex = 0
        Me.Fuel1TabPage.Text = "Fuel 1"
        Me.Fuel1TabPage.UseVisualStyleBackColor = True
        '
        'FuelDetailsPanel
        '
        Me.FuelDetailsPanel.Controls.Add(Me.ShowFuelDetailsCheckbox)
        Me.FuelDetailsPanel.Controls.Add(Me.RemoveFuelButton)
        Me.FuelDetailsPanel.Controls.Add(Me.FuelDetailsTabControl)
        Me.FuelDetailsPanel.Controls.Add(Me.AddFuelButton)
        Me.FuelDetailsPanel.Controls.Add(Me.Label23)
        Me.FuelDetailsPanel.Location = New System.Drawing.Point(3, 288)
        Me.FuelDetailsPanel.Name = "FuelDetailsPanel"
        Me.FuelDetailsPanel.Size = New System.Drawing.Size(833, 351)
        Me.FuelDetailsPanel.TabIndex = 7
        '
        'ShowFuelDetailsCheckbox
        '
        Me.ShowFuelDetailsCheckbox.AutoSize = True
        Me.ShowFuelDetailsCheckbox.Checked = True
        Me.ShowFuelDetailsCheckbox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowFuelDetailsCheckbox.Enabled = False
        Me.ShowFuelDetailsCheckbox.Location = New System.Drawing.Point(216, 26)
        Me.ShowFuelDetailsCheckbox.Name = "ShowFuelDetailsCheckbox"
        Me.ShowFuelDetailsCheckbox.Size = New System.Drawing.Size(158, 19)
        Me.ShowFuelDetailsCheckbox.TabIndex = 3
        Me.ShowFuelDetailsCheckbox.Text = "Show calculation details"
        Me.ShowFuelDetailsCheckbox.UseVisualStyleBackColor = True
        Me.ShowFuelDetailsCheckbox.Visible = False
        '
        'RemoveFuelButton
        '
        Me.RemoveFuelButton.Location = New System.Drawing.Point(104, 23)
        Me.RemoveFuelButton.Name = "RemoveFuelButton"
        Me.RemoveFuelButton.Size = New System.Drawing.Size(91, 23)
        Me.RemoveFuelButton.TabIndex = 2
        Me.RemoveFuelButton.Text = "Remove Fuel"
        Me.RemoveFuelButton.UseVisualStyleBackColor = True
        '
        'AddFuelButton
        '
        Me.AddFuelButton.Location = New System.Drawing.Point(7, 23)
        Me.AddFuelButton.Name = "AddFuelButton"
        Me.AddFuelButton.Size = New System.Drawing.Size(91, 23)
        Me.AddFuelButton.TabIndex = 1
        Me.AddFuelButton.Text = "Add Fuel"
        Me.AddFuelButton.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.Label23.Location = New System.Drawing.Point(3, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(93, 20)
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Fuel Details"
        '
        'SubpartCType1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.FuelDetailsPanel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.UnitInfoPanel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SubpartCType1"
        Me.Size = New System.Drawing.Size(840, 639)
        Me.UnitInfoPanel.ResumeLayout(False)
        Me.UnitInfoPanel.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.FuelDetailsTabControl.ResumeLayout(False)
        Me.FuelDetailsPanel.ResumeLayout(False)
        Me.FuelDetailsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents UnitInfoPanel As System.Windows.Forms.Panel
    Private WithEvents MaxHeatInputCapacityUOMTextbox As System.Windows.Forms.TextBox
    Private WithEvents MaxHeatInputCapacityTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents Label34 As System.Windows.Forms.Label
    Private WithEvents UnitTypeCombobox As System.Windows.Forms.ComboBox
    Private WithEvents RemoveUnitButton As System.Windows.Forms.Button
    Private WithEvents OtherUnitNameTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents UnitDescriptionTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents UnitNameTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents Label15 As System.Windows.Forms.Label
    Private WithEvents Label14 As System.Windows.Forms.Label
    Private WithEvents TotalAnnualBioCO2MetricTonsTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents TotalAnnualCO2MetricTonsTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents Label16 As System.Windows.Forms.Label
    Private WithEvents FuelDetailsTabControl As System.Windows.Forms.TabControl
    Private WithEvents Fuel1TabPage As System.Windows.Forms.TabPage
    Private WithEvents FuelDetailsPanel As System.Windows.Forms.Panel
    Private WithEvents ShowFuelDetailsCheckbox As System.Windows.Forms.CheckBox
    Private WithEvents RemoveFuelButton As System.Windows.Forms.Button
    Private WithEvents AddFuelButton As System.Windows.Forms.Button
    Private WithEvents Label23 As System.Windows.Forms.Label

End Class
