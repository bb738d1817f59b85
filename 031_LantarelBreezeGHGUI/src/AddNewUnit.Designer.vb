<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddNewUnit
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
        Me.lblSelectType = New System.Windows.Forms.Label
        Me.lblPart75Unit = New System.Windows.Forms.Label
        Me.radPart75CO2TonsG4 = New System.Windows.Forms.RadioButton
        Me.radPart75GasOilOnly = New System.Windows.Forms.RadioButton
        Me.radPart75CO2Flow = New System.Windows.Forms.RadioButton
        Me.radPart75LME = New System.Windows.Forms.RadioButton
        Me.lblOtherUnit = New System.Windows.Forms.Label
        Me.radSingleUnitTier4 = New System.Windows.Forms.RadioButton
        Me.radSingleUnitTier2EqC2a = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.Part75OrisTextbox = New System.Windows.Forms.TextBox
        Me.Part75UspIDTextbox = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.OtherUnitDescription = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.OtherUnitName = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.radPart75CO2TonsCEMS = New System.Windows.Forms.RadioButton
        Me.radPart75CO2TonsLME = New System.Windows.Forms.RadioButton
        Me.radPart75CO2TonsG1 = New System.Windows.Forms.RadioButton
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.OtherPlantcodeTextbox = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblSelectType
        '
        Me.lblSelectType.AutoSize = True
        Me.lblSelectType.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectType.Location = New System.Drawing.Point(3, 10)
        Me.lblSelectType.Name = "lblSelectType"
        Me.lblSelectType.Size = New System.Drawing.Size(216, 20)
        Me.lblSelectType.TabIndex = 0
        Me.lblSelectType.Text = "Select the type of unit to add:"
        '
        'lblPart75Unit
        '
        Me.lblPart75Unit.AutoSize = True
        Me.lblPart75Unit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPart75Unit.Location = New System.Drawing.Point(34, 39)
        Me.lblPart75Unit.Name = "lblPart75Unit"
        Me.lblPart75Unit.Size = New System.Drawing.Size(102, 20)
        Me.lblPart75Unit.TabIndex = 1
        Me.lblPart75Unit.Text = "Part 75 unit"
        '
        'radPart75CO2TonsG4
        '
        Me.radPart75CO2TonsG4.AutoSize = True
        Me.radPart75CO2TonsG4.Checked = True
        Me.radPart75CO2TonsG4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radPart75CO2TonsG4.Location = New System.Drawing.Point(58, 120)
        Me.radPart75CO2TonsG4.Name = "radPart75CO2TonsG4"
        Me.radPart75CO2TonsG4.Size = New System.Drawing.Size(385, 19)
        Me.radPart75CO2TonsG4.TabIndex = 6
        Me.radPart75CO2TonsG4.TabStop = True
        Me.radPart75CO2TonsG4.Tag = "7500"
        Me.radPart75CO2TonsG4.Text = "Unit reports CO2 tons for ARP or RGGI, using Part 75 Equation G-4"
        Me.radPart75CO2TonsG4.UseVisualStyleBackColor = True
        '
        'radPart75GasOilOnly
        '
        Me.radPart75GasOilOnly.AutoSize = True
        Me.radPart75GasOilOnly.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radPart75GasOilOnly.Location = New System.Drawing.Point(58, 220)
        Me.radPart75GasOilOnly.Name = "radPart75GasOilOnly"
        Me.radPart75GasOilOnly.Size = New System.Drawing.Size(321, 19)
        Me.radPart75GasOilOnly.TabIndex = 14
        Me.radPart75GasOilOnly.Tag = "7541"
        Me.radPart75GasOilOnly.Text = "Gas/oil only (75 Appendix D), reports annual heat input"
        Me.radPart75GasOilOnly.UseVisualStyleBackColor = True
        '
        'radPart75CO2Flow
        '
        Me.radPart75CO2Flow.AutoSize = True
        Me.radPart75CO2Flow.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radPart75CO2Flow.Location = New System.Drawing.Point(58, 245)
        Me.radPart75CO2Flow.Name = "radPart75CO2Flow"
        Me.radPart75CO2Flow.Size = New System.Drawing.Size(356, 19)
        Me.radPart75CO2Flow.TabIndex = 17
        Me.radPart75CO2Flow.Tag = "7542"
        Me.radPart75CO2Flow.Text = "CO2/O2 and stack flow from CEMS, reports annual heat input"
        Me.radPart75CO2Flow.UseVisualStyleBackColor = True
        '
        'radPart75LME
        '
        Me.radPart75LME.AutoSize = True
        Me.radPart75LME.Enabled = False
        Me.radPart75LME.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radPart75LME.Location = New System.Drawing.Point(58, 270)
        Me.radPart75LME.Name = "radPart75LME"
        Me.radPart75LME.Size = New System.Drawing.Size(260, 19)
        Me.radPart75LME.TabIndex = 20
        Me.radPart75LME.Tag = "7540"
        Me.radPart75LME.Text = "LME, gas/oil only, reports annual heat input"
        Me.radPart75LME.UseVisualStyleBackColor = True
        '
        'lblOtherUnit
        '
        Me.lblOtherUnit.AutoSize = True
        Me.lblOtherUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOtherUnit.Location = New System.Drawing.Point(34, 301)
        Me.lblOtherUnit.Name = "lblOtherUnit"
        Me.lblOtherUnit.Size = New System.Drawing.Size(89, 20)
        Me.lblOtherUnit.TabIndex = 23
        Me.lblOtherUnit.Text = "Other unit"
        '
        'radSingleUnitTier4
        '
        Me.radSingleUnitTier4.AutoSize = True
        Me.radSingleUnitTier4.Enabled = False
        Me.radSingleUnitTier4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radSingleUnitTier4.Location = New System.Drawing.Point(58, 410)
        Me.radSingleUnitTier4.Name = "radSingleUnitTier4"
        Me.radSingleUnitTier4.Size = New System.Drawing.Size(196, 19)
        Me.radSingleUnitTier4.TabIndex = 30
        Me.radSingleUnitTier4.Tag = "1400"
        Me.radSingleUnitTier4.Text = "Single unit using Tier 4 (CEMS)"
        Me.radSingleUnitTier4.UseVisualStyleBackColor = True
        '
        'radSingleUnitTier2EqC2a
        '
        Me.radSingleUnitTier2EqC2a.Enabled = False
        Me.radSingleUnitTier2EqC2a.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radSingleUnitTier2EqC2a.Location = New System.Drawing.Point(58, 435)
        Me.radSingleUnitTier2EqC2a.Name = "radSingleUnitTier2EqC2a"
        Me.radSingleUnitTier2EqC2a.Size = New System.Drawing.Size(388, 38)
        Me.radSingleUnitTier2EqC2a.TabIndex = 32
        Me.radSingleUnitTier2EqC2a.Tag = "1200"
        Me.radSingleUnitTier2EqC2a.Text = "Single unit using Tier 2 / Equation C-2a  (Annual fuel combusted, measured HHV, de" & _
            "fault CO2 emission factor)"
        Me.radSingleUnitTier2EqC2a.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(55, 69)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "ORIS"
        '
        'Part75OrisTextbox
        '
        Me.Part75OrisTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75OrisTextbox.Location = New System.Drawing.Point(165, 66)
        Me.Part75OrisTextbox.MaxLength = 6
        Me.Part75OrisTextbox.Name = "Part75OrisTextbox"
        Me.Part75OrisTextbox.Size = New System.Drawing.Size(74, 21)
        Me.Part75OrisTextbox.TabIndex = 3
        '
        'Part75UspIDTextbox
        '
        Me.Part75UspIDTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75UspIDTextbox.Location = New System.Drawing.Point(165, 93)
        Me.Part75UspIDTextbox.MaxLength = 6
        Me.Part75UspIDTextbox.Name = "Part75UspIDTextbox"
        Me.Part75UspIDTextbox.Size = New System.Drawing.Size(74, 21)
        Me.Part75UspIDTextbox.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(55, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Unit/stack/pipe ID"
        '
        'OtherUnitDescription
        '
        Me.OtherUnitDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OtherUnitDescription.Location = New System.Drawing.Point(200, 356)
        Me.OtherUnitDescription.Name = "OtherUnitDescription"
        Me.OtherUnitDescription.Size = New System.Drawing.Size(142, 21)
        Me.OtherUnitDescription.TabIndex = 27
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(55, 359)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 15)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "Unit description"
        '
        'OtherUnitName
        '
        Me.OtherUnitName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OtherUnitName.Location = New System.Drawing.Point(200, 329)
        Me.OtherUnitName.Name = "OtherUnitName"
        Me.OtherUnitName.Size = New System.Drawing.Size(142, 21)
        Me.OtherUnitName.TabIndex = 25
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(55, 332)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 15)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "Unit name"
        '
        'radPart75CO2TonsCEMS
        '
        Me.radPart75CO2TonsCEMS.AutoSize = True
        Me.radPart75CO2TonsCEMS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radPart75CO2TonsCEMS.Location = New System.Drawing.Point(58, 145)
        Me.radPart75CO2TonsCEMS.Name = "radPart75CO2TonsCEMS"
        Me.radPart75CO2TonsCEMS.Size = New System.Drawing.Size(333, 19)
        Me.radPart75CO2TonsCEMS.TabIndex = 8
        Me.radPart75CO2TonsCEMS.Tag = "7501"
        Me.radPart75CO2TonsCEMS.Text = "Unit reports CO2 tons for ARP or RGGI, using CO2 CEMS"
        Me.radPart75CO2TonsCEMS.UseVisualStyleBackColor = True
        '
        'radPart75CO2TonsLME
        '
        Me.radPart75CO2TonsLME.AutoSize = True
        Me.radPart75CO2TonsLME.Enabled = False
        Me.radPart75CO2TonsLME.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radPart75CO2TonsLME.Location = New System.Drawing.Point(58, 170)
        Me.radPart75CO2TonsLME.Name = "radPart75CO2TonsLME"
        Me.radPart75CO2TonsLME.Size = New System.Drawing.Size(350, 19)
        Me.radPart75CO2TonsLME.TabIndex = 10
        Me.radPart75CO2TonsLME.Tag = "7502"
        Me.radPart75CO2TonsLME.Text = "Unit reports CO2 tons for ARP or RGGI, LME [75.19(c)(4)(iii)]"
        Me.radPart75CO2TonsLME.UseVisualStyleBackColor = True
        '
        'radPart75CO2TonsG1
        '
        Me.radPart75CO2TonsG1.AutoSize = True
        Me.radPart75CO2TonsG1.Enabled = False
        Me.radPart75CO2TonsG1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radPart75CO2TonsG1.Location = New System.Drawing.Point(58, 195)
        Me.radPart75CO2TonsG1.Name = "radPart75CO2TonsG1"
        Me.radPart75CO2TonsG1.Size = New System.Drawing.Size(385, 19)
        Me.radPart75CO2TonsG1.TabIndex = 12
        Me.radPart75CO2TonsG1.Tag = "7503"
        Me.radPart75CO2TonsG1.Text = "Unit reports CO2 tons for ARP or RGGI, using Part 75 Equation G-1"
        Me.radPart75CO2TonsG1.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.DimGray
        Me.Label14.Location = New System.Drawing.Point(467, 122)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(79, 15)
        Me.Label14.TabIndex = 7
        Me.Label14.Text = "98 Subpart D"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.DimGray
        Me.Label5.Location = New System.Drawing.Point(590, 222)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 15)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "98.33(a)(5)(i)"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.DimGray
        Me.Label6.Location = New System.Drawing.Point(467, 147)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(79, 15)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "98 Subpart D"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.DimGray
        Me.Label7.Location = New System.Drawing.Point(467, 172)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(79, 15)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "98 Subpart D"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.DimGray
        Me.Label8.Location = New System.Drawing.Point(467, 197)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(79, 15)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "98 Subpart D"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.DimGray
        Me.Label9.Location = New System.Drawing.Point(590, 247)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(85, 15)
        Me.Label9.TabIndex = 19
        Me.Label9.Text = "98.33(a)(5)(iii)"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.DimGray
        Me.Label11.Location = New System.Drawing.Point(590, 272)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(82, 15)
        Me.Label11.TabIndex = 22
        Me.Label11.Text = "98.33(a)(5)(ii)"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.DimGray
        Me.Label10.Location = New System.Drawing.Point(467, 222)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(117, 15)
        Me.Label10.TabIndex = 15
        Me.Label10.Text = "98 Subpart C Type 6"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.DimGray
        Me.Label12.Location = New System.Drawing.Point(467, 247)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(117, 15)
        Me.Label12.TabIndex = 18
        Me.Label12.Text = "98 Subpart C Type 6"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.DimGray
        Me.Label13.Location = New System.Drawing.Point(467, 272)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(117, 15)
        Me.Label13.TabIndex = 21
        Me.Label13.Text = "98 Subpart C Type 6"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.Color.DimGray
        Me.Label15.Location = New System.Drawing.Point(467, 412)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(117, 15)
        Me.Label15.TabIndex = 31
        Me.Label15.Text = "98 Subpart C Type 2"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.DimGray
        Me.Label16.Location = New System.Drawing.Point(467, 447)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(117, 15)
        Me.Label16.TabIndex = 33
        Me.Label16.Text = "98 Subpart C Type 1"
        '
        'OtherPlantcodeTextbox
        '
        Me.OtherPlantcodeTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OtherPlantcodeTextbox.Location = New System.Drawing.Point(200, 383)
        Me.OtherPlantcodeTextbox.Name = "OtherPlantcodeTextbox"
        Me.OtherPlantcodeTextbox.Size = New System.Drawing.Size(74, 21)
        Me.OtherPlantcodeTextbox.TabIndex = 29
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(55, 386)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(139, 15)
        Me.Label17.TabIndex = 28
        Me.Label17.Text = "Plant code (ORIS), if any"
        '
        'AddNewUnit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.OtherPlantcodeTextbox)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.radPart75CO2TonsG1)
        Me.Controls.Add(Me.radPart75CO2TonsLME)
        Me.Controls.Add(Me.radPart75CO2TonsCEMS)
        Me.Controls.Add(Me.OtherUnitDescription)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.OtherUnitName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Part75UspIDTextbox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Part75OrisTextbox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.radSingleUnitTier2EqC2a)
        Me.Controls.Add(Me.radSingleUnitTier4)
        Me.Controls.Add(Me.lblOtherUnit)
        Me.Controls.Add(Me.radPart75LME)
        Me.Controls.Add(Me.radPart75CO2Flow)
        Me.Controls.Add(Me.radPart75GasOilOnly)
        Me.Controls.Add(Me.radPart75CO2TonsG4)
        Me.Controls.Add(Me.lblPart75Unit)
        Me.Controls.Add(Me.lblSelectType)
        Me.Name = "AddNewUnit"
        Me.Size = New System.Drawing.Size(693, 491)
        Me.Tag = "7503"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblSelectType As System.Windows.Forms.Label
    Private WithEvents lblPart75Unit As System.Windows.Forms.Label
    Private WithEvents radPart75CO2TonsG4 As System.Windows.Forms.RadioButton
    Private WithEvents radPart75GasOilOnly As System.Windows.Forms.RadioButton
    Private WithEvents radPart75CO2Flow As System.Windows.Forms.RadioButton
    Private WithEvents radPart75LME As System.Windows.Forms.RadioButton
    Private WithEvents lblOtherUnit As System.Windows.Forms.Label
    Private WithEvents radSingleUnitTier4 As System.Windows.Forms.RadioButton
    Private WithEvents radSingleUnitTier2EqC2a As System.Windows.Forms.RadioButton
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Part75OrisTextbox As System.Windows.Forms.TextBox
    Private WithEvents Part75UspIDTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents OtherUnitDescription As System.Windows.Forms.TextBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents OtherUnitName As System.Windows.Forms.TextBox
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents radPart75CO2TonsCEMS As System.Windows.Forms.RadioButton
    Private WithEvents radPart75CO2TonsLME As System.Windows.Forms.RadioButton
    Private WithEvents radPart75CO2TonsG1 As System.Windows.Forms.RadioButton
    Private WithEvents Label14 As System.Windows.Forms.Label
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents Label12 As System.Windows.Forms.Label
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents Label15 As System.Windows.Forms.Label
    Private WithEvents Label16 As System.Windows.Forms.Label
    Private WithEvents OtherPlantcodeTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label17 As System.Windows.Forms.Label

End Class
