Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SubpartDFuelDetails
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
        Me.GhgFuelPanel = New System.Windows.Forms.Panel
        Me.IsBiogenicFuelCheckbox = New System.Windows.Forms.CheckBox
        Me.CalcCH4andN2OYesNoPanel = New System.Windows.Forms.Panel
        Me.CalcCH4andN2ONoRadioButton = New System.Windows.Forms.RadioButton
        Me.CalcCH4andN2OYesRadioButton = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label35 = New System.Windows.Forms.Label
        Me.FuelTypeCombobox = New System.Windows.Forms.ComboBox
        Me.BlendFuelNameTextbox = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.OtherFuelNameTextbox = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Part75Panel = New System.Windows.Forms.Panel
        Me.RY2012Note = New System.Windows.Forms.Label
        Me.RY2012Asterisk = New System.Windows.Forms.Label
        Me.ShortTonsToMetricTonsDivisorTextbox = New System.Windows.Forms.TextBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Part75AnnualHeatInputTextbox = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.AnnualCO2MetricTonsTextbox = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Part75AnnualCO2Textbox = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Part75FuelCodeTextbox = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.CH4Panel = New System.Windows.Forms.Panel
        Me.ShowC2LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.ShowA1LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.CH4toCO2eMultiplerTextbox = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.AnnualCH4CO2eTextbox = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.CH4AnnualEmissionsTextbox = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.CH4EmissionFactorTextbox = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.N2OPanel = New System.Windows.Forms.Panel
        Me.ShowC2LinkLabel2 = New System.Windows.Forms.LinkLabel
        Me.ShowA1LinkLabel2 = New System.Windows.Forms.LinkLabel
        Me.N2OtoCO2eMultiplerTextbox = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.AnnualN2OCO2eTextbox = New System.Windows.Forms.TextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.N2OAnnualEmissionsTextbox = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label27 = New System.Windows.Forms.Label
        Me.N2OEmissionFactorTextbox = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.GhgFuelPanel.SuspendLayout()
        Me.CalcCH4andN2OYesNoPanel.SuspendLayout()
        Me.Part75Panel.SuspendLayout()
        Me.CH4Panel.SuspendLayout()
        Me.N2OPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'GhgFuelPanel
        '
        Me.GhgFuelPanel.Controls.Add(Me.IsBiogenicFuelCheckbox)
        Me.GhgFuelPanel.Controls.Add(Me.CalcCH4andN2OYesNoPanel)
        Me.GhgFuelPanel.Controls.Add(Me.Label1)
        Me.GhgFuelPanel.Controls.Add(Me.Label2)
        Me.GhgFuelPanel.Controls.Add(Me.Label34)
        Me.GhgFuelPanel.Controls.Add(Me.Label35)
        Me.GhgFuelPanel.Controls.Add(Me.FuelTypeCombobox)
        Me.GhgFuelPanel.Controls.Add(Me.BlendFuelNameTextbox)
        Me.GhgFuelPanel.Controls.Add(Me.Label11)
        Me.GhgFuelPanel.Controls.Add(Me.OtherFuelNameTextbox)
        Me.GhgFuelPanel.Controls.Add(Me.Label10)
        Me.GhgFuelPanel.Controls.Add(Me.Label9)
        Me.GhgFuelPanel.Location = New System.Drawing.Point(3, 3)
        Me.GhgFuelPanel.Name = "GhgFuelPanel"
        Me.GhgFuelPanel.Size = New System.Drawing.Size(410, 196)
        Me.GhgFuelPanel.TabIndex = 0
        '
        'IsBiogenicFuelCheckbox
        '
        Me.IsBiogenicFuelCheckbox.AutoSize = True
        Me.IsBiogenicFuelCheckbox.Location = New System.Drawing.Point(118, 117)
        Me.IsBiogenicFuelCheckbox.Name = "IsBiogenicFuelCheckbox"
        Me.IsBiogenicFuelCheckbox.Size = New System.Drawing.Size(75, 19)
        Me.IsBiogenicFuelCheckbox.TabIndex = 10
        Me.IsBiogenicFuelCheckbox.Text = "Is biofuel"
        Me.IsBiogenicFuelCheckbox.UseVisualStyleBackColor = True
        '
        'CalcCH4andN2OYesNoPanel
        '
        Me.CalcCH4andN2OYesNoPanel.BackColor = System.Drawing.Color.LightBlue
        Me.CalcCH4andN2OYesNoPanel.Controls.Add(Me.CalcCH4andN2ONoRadioButton)
        Me.CalcCH4andN2OYesNoPanel.Controls.Add(Me.CalcCH4andN2OYesRadioButton)
        Me.CalcCH4andN2OYesNoPanel.Controls.Add(Me.Label3)
        Me.CalcCH4andN2OYesNoPanel.Location = New System.Drawing.Point(0, 142)
        Me.CalcCH4andN2OYesNoPanel.Name = "CalcCH4andN2OYesNoPanel"
        Me.CalcCH4andN2OYesNoPanel.Size = New System.Drawing.Size(410, 54)
        Me.CalcCH4andN2OYesNoPanel.TabIndex = 11
        '
        'CalcCH4andN2ONoRadioButton
        '
        Me.CalcCH4andN2ONoRadioButton.AutoSize = True
        Me.CalcCH4andN2ONoRadioButton.Location = New System.Drawing.Point(126, 27)
        Me.CalcCH4andN2ONoRadioButton.Name = "CalcCH4andN2ONoRadioButton"
        Me.CalcCH4andN2ONoRadioButton.Size = New System.Drawing.Size(229, 19)
        Me.CalcCH4andN2ONoRadioButton.TabIndex = 15
        Me.CalcCH4andN2ONoRadioButton.Text = "No. This fuel is not listed in Table C-2."
        Me.CalcCH4andN2ONoRadioButton.UseVisualStyleBackColor = True
        '
        'CalcCH4andN2OYesRadioButton
        '
        Me.CalcCH4andN2OYesRadioButton.AutoSize = True
        Me.CalcCH4andN2OYesRadioButton.Checked = True
        Me.CalcCH4andN2OYesRadioButton.Location = New System.Drawing.Point(126, 2)
        Me.CalcCH4andN2OYesRadioButton.Name = "CalcCH4andN2OYesRadioButton"
        Me.CalcCH4andN2OYesRadioButton.Size = New System.Drawing.Size(213, 19)
        Me.CalcCH4andN2OYesRadioButton.TabIndex = 14
        Me.CalcCH4andN2OYesRadioButton.TabStop = True
        Me.CalcCH4andN2OYesRadioButton.Text = "Yes. This fuel is listed in Table C-2."
        Me.CalcCH4andN2OYesRadioButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 2)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(117, 50)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Calculate CH4 and N2O emissions for this fuel?"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.DimGray
        Me.Label1.Location = New System.Drawing.Point(95, 96)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(273, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "** Only if ""GHG fuel type"" is blank and the fuel is a blend"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.DimGray
        Me.Label2.Location = New System.Drawing.Point(95, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 15)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "**"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.ForeColor = System.Drawing.Color.DimGray
        Me.Label34.Location = New System.Drawing.Point(95, 56)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(295, 13)
        Me.Label34.TabIndex = 5
        Me.Label34.Text = "* Only if ""GHG fuel type"" is blank and the fuel is NOT a blend"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.ForeColor = System.Drawing.Color.DimGray
        Me.Label35.Location = New System.Drawing.Point(95, 35)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(12, 15)
        Me.Label35.TabIndex = 3
        Me.Label35.Text = "*"
        '
        'FuelTypeCombobox
        '
        Me.FuelTypeCombobox.DisplayMember = "Description"
        Me.FuelTypeCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FuelTypeCombobox.Location = New System.Drawing.Point(118, 3)
        Me.FuelTypeCombobox.MaxDropDownItems = 14
        Me.FuelTypeCombobox.Name = "FuelTypeCombobox"
        Me.FuelTypeCombobox.Size = New System.Drawing.Size(281, 23)
        Me.FuelTypeCombobox.TabIndex = 1
        Me.FuelTypeCombobox.ValueMember = "Value"
        '
        'BlendFuelNameTextbox
        '
        Me.BlendFuelNameTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BlendFuelNameTextbox.Location = New System.Drawing.Point(118, 72)
        Me.BlendFuelNameTextbox.Name = "BlendFuelNameTextbox"
        Me.BlendFuelNameTextbox.Size = New System.Drawing.Size(281, 21)
        Me.BlendFuelNameTextbox.TabIndex = 8
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(3, 75)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(97, 15)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "Blend fuel name"
        '
        'OtherFuelNameTextbox
        '
        Me.OtherFuelNameTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OtherFuelNameTextbox.Location = New System.Drawing.Point(118, 32)
        Me.OtherFuelNameTextbox.Name = "OtherFuelNameTextbox"
        Me.OtherFuelNameTextbox.Size = New System.Drawing.Size(281, 21)
        Me.OtherFuelNameTextbox.TabIndex = 4
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(3, 35)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(95, 15)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Other fuel name"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(3, 6)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(82, 15)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "GHG fuel type"
        '
        'Part75Panel
        '
        Me.Part75Panel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Part75Panel.Controls.Add(Me.RY2012Note)
        Me.Part75Panel.Controls.Add(Me.RY2012Asterisk)
        Me.Part75Panel.Controls.Add(Me.ShortTonsToMetricTonsDivisorTextbox)
        Me.Part75Panel.Controls.Add(Me.Label30)
        Me.Part75Panel.Controls.Add(Me.Label5)
        Me.Part75Panel.Controls.Add(Me.Part75AnnualHeatInputTextbox)
        Me.Part75Panel.Controls.Add(Me.Label14)
        Me.Part75Panel.Controls.Add(Me.Label12)
        Me.Part75Panel.Controls.Add(Me.AnnualCO2MetricTonsTextbox)
        Me.Part75Panel.Controls.Add(Me.Label13)
        Me.Part75Panel.Controls.Add(Me.Label7)
        Me.Part75Panel.Controls.Add(Me.Part75AnnualCO2Textbox)
        Me.Part75Panel.Controls.Add(Me.Label8)
        Me.Part75Panel.Controls.Add(Me.Part75FuelCodeTextbox)
        Me.Part75Panel.Controls.Add(Me.Label6)
        Me.Part75Panel.Location = New System.Drawing.Point(418, 3)
        Me.Part75Panel.Name = "Part75Panel"
        Me.Part75Panel.Size = New System.Drawing.Size(410, 196)
        Me.Part75Panel.TabIndex = 1
        '
        'RY2012Note
        '
        Me.RY2012Note.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RY2012Note.ForeColor = System.Drawing.Color.DimGray
        Me.RY2012Note.Location = New System.Drawing.Point(3, 141)
        Me.RY2012Note.Name = "RY2012Note"
        Me.RY2012Note.Size = New System.Drawing.Size(396, 29)
        Me.RY2012Note.TabIndex = 14
        Me.RY2012Note.Text = "* Per-fuel annual heat input reporting was deferred until 2013. Emissions for 2010" & _
            " and 2011 must be re-reported to include this value."
        '
        'RY2012Asterisk
        '
        Me.RY2012Asterisk.AutoSize = True
        Me.RY2012Asterisk.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RY2012Asterisk.ForeColor = System.Drawing.Color.DimGray
        Me.RY2012Asterisk.Location = New System.Drawing.Point(147, 33)
        Me.RY2012Asterisk.Name = "RY2012Asterisk"
        Me.RY2012Asterisk.Size = New System.Drawing.Size(12, 15)
        Me.RY2012Asterisk.TabIndex = 13
        Me.RY2012Asterisk.Text = "*"
        '
        'ShortTonsToMetricTonsDivisorTextbox
        '
        Me.ShortTonsToMetricTonsDivisorTextbox.BackColor = System.Drawing.Color.LightBlue
        Me.ShortTonsToMetricTonsDivisorTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShortTonsToMetricTonsDivisorTextbox.Location = New System.Drawing.Point(235, 84)
        Me.ShortTonsToMetricTonsDivisorTextbox.Name = "ShortTonsToMetricTonsDivisorTextbox"
        Me.ShortTonsToMetricTonsDivisorTextbox.Size = New System.Drawing.Size(91, 21)
        Me.ShortTonsToMetricTonsDivisorTextbox.TabIndex = 9
        Me.ShortTonsToMetricTonsDivisorTextbox.Text = "1.1023"
        Me.ShortTonsToMetricTonsDivisorTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(3, 87)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(176, 15)
        Me.Label30.TabIndex = 8
        Me.Label30.Text = "Short tons to Metric tons divisor"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Chocolate
        Me.Label5.Location = New System.Drawing.Point(332, 33)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(46, 15)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "mmbtu"
        '
        'Part75AnnualHeatInputTextbox
        '
        Me.Part75AnnualHeatInputTextbox.BackColor = System.Drawing.SystemColors.Window
        Me.Part75AnnualHeatInputTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75AnnualHeatInputTextbox.Location = New System.Drawing.Point(235, 30)
        Me.Part75AnnualHeatInputTextbox.Name = "Part75AnnualHeatInputTextbox"
        Me.Part75AnnualHeatInputTextbox.Size = New System.Drawing.Size(91, 21)
        Me.Part75AnnualHeatInputTextbox.TabIndex = 3
        Me.Part75AnnualHeatInputTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.Chocolate
        Me.Label14.Location = New System.Drawing.Point(3, 33)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(144, 15)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Part 75 annual heat input"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(332, 114)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(67, 15)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "metric tons"
        '
        'AnnualCO2MetricTonsTextbox
        '
        Me.AnnualCO2MetricTonsTextbox.BackColor = System.Drawing.Color.Khaki
        Me.AnnualCO2MetricTonsTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AnnualCO2MetricTonsTextbox.Location = New System.Drawing.Point(235, 111)
        Me.AnnualCO2MetricTonsTextbox.Name = "AnnualCO2MetricTonsTextbox"
        Me.AnnualCO2MetricTonsTextbox.Size = New System.Drawing.Size(91, 21)
        Me.AnnualCO2MetricTonsTextbox.TabIndex = 11
        Me.AnnualCO2MetricTonsTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(3, 114)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(131, 15)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "Annual CO2 emissions"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Chocolate
        Me.Label7.Location = New System.Drawing.Point(332, 60)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 15)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "short tons"
        '
        'Part75AnnualCO2Textbox
        '
        Me.Part75AnnualCO2Textbox.BackColor = System.Drawing.Color.LightBlue
        Me.Part75AnnualCO2Textbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75AnnualCO2Textbox.Location = New System.Drawing.Point(235, 57)
        Me.Part75AnnualCO2Textbox.Name = "Part75AnnualCO2Textbox"
        Me.Part75AnnualCO2Textbox.Size = New System.Drawing.Size(91, 21)
        Me.Part75AnnualCO2Textbox.TabIndex = 6
        Me.Part75AnnualCO2Textbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Chocolate
        Me.Label8.Location = New System.Drawing.Point(3, 60)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(173, 15)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Part 75 annual CO2 emissions"
        '
        'Part75FuelCodeTextbox
        '
        Me.Part75FuelCodeTextbox.BackColor = System.Drawing.Color.Khaki
        Me.Part75FuelCodeTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75FuelCodeTextbox.Location = New System.Drawing.Point(235, 3)
        Me.Part75FuelCodeTextbox.Name = "Part75FuelCodeTextbox"
        Me.Part75FuelCodeTextbox.Size = New System.Drawing.Size(91, 21)
        Me.Part75FuelCodeTextbox.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Chocolate
        Me.Label6.Location = New System.Drawing.Point(3, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(105, 15)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Part 75 Fuel Code"
        '
        'CH4Panel
        '
        Me.CH4Panel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CH4Panel.Controls.Add(Me.ShowC2LinkLabel1)
        Me.CH4Panel.Controls.Add(Me.ShowA1LinkLabel1)
        Me.CH4Panel.Controls.Add(Me.CH4toCO2eMultiplerTextbox)
        Me.CH4Panel.Controls.Add(Me.Label22)
        Me.CH4Panel.Controls.Add(Me.Label19)
        Me.CH4Panel.Controls.Add(Me.AnnualCH4CO2eTextbox)
        Me.CH4Panel.Controls.Add(Me.Label20)
        Me.CH4Panel.Controls.Add(Me.Label17)
        Me.CH4Panel.Controls.Add(Me.CH4AnnualEmissionsTextbox)
        Me.CH4Panel.Controls.Add(Me.Label18)
        Me.CH4Panel.Controls.Add(Me.Label15)
        Me.CH4Panel.Controls.Add(Me.CH4EmissionFactorTextbox)
        Me.CH4Panel.Controls.Add(Me.Label16)
        Me.CH4Panel.Location = New System.Drawing.Point(3, 205)
        Me.CH4Panel.Name = "CH4Panel"
        Me.CH4Panel.Size = New System.Drawing.Size(410, 114)
        Me.CH4Panel.TabIndex = 2
        '
        'ShowC2LinkLabel1
        '
        Me.ShowC2LinkLabel1.AutoSize = True
        Me.ShowC2LinkLabel1.Location = New System.Drawing.Point(141, 6)
        Me.ShowC2LinkLabel1.Name = "ShowC2LinkLabel1"
        Me.ShowC2LinkLabel1.Size = New System.Drawing.Size(60, 15)
        Me.ShowC2LinkLabel1.TabIndex = 1
        Me.ShowC2LinkLabel1.TabStop = True
        Me.ShowC2LinkLabel1.Text = "Table C-2"
        '
        'ShowA1LinkLabel1
        '
        Me.ShowA1LinkLabel1.AutoSize = True
        Me.ShowA1LinkLabel1.Location = New System.Drawing.Point(141, 60)
        Me.ShowA1LinkLabel1.Name = "ShowA1LinkLabel1"
        Me.ShowA1LinkLabel1.Size = New System.Drawing.Size(59, 15)
        Me.ShowA1LinkLabel1.TabIndex = 8
        Me.ShowA1LinkLabel1.TabStop = True
        Me.ShowA1LinkLabel1.Text = "Table A-1"
        '
        'CH4toCO2eMultiplerTextbox
        '
        Me.CH4toCO2eMultiplerTextbox.BackColor = System.Drawing.Color.LightBlue
        Me.CH4toCO2eMultiplerTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH4toCO2eMultiplerTextbox.Location = New System.Drawing.Point(235, 57)
        Me.CH4toCO2eMultiplerTextbox.Name = "CH4toCO2eMultiplerTextbox"
        Me.CH4toCO2eMultiplerTextbox.Size = New System.Drawing.Size(91, 21)
        Me.CH4toCO2eMultiplerTextbox.TabIndex = 9
        Me.CH4toCO2eMultiplerTextbox.Text = "25"
        Me.CH4toCO2eMultiplerTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(3, 60)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(132, 15)
        Me.Label22.TabIndex = 7
        Me.Label22.Text = "CH4 to CO2e multiplier"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(332, 87)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(67, 15)
        Me.Label19.TabIndex = 12
        Me.Label19.Text = "metric tons"
        '
        'AnnualCH4CO2eTextbox
        '
        Me.AnnualCH4CO2eTextbox.BackColor = System.Drawing.SystemColors.Window
        Me.AnnualCH4CO2eTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AnnualCH4CO2eTextbox.Location = New System.Drawing.Point(235, 84)
        Me.AnnualCH4CO2eTextbox.Name = "AnnualCH4CO2eTextbox"
        Me.AnnualCH4CO2eTextbox.Size = New System.Drawing.Size(91, 21)
        Me.AnnualCH4CO2eTextbox.TabIndex = 11
        Me.AnnualCH4CO2eTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(3, 87)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(220, 15)
        Me.Label20.TabIndex = 10
        Me.Label20.Text = "Annual CH4 emissions, CO2 equivalent"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(332, 33)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(67, 15)
        Me.Label17.TabIndex = 6
        Me.Label17.Text = "metric tons"
        '
        'CH4AnnualEmissionsTextbox
        '
        Me.CH4AnnualEmissionsTextbox.BackColor = System.Drawing.Color.Khaki
        Me.CH4AnnualEmissionsTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH4AnnualEmissionsTextbox.Location = New System.Drawing.Point(235, 30)
        Me.CH4AnnualEmissionsTextbox.Name = "CH4AnnualEmissionsTextbox"
        Me.CH4AnnualEmissionsTextbox.Size = New System.Drawing.Size(91, 21)
        Me.CH4AnnualEmissionsTextbox.TabIndex = 5
        Me.CH4AnnualEmissionsTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(3, 33)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(131, 15)
        Me.Label18.TabIndex = 4
        Me.Label18.Text = "Annual CH4 emissions"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(332, 6)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(62, 15)
        Me.Label15.TabIndex = 3
        Me.Label15.Text = "kg/mmbtu"
        '
        'CH4EmissionFactorTextbox
        '
        Me.CH4EmissionFactorTextbox.BackColor = System.Drawing.Color.LightBlue
        Me.CH4EmissionFactorTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CH4EmissionFactorTextbox.Location = New System.Drawing.Point(235, 3)
        Me.CH4EmissionFactorTextbox.Name = "CH4EmissionFactorTextbox"
        Me.CH4EmissionFactorTextbox.Size = New System.Drawing.Size(91, 21)
        Me.CH4EmissionFactorTextbox.TabIndex = 2
        Me.CH4EmissionFactorTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(3, 6)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(117, 15)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "CH4 emission factor"
        '
        'N2OPanel
        '
        Me.N2OPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.N2OPanel.Controls.Add(Me.ShowC2LinkLabel2)
        Me.N2OPanel.Controls.Add(Me.ShowA1LinkLabel2)
        Me.N2OPanel.Controls.Add(Me.N2OtoCO2eMultiplerTextbox)
        Me.N2OPanel.Controls.Add(Me.Label21)
        Me.N2OPanel.Controls.Add(Me.Label23)
        Me.N2OPanel.Controls.Add(Me.AnnualN2OCO2eTextbox)
        Me.N2OPanel.Controls.Add(Me.Label24)
        Me.N2OPanel.Controls.Add(Me.Label25)
        Me.N2OPanel.Controls.Add(Me.N2OAnnualEmissionsTextbox)
        Me.N2OPanel.Controls.Add(Me.Label26)
        Me.N2OPanel.Controls.Add(Me.Label27)
        Me.N2OPanel.Controls.Add(Me.N2OEmissionFactorTextbox)
        Me.N2OPanel.Controls.Add(Me.Label28)
        Me.N2OPanel.Location = New System.Drawing.Point(418, 205)
        Me.N2OPanel.Name = "N2OPanel"
        Me.N2OPanel.Size = New System.Drawing.Size(410, 114)
        Me.N2OPanel.TabIndex = 3
        '
        'ShowC2LinkLabel2
        '
        Me.ShowC2LinkLabel2.AutoSize = True
        Me.ShowC2LinkLabel2.Location = New System.Drawing.Point(142, 6)
        Me.ShowC2LinkLabel2.Name = "ShowC2LinkLabel2"
        Me.ShowC2LinkLabel2.Size = New System.Drawing.Size(60, 15)
        Me.ShowC2LinkLabel2.TabIndex = 1
        Me.ShowC2LinkLabel2.TabStop = True
        Me.ShowC2LinkLabel2.Text = "Table C-2"
        '
        'ShowA1LinkLabel2
        '
        Me.ShowA1LinkLabel2.AutoSize = True
        Me.ShowA1LinkLabel2.Location = New System.Drawing.Point(142, 60)
        Me.ShowA1LinkLabel2.Name = "ShowA1LinkLabel2"
        Me.ShowA1LinkLabel2.Size = New System.Drawing.Size(59, 15)
        Me.ShowA1LinkLabel2.TabIndex = 8
        Me.ShowA1LinkLabel2.TabStop = True
        Me.ShowA1LinkLabel2.Text = "Table A-1"
        '
        'N2OtoCO2eMultiplerTextbox
        '
        Me.N2OtoCO2eMultiplerTextbox.BackColor = System.Drawing.Color.LightBlue
        Me.N2OtoCO2eMultiplerTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.N2OtoCO2eMultiplerTextbox.Location = New System.Drawing.Point(235, 57)
        Me.N2OtoCO2eMultiplerTextbox.Name = "N2OtoCO2eMultiplerTextbox"
        Me.N2OtoCO2eMultiplerTextbox.Size = New System.Drawing.Size(91, 21)
        Me.N2OtoCO2eMultiplerTextbox.TabIndex = 9
        Me.N2OtoCO2eMultiplerTextbox.Text = "298"
        Me.N2OtoCO2eMultiplerTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(3, 60)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(133, 15)
        Me.Label21.TabIndex = 7
        Me.Label21.Text = "N2O to CO2e multiplier"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(332, 87)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(67, 15)
        Me.Label23.TabIndex = 12
        Me.Label23.Text = "metric tons"
        '
        'AnnualN2OCO2eTextbox
        '
        Me.AnnualN2OCO2eTextbox.BackColor = System.Drawing.SystemColors.Window
        Me.AnnualN2OCO2eTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AnnualN2OCO2eTextbox.Location = New System.Drawing.Point(235, 84)
        Me.AnnualN2OCO2eTextbox.Name = "AnnualN2OCO2eTextbox"
        Me.AnnualN2OCO2eTextbox.Size = New System.Drawing.Size(91, 21)
        Me.AnnualN2OCO2eTextbox.TabIndex = 11
        Me.AnnualN2OCO2eTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(3, 87)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(221, 15)
        Me.Label24.TabIndex = 10
        Me.Label24.Text = "Annual N2O emissions, CO2 equivalent"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(332, 33)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(67, 15)
        Me.Label25.TabIndex = 6
        Me.Label25.Text = "metric tons"
        '
        'N2OAnnualEmissionsTextbox
        '
        Me.N2OAnnualEmissionsTextbox.BackColor = System.Drawing.Color.Khaki
        Me.N2OAnnualEmissionsTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.N2OAnnualEmissionsTextbox.Location = New System.Drawing.Point(235, 30)
        Me.N2OAnnualEmissionsTextbox.Name = "N2OAnnualEmissionsTextbox"
        Me.N2OAnnualEmissionsTextbox.Size = New System.Drawing.Size(91, 21)
        Me.N2OAnnualEmissionsTextbox.TabIndex = 5
        Me.N2OAnnualEmissionsTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(3, 33)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(132, 15)
        Me.Label26.TabIndex = 4
        Me.Label26.Text = "Annual N2O emissions"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(332, 6)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(62, 15)
        Me.Label27.TabIndex = 3
        Me.Label27.Text = "kg/mmbtu"
        '
        'N2OEmissionFactorTextbox
        '
        Me.N2OEmissionFactorTextbox.BackColor = System.Drawing.Color.LightBlue
        Me.N2OEmissionFactorTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.N2OEmissionFactorTextbox.Location = New System.Drawing.Point(235, 3)
        Me.N2OEmissionFactorTextbox.Name = "N2OEmissionFactorTextbox"
        Me.N2OEmissionFactorTextbox.Size = New System.Drawing.Size(91, 21)
        Me.N2OEmissionFactorTextbox.TabIndex = 2
        Me.N2OEmissionFactorTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(3, 6)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(118, 15)
        Me.Label28.TabIndex = 0
        Me.Label28.Text = "N2O emission factor"
        '
        'SubpartDFuelDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.N2OPanel)
        Me.Controls.Add(Me.CH4Panel)
        Me.Controls.Add(Me.Part75Panel)
        Me.Controls.Add(Me.GhgFuelPanel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SubpartDFuelDetails"
        Me.Size = New System.Drawing.Size(832, 323)
        Me.GhgFuelPanel.ResumeLayout(False)
        Me.GhgFuelPanel.PerformLayout()
        Me.CalcCH4andN2OYesNoPanel.ResumeLayout(False)
        Me.CalcCH4andN2OYesNoPanel.PerformLayout()
        Me.Part75Panel.ResumeLayout(False)
        Me.Part75Panel.PerformLayout()
        Me.CH4Panel.ResumeLayout(False)
        Me.CH4Panel.PerformLayout()
        Me.N2OPanel.ResumeLayout(False)
        Me.N2OPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents FuelTypeCombobox As System.Windows.Forms.ComboBox
    Private WithEvents BlendFuelNameTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents OtherFuelNameTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents Part75AnnualHeatInputTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label14 As System.Windows.Forms.Label
    Private WithEvents Label12 As System.Windows.Forms.Label
    Private WithEvents AnnualCO2MetricTonsTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents Part75AnnualCO2Textbox As System.Windows.Forms.TextBox
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents Part75FuelCodeTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents Label19 As System.Windows.Forms.Label
    Private WithEvents AnnualCH4CO2eTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label20 As System.Windows.Forms.Label
    Private WithEvents Label17 As System.Windows.Forms.Label
    Private WithEvents CH4AnnualEmissionsTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label18 As System.Windows.Forms.Label
    Private WithEvents Label15 As System.Windows.Forms.Label
    Private WithEvents CH4EmissionFactorTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label16 As System.Windows.Forms.Label
    Private WithEvents CH4toCO2eMultiplerTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label22 As System.Windows.Forms.Label
    Private WithEvents N2OtoCO2eMultiplerTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label21 As System.Windows.Forms.Label
    Private WithEvents Label23 As System.Windows.Forms.Label
    Private WithEvents AnnualN2OCO2eTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label24 As System.Windows.Forms.Label
    Private WithEvents Label25 As System.Windows.Forms.Label
    Private WithEvents N2OAnnualEmissionsTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label26 As System.Windows.Forms.Label
    Private WithEvents Label27 As System.Windows.Forms.Label
    Private WithEvents N2OEmissionFactorTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label28 As System.Windows.Forms.Label
    Private WithEvents ShortTonsToMetricTonsDivisorTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label30 As System.Windows.Forms.Label
    Private WithEvents ShowC2LinkLabel1 As System.Windows.Forms.LinkLabel
    Private WithEvents ShowA1LinkLabel1 As System.Windows.Forms.LinkLabel
    Private WithEvents ShowC2LinkLabel2 As System.Windows.Forms.LinkLabel
    Private WithEvents ShowA1LinkLabel2 As System.Windows.Forms.LinkLabel
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents Label34 As System.Windows.Forms.Label
    Private WithEvents Label35 As System.Windows.Forms.Label
    Private WithEvents GhgFuelPanel As System.Windows.Forms.Panel
    Private WithEvents Part75Panel As System.Windows.Forms.Panel
    Private WithEvents CH4Panel As System.Windows.Forms.Panel
    Private WithEvents N2OPanel As System.Windows.Forms.Panel
    Private WithEvents CalcCH4andN2ONoRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents CalcCH4andN2OYesRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents RY2012Note As System.Windows.Forms.Label
    Private WithEvents RY2012Asterisk As System.Windows.Forms.Label
    Private WithEvents IsBiogenicFuelCheckbox As System.Windows.Forms.CheckBox
    Private WithEvents CalcCH4andN2OYesNoPanel As System.Windows.Forms.Panel

End Class
