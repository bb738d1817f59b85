<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SubpartAFacilityInfo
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
        Me.FacilityInfoPanel = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PlantCodeRadioButtonNo = New System.Windows.Forms.RadioButton()
        Me.PlantCodeRadioButtonYes = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FacilityAddressStreet2Textbox = New System.Windows.Forms.TextBox()
        Me.NAICSLookupTextbox = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.FacilityIDTextbox = New System.Windows.Forms.TextBox()
        Me.SecondaryNAICSTextbox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.FacilityNameTextbox = New System.Windows.Forms.TextBox()
        Me.PrimaryNAICSTextbox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.FacilityAddressStreetTextbox = New System.Windows.Forms.TextBox()
        Me.FacilityAddressPostalCodeTextbox = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.FacilityAddressCityTextbox = New System.Windows.Forms.TextBox()
        Me.FacilityAddressStateTextbox = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ParentCompanyPanel = New System.Windows.Forms.Panel()
        Me.ParentCompanyTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ParentCompanyTitles = New Lantarel.BreezeGHG.UI.ParentCompanyInfo()
        Me.AddParentCompanyButton = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.FacilityInfoPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ParentCompanyPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'FacilityInfoPanel
        '
        Me.FacilityInfoPanel.Controls.Add(Me.Panel1)
        Me.FacilityInfoPanel.Controls.Add(Me.Label1)
        Me.FacilityInfoPanel.Controls.Add(Me.FacilityAddressStreet2Textbox)
        Me.FacilityInfoPanel.Controls.Add(Me.NAICSLookupTextbox)
        Me.FacilityInfoPanel.Controls.Add(Me.Label13)
        Me.FacilityInfoPanel.Controls.Add(Me.FacilityIDTextbox)
        Me.FacilityInfoPanel.Controls.Add(Me.SecondaryNAICSTextbox)
        Me.FacilityInfoPanel.Controls.Add(Me.Label3)
        Me.FacilityInfoPanel.Controls.Add(Me.Label11)
        Me.FacilityInfoPanel.Controls.Add(Me.Label4)
        Me.FacilityInfoPanel.Controls.Add(Me.Label10)
        Me.FacilityInfoPanel.Controls.Add(Me.FacilityNameTextbox)
        Me.FacilityInfoPanel.Controls.Add(Me.PrimaryNAICSTextbox)
        Me.FacilityInfoPanel.Controls.Add(Me.Label5)
        Me.FacilityInfoPanel.Controls.Add(Me.Label9)
        Me.FacilityInfoPanel.Controls.Add(Me.FacilityAddressStreetTextbox)
        Me.FacilityInfoPanel.Controls.Add(Me.FacilityAddressPostalCodeTextbox)
        Me.FacilityInfoPanel.Controls.Add(Me.Label6)
        Me.FacilityInfoPanel.Controls.Add(Me.Label8)
        Me.FacilityInfoPanel.Controls.Add(Me.FacilityAddressCityTextbox)
        Me.FacilityInfoPanel.Controls.Add(Me.FacilityAddressStateTextbox)
        Me.FacilityInfoPanel.Controls.Add(Me.Label7)
        Me.FacilityInfoPanel.Location = New System.Drawing.Point(3, 3)
        Me.FacilityInfoPanel.Name = "FacilityInfoPanel"
        Me.FacilityInfoPanel.Size = New System.Drawing.Size(577, 265)
        Me.FacilityInfoPanel.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PlantCodeRadioButtonNo)
        Me.Panel1.Controls.Add(Me.PlantCodeRadioButtonYes)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Location = New System.Drawing.Point(0, 231)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(577, 23)
        Me.Panel1.TabIndex = 22
        '
        'PlantCodeRadioButtonNo
        '
        Me.PlantCodeRadioButtonNo.AutoSize = True
        Me.PlantCodeRadioButtonNo.Location = New System.Drawing.Point(474, 0)
        Me.PlantCodeRadioButtonNo.Name = "PlantCodeRadioButtonNo"
        Me.PlantCodeRadioButtonNo.Size = New System.Drawing.Size(41, 19)
        Me.PlantCodeRadioButtonNo.TabIndex = 23
        Me.PlantCodeRadioButtonNo.Text = "No"
        Me.PlantCodeRadioButtonNo.UseVisualStyleBackColor = True
        '
        'PlantCodeRadioButtonYes
        '
        Me.PlantCodeRadioButtonYes.AutoSize = True
        Me.PlantCodeRadioButtonYes.Checked = True
        Me.PlantCodeRadioButtonYes.Location = New System.Drawing.Point(408, 0)
        Me.PlantCodeRadioButtonYes.Name = "PlantCodeRadioButtonYes"
        Me.PlantCodeRadioButtonYes.Size = New System.Drawing.Size(45, 19)
        Me.PlantCodeRadioButtonYes.TabIndex = 22
        Me.PlantCodeRadioButtonYes.TabStop = True
        Me.PlantCodeRadioButtonYes.Text = "Yes"
        Me.PlantCodeRadioButtonYes.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(383, 15)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Does the facility have an ORIS Code or an EPA-assigned Plant Code?"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label1.Location = New System.Drawing.Point(308, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(236, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Not an ORIS code; find the facility ID in e-GGRT"
        '
        'FacilityAddressStreet2Textbox
        '
        Me.FacilityAddressStreet2Textbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FacilityAddressStreet2Textbox.Location = New System.Drawing.Point(172, 104)
        Me.FacilityAddressStreet2Textbox.Name = "FacilityAddressStreet2Textbox"
        Me.FacilityAddressStreet2Textbox.Size = New System.Drawing.Size(392, 21)
        Me.FacilityAddressStreet2Textbox.TabIndex = 8
        '
        'NAICSLookupTextbox
        '
        Me.NAICSLookupTextbox.BackColor = System.Drawing.SystemColors.Control
        Me.NAICSLookupTextbox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NAICSLookupTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NAICSLookupTextbox.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.NAICSLookupTextbox.Location = New System.Drawing.Point(311, 186)
        Me.NAICSLookupTextbox.Multiline = True
        Me.NAICSLookupTextbox.Name = "NAICSLookupTextbox"
        Me.NAICSLookupTextbox.ReadOnly = True
        Me.NAICSLookupTextbox.Size = New System.Drawing.Size(253, 30)
        Me.NAICSLookupTextbox.TabIndex = 20
        Me.NAICSLookupTextbox.TabStop = False
        Me.NAICSLookupTextbox.Text = "Lookup NAICS codes at http://www.census.gov/eos/www/naics/"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.Label13.Location = New System.Drawing.Point(3, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(142, 20)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Facility Information"
        '
        'FacilityIDTextbox
        '
        Me.FacilityIDTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FacilityIDTextbox.Location = New System.Drawing.Point(172, 23)
        Me.FacilityIDTextbox.Name = "FacilityIDTextbox"
        Me.FacilityIDTextbox.Size = New System.Drawing.Size(97, 21)
        Me.FacilityIDTextbox.TabIndex = 2
        '
        'SecondaryNAICSTextbox
        '
        Me.SecondaryNAICSTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SecondaryNAICSTextbox.Location = New System.Drawing.Point(172, 185)
        Me.SecondaryNAICSTextbox.Name = "SecondaryNAICSTextbox"
        Me.SecondaryNAICSTextbox.Size = New System.Drawing.Size(97, 21)
        Me.SecondaryNAICSTextbox.TabIndex = 19
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 15)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "GHGRP Facility ID"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(4, 189)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(162, 39)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Second Primary NAICS Code (optional)"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(4, 54)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(81, 15)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Facility Name"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label10.Location = New System.Drawing.Point(308, 164)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(230, 13)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "221112 = Fossil Fuel Electric Power Generation"
        '
        'FacilityNameTextbox
        '
        Me.FacilityNameTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FacilityNameTextbox.Location = New System.Drawing.Point(172, 50)
        Me.FacilityNameTextbox.Name = "FacilityNameTextbox"
        Me.FacilityNameTextbox.Size = New System.Drawing.Size(392, 21)
        Me.FacilityNameTextbox.TabIndex = 5
        '
        'PrimaryNAICSTextbox
        '
        Me.PrimaryNAICSTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrimaryNAICSTextbox.Location = New System.Drawing.Point(172, 158)
        Me.PrimaryNAICSTextbox.Name = "PrimaryNAICSTextbox"
        Me.PrimaryNAICSTextbox.Size = New System.Drawing.Size(97, 21)
        Me.PrimaryNAICSTextbox.TabIndex = 16
        Me.PrimaryNAICSTextbox.Text = "221112"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(4, 81)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(91, 15)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Facility Address"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(4, 162)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(119, 15)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Primary NAICS Code"
        '
        'FacilityAddressStreetTextbox
        '
        Me.FacilityAddressStreetTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FacilityAddressStreetTextbox.Location = New System.Drawing.Point(172, 77)
        Me.FacilityAddressStreetTextbox.Name = "FacilityAddressStreetTextbox"
        Me.FacilityAddressStreetTextbox.Size = New System.Drawing.Size(392, 21)
        Me.FacilityAddressStreetTextbox.TabIndex = 7
        '
        'FacilityAddressPostalCodeTextbox
        '
        Me.FacilityAddressPostalCodeTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FacilityAddressPostalCodeTextbox.Location = New System.Drawing.Point(474, 131)
        Me.FacilityAddressPostalCodeTextbox.Name = "FacilityAddressPostalCodeTextbox"
        Me.FacilityAddressPostalCodeTextbox.Size = New System.Drawing.Size(64, 21)
        Me.FacilityAddressPostalCodeTextbox.TabIndex = 14
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(140, 134)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(26, 15)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "City"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(444, 134)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(24, 15)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Zip"
        '
        'FacilityAddressCityTextbox
        '
        Me.FacilityAddressCityTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FacilityAddressCityTextbox.Location = New System.Drawing.Point(172, 131)
        Me.FacilityAddressCityTextbox.Name = "FacilityAddressCityTextbox"
        Me.FacilityAddressCityTextbox.Size = New System.Drawing.Size(153, 21)
        Me.FacilityAddressCityTextbox.TabIndex = 10
        '
        'FacilityAddressStateTextbox
        '
        Me.FacilityAddressStateTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FacilityAddressStateTextbox.Location = New System.Drawing.Point(381, 131)
        Me.FacilityAddressStateTextbox.Name = "FacilityAddressStateTextbox"
        Me.FacilityAddressStateTextbox.Size = New System.Drawing.Size(41, 21)
        Me.FacilityAddressStateTextbox.TabIndex = 12
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(340, 134)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(35, 15)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "State"
        '
        'ParentCompanyPanel
        '
        Me.ParentCompanyPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ParentCompanyPanel.Controls.Add(Me.ParentCompanyTableLayoutPanel)
        Me.ParentCompanyPanel.Controls.Add(Me.ParentCompanyTitles)
        Me.ParentCompanyPanel.Controls.Add(Me.AddParentCompanyButton)
        Me.ParentCompanyPanel.Controls.Add(Me.Label12)
        Me.ParentCompanyPanel.Location = New System.Drawing.Point(3, 274)
        Me.ParentCompanyPanel.Name = "ParentCompanyPanel"
        Me.ParentCompanyPanel.Size = New System.Drawing.Size(578, 211)
        Me.ParentCompanyPanel.TabIndex = 22
        '
        'ParentCompanyTableLayoutPanel
        '
        Me.ParentCompanyTableLayoutPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ParentCompanyTableLayoutPanel.ColumnCount = 1
        Me.ParentCompanyTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ParentCompanyTableLayoutPanel.Location = New System.Drawing.Point(0, 74)
        Me.ParentCompanyTableLayoutPanel.Name = "ParentCompanyTableLayoutPanel"
        Me.ParentCompanyTableLayoutPanel.RowCount = 1
        Me.ParentCompanyTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.ParentCompanyTableLayoutPanel.Size = New System.Drawing.Size(578, 134)
        Me.ParentCompanyTableLayoutPanel.TabIndex = 4
        '
        'ParentCompanyTitles
        '
        Me.ParentCompanyTitles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ParentCompanyTitles.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ParentCompanyTitles.Location = New System.Drawing.Point(4, 52)
        Me.ParentCompanyTitles.Name = "ParentCompanyTitles"
        Me.ParentCompanyTitles.ShowTitles = True
        Me.ParentCompanyTitles.Size = New System.Drawing.Size(571, 25)
        Me.ParentCompanyTitles.TabIndex = 3
        '
        'AddParentCompanyButton
        '
        Me.AddParentCompanyButton.Location = New System.Drawing.Point(7, 23)
        Me.AddParentCompanyButton.Name = "AddParentCompanyButton"
        Me.AddParentCompanyButton.Size = New System.Drawing.Size(75, 23)
        Me.AddParentCompanyButton.TabIndex = 1
        Me.AddParentCompanyButton.Text = "Add"
        Me.AddParentCompanyButton.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.Label12.Location = New System.Drawing.Point(3, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(212, 20)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Parent Company Information"
        '
        'SubpartAFacilityInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.ParentCompanyPanel)
        Me.Controls.Add(Me.FacilityInfoPanel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SubpartAFacilityInfo"
        Me.Size = New System.Drawing.Size(584, 488)
        Me.FacilityInfoPanel.ResumeLayout(False)
        Me.FacilityInfoPanel.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ParentCompanyPanel.ResumeLayout(False)
        Me.ParentCompanyPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FacilityInfoPanel As System.Windows.Forms.Panel
    Private WithEvents FacilityAddressStreet2Textbox As System.Windows.Forms.TextBox
    Private WithEvents NAICSLookupTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents FacilityIDTextbox As System.Windows.Forms.TextBox
    Private WithEvents SecondaryNAICSTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents FacilityNameTextbox As System.Windows.Forms.TextBox
    Private WithEvents PrimaryNAICSTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents FacilityAddressStreetTextbox As System.Windows.Forms.TextBox
    Private WithEvents FacilityAddressPostalCodeTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents FacilityAddressCityTextbox As System.Windows.Forms.TextBox
    Private WithEvents FacilityAddressStateTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents Label12 As System.Windows.Forms.Label
    Private WithEvents AddParentCompanyButton As System.Windows.Forms.Button
    Private WithEvents ParentCompanyPanel As System.Windows.Forms.Panel
    Private WithEvents ParentCompanyTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Private WithEvents ParentCompanyTitles As ParentCompanyInfo
    Private WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents PlantCodeRadioButtonNo As System.Windows.Forms.RadioButton
    Private WithEvents PlantCodeRadioButtonYes As System.Windows.Forms.RadioButton
    Private WithEvents Label2 As System.Windows.Forms.Label

End Class
