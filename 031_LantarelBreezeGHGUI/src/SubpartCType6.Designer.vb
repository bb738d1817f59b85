<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SubpartCType6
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
        Me.components = New System.ComponentModel.Container()
        Me.AppendixG4Panel = New System.Windows.Forms.Panel()
        Me.G4MissingHHVHours = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.G4MissingFuelFlowHours = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.WizardImportPanel = New System.Windows.Forms.Panel()
        Me.WizardImportPanelInner = New System.Windows.Forms.Panel()
        Me.FolderBrowseButton = New System.Windows.Forms.Button()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Part75ImportFolderTextbox = New System.Windows.Forms.TextBox()
        Me.Part75ImportUspIDTextbox = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Part75ImportOrisTextbox = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.ImportDataButton = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Part75ImportQ4XmlFileTextbox = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Part75ImportQ1XmlFileTextbox = New System.Windows.Forms.TextBox()
        Me.Q1BrowseButton = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Q2BrowseButton = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Part75ImportQ2XmlFileTextbox = New System.Windows.Forms.TextBox()
        Me.Part75ImportQ3XmlFileTextbox = New System.Windows.Forms.TextBox()
        Me.Q3BrowseButton = New System.Windows.Forms.Button()
        Me.Q4BrowseButton = New System.Windows.Forms.Button()
        Me.FindFilesLabel = New System.Windows.Forms.Label()
        Me.FindFilesButton = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.TotalAnnualBioCO2ShortTonsTextbox = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.ShortTonsToMetricTonsDivisorTextbox = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TotalAnnualBioCO2MetricTonsTextbox = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TotalAnnualCO2MetricTonsTextbox = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TotalAnnualCO2ShortTonsTextbox = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.UnitInfoPanel = New System.Windows.Forms.Panel()
        Me.HIMethodologyTextbox = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.RemoveUnitButton = New System.Windows.Forms.Button()
        Me.MethodologyEndDateTextbox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.MethodologyStartDateTextbox = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CO2MethodologyTextbox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UnitTypeTextbox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.UnitDescriptionTextbox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.UspIDTextbox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.FuelDetailsPanel = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Part75TotalAnnualHeatInputTextbox = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.ShowFuelDetailsCheckbox = New System.Windows.Forms.CheckBox()
        Me.RemoveFuelButton = New System.Windows.Forms.Button()
        Me.FuelDetailsTabControl = New System.Windows.Forms.TabControl()
        Me.Fuel1TabPage = New System.Windows.Forms.TabPage()
        Me.SubpartCType6FuelDetails1 = New Lantarel.BreezeGHG.UI.SubpartCType6FuelDetails()
        Me.AddFuelButton = New System.Windows.Forms.Button()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.CalculatePanel = New System.Windows.Forms.Panel()
        Me.CalculatePanelInner = New System.Windows.Forms.Panel()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.CalculateButton = New System.Windows.Forms.Button()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.CemsPanel = New System.Windows.Forms.Panel()
        Me.CemsSubstMoistureHours = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.CemsSubstStackFlowHours = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.CemsSubstCO2Hours = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.FixLayoutPanelPositionTimer = New System.Windows.Forms.Timer(Me.components)
        Me.UnitOrisTextbox = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.AppendixG4Panel.SuspendLayout()
        Me.WizardImportPanel.SuspendLayout()
        Me.WizardImportPanelInner.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.UnitInfoPanel.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.FuelDetailsPanel.SuspendLayout()
        Me.FuelDetailsTabControl.SuspendLayout()
        Me.Fuel1TabPage.SuspendLayout()
        Me.CalculatePanel.SuspendLayout()
        Me.CalculatePanelInner.SuspendLayout()
        Me.CemsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'AppendixG4Panel
        '
        Me.AppendixG4Panel.Controls.Add(Me.G4MissingHHVHours)
        Me.AppendixG4Panel.Controls.Add(Me.Label18)
        Me.AppendixG4Panel.Controls.Add(Me.Label19)
        Me.AppendixG4Panel.Controls.Add(Me.G4MissingFuelFlowHours)
        Me.AppendixG4Panel.Controls.Add(Me.Label20)
        Me.AppendixG4Panel.Location = New System.Drawing.Point(3, 871)
        Me.AppendixG4Panel.Name = "AppendixG4Panel"
        Me.AppendixG4Panel.Size = New System.Drawing.Size(436, 105)
        Me.AppendixG4Panel.TabIndex = 6
        '
        'G4MissingHHVHours
        '
        Me.G4MissingHHVHours.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.G4MissingHHVHours.Location = New System.Drawing.Point(278, 61)
        Me.G4MissingHHVHours.Name = "G4MissingHHVHours"
        Me.G4MissingHHVHours.Size = New System.Drawing.Size(97, 21)
        Me.G4MissingHHVHours.TabIndex = 4
        Me.G4MissingHHVHours.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.Chocolate
        Me.Label18.Location = New System.Drawing.Point(4, 61)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(268, 34)
        Me.Label18.TabIndex = 3
        Me.Label18.Text = "Total number of operating hours during the year that HHV (GCV) was missing or sub" & _
            "stituted"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.Label19.Location = New System.Drawing.Point(3, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(176, 20)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "Appendix D & G Details"
        Me.Label19.UseMnemonic = False
        '
        'G4MissingFuelFlowHours
        '
        Me.G4MissingFuelFlowHours.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.G4MissingFuelFlowHours.Location = New System.Drawing.Point(278, 27)
        Me.G4MissingFuelFlowHours.Name = "G4MissingFuelFlowHours"
        Me.G4MissingFuelFlowHours.Size = New System.Drawing.Size(97, 21)
        Me.G4MissingFuelFlowHours.TabIndex = 2
        Me.G4MissingFuelFlowHours.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.Color.Chocolate
        Me.Label20.Location = New System.Drawing.Point(4, 27)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(268, 34)
        Me.Label20.TabIndex = 1
        Me.Label20.Text = "Total number of operating hours during the year that fuel flow rate was missing"
        '
        'WizardImportPanel
        '
        Me.WizardImportPanel.BackColor = System.Drawing.Color.Chocolate
        Me.WizardImportPanel.Controls.Add(Me.WizardImportPanelInner)
        Me.WizardImportPanel.Location = New System.Drawing.Point(445, 3)
        Me.WizardImportPanel.Name = "WizardImportPanel"
        Me.WizardImportPanel.Size = New System.Drawing.Size(436, 279)
        Me.WizardImportPanel.TabIndex = 2
        '
        'WizardImportPanelInner
        '
        Me.WizardImportPanelInner.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WizardImportPanelInner.BackColor = System.Drawing.Color.Bisque
        Me.WizardImportPanelInner.Controls.Add(Me.FolderBrowseButton)
        Me.WizardImportPanelInner.Controls.Add(Me.Label36)
        Me.WizardImportPanelInner.Controls.Add(Me.Part75ImportFolderTextbox)
        Me.WizardImportPanelInner.Controls.Add(Me.Part75ImportUspIDTextbox)
        Me.WizardImportPanelInner.Controls.Add(Me.Label31)
        Me.WizardImportPanelInner.Controls.Add(Me.Part75ImportOrisTextbox)
        Me.WizardImportPanelInner.Controls.Add(Me.Label29)
        Me.WizardImportPanelInner.Controls.Add(Me.Label27)
        Me.WizardImportPanelInner.Controls.Add(Me.ImportDataButton)
        Me.WizardImportPanelInner.Controls.Add(Me.TableLayoutPanel1)
        Me.WizardImportPanelInner.Controls.Add(Me.FindFilesLabel)
        Me.WizardImportPanelInner.Controls.Add(Me.FindFilesButton)
        Me.WizardImportPanelInner.Controls.Add(Me.Label16)
        Me.WizardImportPanelInner.Location = New System.Drawing.Point(1, 1)
        Me.WizardImportPanelInner.Name = "WizardImportPanelInner"
        Me.WizardImportPanelInner.Size = New System.Drawing.Size(434, 277)
        Me.WizardImportPanelInner.TabIndex = 0
        '
        'FolderBrowseButton
        '
        Me.FolderBrowseButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FolderBrowseButton.Location = New System.Drawing.Point(358, 61)
        Me.FolderBrowseButton.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.FolderBrowseButton.Name = "FolderBrowseButton"
        Me.FolderBrowseButton.Size = New System.Drawing.Size(72, 23)
        Me.FolderBrowseButton.TabIndex = 7
        Me.FolderBrowseButton.Text = "Browse..."
        Me.FolderBrowseButton.UseVisualStyleBackColor = True
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(10, 65)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(42, 15)
        Me.Label36.TabIndex = 5
        Me.Label36.Text = "Folder"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Part75ImportFolderTextbox
        '
        Me.Part75ImportFolderTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75ImportFolderTextbox.Location = New System.Drawing.Point(52, 62)
        Me.Part75ImportFolderTextbox.Name = "Part75ImportFolderTextbox"
        Me.Part75ImportFolderTextbox.Size = New System.Drawing.Size(304, 21)
        Me.Part75ImportFolderTextbox.TabIndex = 6
        '
        'Part75ImportUspIDTextbox
        '
        Me.Part75ImportUspIDTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75ImportUspIDTextbox.Location = New System.Drawing.Point(271, 35)
        Me.Part75ImportUspIDTextbox.Name = "Part75ImportUspIDTextbox"
        Me.Part75ImportUspIDTextbox.Size = New System.Drawing.Size(59, 21)
        Me.Part75ImportUspIDTextbox.TabIndex = 4
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(164, 38)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(102, 15)
        Me.Label31.TabIndex = 3
        Me.Label31.Text = "Unit/stack/pipe ID"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Part75ImportOrisTextbox
        '
        Me.Part75ImportOrisTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75ImportOrisTextbox.Location = New System.Drawing.Point(82, 35)
        Me.Part75ImportOrisTextbox.Name = "Part75ImportOrisTextbox"
        Me.Part75ImportOrisTextbox.Size = New System.Drawing.Size(59, 21)
        Me.Part75ImportOrisTextbox.TabIndex = 2
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(10, 38)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(66, 15)
        Me.Label29.TabIndex = 1
        Me.Label29.Text = "ORIS code"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label27
        '
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.ForeColor = System.Drawing.Color.Chocolate
        Me.Label27.Location = New System.Drawing.Point(108, 238)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(322, 32)
        Me.Label27.TabIndex = 12
        Me.Label27.Text = "Brown text indicates data that will be imported from Part 75 ECMPS XML emission f" & _
            "iles"
        '
        'ImportDataButton
        '
        Me.ImportDataButton.Location = New System.Drawing.Point(6, 238)
        Me.ImportDataButton.Name = "ImportDataButton"
        Me.ImportDataButton.Size = New System.Drawing.Size(96, 23)
        Me.ImportDataButton.TabIndex = 11
        Me.ImportDataButton.Text = "Import Data"
        Me.ImportDataButton.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 54.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 72.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Part75ImportQ4XmlFileTextbox, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label26, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label17, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Part75ImportQ1XmlFileTextbox, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Q1BrowseButton, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label25, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Q2BrowseButton, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label22, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Part75ImportQ2XmlFileTextbox, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Part75ImportQ3XmlFileTextbox, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Q3BrowseButton, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Q4BrowseButton, 2, 3)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 132)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(425, 100)
        Me.TableLayoutPanel1.TabIndex = 10
        '
        'Part75ImportQ4XmlFileTextbox
        '
        Me.Part75ImportQ4XmlFileTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Part75ImportQ4XmlFileTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75ImportQ4XmlFileTextbox.Location = New System.Drawing.Point(57, 78)
        Me.Part75ImportQ4XmlFileTextbox.Name = "Part75ImportQ4XmlFileTextbox"
        Me.Part75ImportQ4XmlFileTextbox.Size = New System.Drawing.Size(293, 21)
        Me.Part75ImportQ4XmlFileTextbox.TabIndex = 10
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(3, 75)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(48, 25)
        Me.Label26.TabIndex = 9
        Me.Label26.Text = "Q4 file"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(3, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(48, 25)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "Q1 file"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Part75ImportQ1XmlFileTextbox
        '
        Me.Part75ImportQ1XmlFileTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Part75ImportQ1XmlFileTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75ImportQ1XmlFileTextbox.Location = New System.Drawing.Point(57, 3)
        Me.Part75ImportQ1XmlFileTextbox.Name = "Part75ImportQ1XmlFileTextbox"
        Me.Part75ImportQ1XmlFileTextbox.Size = New System.Drawing.Size(293, 21)
        Me.Part75ImportQ1XmlFileTextbox.TabIndex = 1
        '
        'Q1BrowseButton
        '
        Me.Q1BrowseButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Q1BrowseButton.Location = New System.Drawing.Point(353, 2)
        Me.Q1BrowseButton.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.Q1BrowseButton.Name = "Q1BrowseButton"
        Me.Q1BrowseButton.Size = New System.Drawing.Size(72, 23)
        Me.Q1BrowseButton.TabIndex = 2
        Me.Q1BrowseButton.Text = "Browse..."
        Me.Q1BrowseButton.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(3, 25)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(48, 25)
        Me.Label25.TabIndex = 3
        Me.Label25.Text = "Q2 file"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Q2BrowseButton
        '
        Me.Q2BrowseButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Q2BrowseButton.Location = New System.Drawing.Point(353, 27)
        Me.Q2BrowseButton.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.Q2BrowseButton.Name = "Q2BrowseButton"
        Me.Q2BrowseButton.Size = New System.Drawing.Size(72, 23)
        Me.Q2BrowseButton.TabIndex = 5
        Me.Q2BrowseButton.Text = "Browse..."
        Me.Q2BrowseButton.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(3, 50)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(48, 25)
        Me.Label22.TabIndex = 6
        Me.Label22.Text = "Q3 file"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Part75ImportQ2XmlFileTextbox
        '
        Me.Part75ImportQ2XmlFileTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Part75ImportQ2XmlFileTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75ImportQ2XmlFileTextbox.Location = New System.Drawing.Point(57, 28)
        Me.Part75ImportQ2XmlFileTextbox.Name = "Part75ImportQ2XmlFileTextbox"
        Me.Part75ImportQ2XmlFileTextbox.Size = New System.Drawing.Size(293, 21)
        Me.Part75ImportQ2XmlFileTextbox.TabIndex = 4
        '
        'Part75ImportQ3XmlFileTextbox
        '
        Me.Part75ImportQ3XmlFileTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Part75ImportQ3XmlFileTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75ImportQ3XmlFileTextbox.Location = New System.Drawing.Point(57, 53)
        Me.Part75ImportQ3XmlFileTextbox.Name = "Part75ImportQ3XmlFileTextbox"
        Me.Part75ImportQ3XmlFileTextbox.Size = New System.Drawing.Size(293, 21)
        Me.Part75ImportQ3XmlFileTextbox.TabIndex = 7
        '
        'Q3BrowseButton
        '
        Me.Q3BrowseButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Q3BrowseButton.Location = New System.Drawing.Point(353, 52)
        Me.Q3BrowseButton.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.Q3BrowseButton.Name = "Q3BrowseButton"
        Me.Q3BrowseButton.Size = New System.Drawing.Size(72, 23)
        Me.Q3BrowseButton.TabIndex = 8
        Me.Q3BrowseButton.Text = "Browse..."
        Me.Q3BrowseButton.UseVisualStyleBackColor = True
        '
        'Q4BrowseButton
        '
        Me.Q4BrowseButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Q4BrowseButton.Location = New System.Drawing.Point(353, 77)
        Me.Q4BrowseButton.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.Q4BrowseButton.Name = "Q4BrowseButton"
        Me.Q4BrowseButton.Size = New System.Drawing.Size(72, 23)
        Me.Q4BrowseButton.TabIndex = 11
        Me.Q4BrowseButton.Text = "Browse..."
        Me.Q4BrowseButton.UseVisualStyleBackColor = True
        '
        'FindFilesLabel
        '
        Me.FindFilesLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FindFilesLabel.ForeColor = System.Drawing.Color.DimGray
        Me.FindFilesLabel.Location = New System.Drawing.Point(110, 90)
        Me.FindFilesLabel.Name = "FindFilesLabel"
        Me.FindFilesLabel.Size = New System.Drawing.Size(322, 35)
        Me.FindFilesLabel.TabIndex = 9
        Me.FindFilesLabel.Text = "If all 4 files are in the same folder, enter the folder path and click Find Files." & _
            " {ProductName} will find the files."
        '
        'FindFilesButton
        '
        Me.FindFilesButton.Location = New System.Drawing.Point(6, 90)
        Me.FindFilesButton.Name = "FindFilesButton"
        Me.FindFilesButton.Size = New System.Drawing.Size(96, 23)
        Me.FindFilesButton.TabIndex = 8
        Me.FindFilesButton.Text = "Find Files..."
        Me.FindFilesButton.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.Black
        Me.Label16.Location = New System.Drawing.Point(3, 9)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(297, 18)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "Import data from Part 75 XML emission files"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "xml"
        Me.OpenFileDialog1.Filter = "XML files|*.xml|All files|*.*"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label32)
        Me.Panel1.Controls.Add(Me.TotalAnnualBioCO2ShortTonsTextbox)
        Me.Panel1.Controls.Add(Me.Label33)
        Me.Panel1.Controls.Add(Me.ShortTonsToMetricTonsDivisorTextbox)
        Me.Panel1.Controls.Add(Me.Label30)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.TotalAnnualBioCO2MetricTonsTextbox)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.TotalAnnualCO2MetricTonsTextbox)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.TotalAnnualCO2ShortTonsTextbox)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Location = New System.Drawing.Point(3, 698)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(436, 167)
        Me.Panel1.TabIndex = 5
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label32.Location = New System.Drawing.Point(290, 54)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(60, 15)
        Me.Label32.TabIndex = 7
        Me.Label32.Text = "short tons"
        '
        'TotalAnnualBioCO2ShortTonsTextbox
        '
        Me.TotalAnnualBioCO2ShortTonsTextbox.BackColor = System.Drawing.Color.Khaki
        Me.TotalAnnualBioCO2ShortTonsTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TotalAnnualBioCO2ShortTonsTextbox.Location = New System.Drawing.Point(187, 51)
        Me.TotalAnnualBioCO2ShortTonsTextbox.Name = "TotalAnnualBioCO2ShortTonsTextbox"
        Me.TotalAnnualBioCO2ShortTonsTextbox.Size = New System.Drawing.Size(97, 21)
        Me.TotalAnnualBioCO2ShortTonsTextbox.TabIndex = 6
        Me.TotalAnnualBioCO2ShortTonsTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label33.Location = New System.Drawing.Point(4, 54)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(152, 15)
        Me.Label33.TabIndex = 5
        Me.Label33.Text = "Total biogenic annual CO2"
        '
        'ShortTonsToMetricTonsDivisorTextbox
        '
        Me.ShortTonsToMetricTonsDivisorTextbox.BackColor = System.Drawing.Color.LightBlue
        Me.ShortTonsToMetricTonsDivisorTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShortTonsToMetricTonsDivisorTextbox.Location = New System.Drawing.Point(187, 78)
        Me.ShortTonsToMetricTonsDivisorTextbox.Name = "ShortTonsToMetricTonsDivisorTextbox"
        Me.ShortTonsToMetricTonsDivisorTextbox.Size = New System.Drawing.Size(97, 21)
        Me.ShortTonsToMetricTonsDivisorTextbox.TabIndex = 9
        Me.ShortTonsToMetricTonsDivisorTextbox.Text = "1.1"
        Me.ShortTonsToMetricTonsDivisorTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(4, 81)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(150, 15)
        Me.Label30.TabIndex = 8
        Me.Label30.Text = "Short to metric tons divisor"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(290, 135)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(67, 15)
        Me.Label15.TabIndex = 15
        Me.Label15.Text = "metric tons"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(290, 108)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(67, 15)
        Me.Label14.TabIndex = 12
        Me.Label14.Text = "metric tons"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(290, 27)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 15)
        Me.Label12.TabIndex = 4
        Me.Label12.Text = "short tons"
        '
        'TotalAnnualBioCO2MetricTonsTextbox
        '
        Me.TotalAnnualBioCO2MetricTonsTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TotalAnnualBioCO2MetricTonsTextbox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TotalAnnualBioCO2MetricTonsTextbox.Location = New System.Drawing.Point(187, 132)
        Me.TotalAnnualBioCO2MetricTonsTextbox.Name = "TotalAnnualBioCO2MetricTonsTextbox"
        Me.TotalAnnualBioCO2MetricTonsTextbox.Size = New System.Drawing.Size(97, 21)
        Me.TotalAnnualBioCO2MetricTonsTextbox.TabIndex = 14
        Me.TotalAnnualBioCO2MetricTonsTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(4, 135)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(152, 15)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "Total annual biogenic CO2"
        '
        'TotalAnnualCO2MetricTonsTextbox
        '
        Me.TotalAnnualCO2MetricTonsTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TotalAnnualCO2MetricTonsTextbox.Location = New System.Drawing.Point(187, 105)
        Me.TotalAnnualCO2MetricTonsTextbox.Name = "TotalAnnualCO2MetricTonsTextbox"
        Me.TotalAnnualCO2MetricTonsTextbox.Size = New System.Drawing.Size(97, 21)
        Me.TotalAnnualCO2MetricTonsTextbox.TabIndex = 11
        Me.TotalAnnualCO2MetricTonsTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(4, 108)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(102, 15)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Total annual CO2"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(3, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(117, 20)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "CO2 Emissions"
        '
        'TotalAnnualCO2ShortTonsTextbox
        '
        Me.TotalAnnualCO2ShortTonsTextbox.BackColor = System.Drawing.Color.Khaki
        Me.TotalAnnualCO2ShortTonsTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TotalAnnualCO2ShortTonsTextbox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TotalAnnualCO2ShortTonsTextbox.Location = New System.Drawing.Point(187, 24)
        Me.TotalAnnualCO2ShortTonsTextbox.Name = "TotalAnnualCO2ShortTonsTextbox"
        Me.TotalAnnualCO2ShortTonsTextbox.Size = New System.Drawing.Size(97, 21)
        Me.TotalAnnualCO2ShortTonsTextbox.TabIndex = 2
        Me.TotalAnnualCO2ShortTonsTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(4, 27)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(102, 15)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Total annual CO2"
        '
        'UnitInfoPanel
        '
        Me.UnitInfoPanel.Controls.Add(Me.UnitOrisTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label41)
        Me.UnitInfoPanel.Controls.Add(Me.HIMethodologyTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label37)
        Me.UnitInfoPanel.Controls.Add(Me.RemoveUnitButton)
        Me.UnitInfoPanel.Controls.Add(Me.MethodologyEndDateTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label5)
        Me.UnitInfoPanel.Controls.Add(Me.MethodologyStartDateTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label6)
        Me.UnitInfoPanel.Controls.Add(Me.CO2MethodologyTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label2)
        Me.UnitInfoPanel.Controls.Add(Me.UnitTypeTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label1)
        Me.UnitInfoPanel.Controls.Add(Me.Label13)
        Me.UnitInfoPanel.Controls.Add(Me.UnitDescriptionTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label4)
        Me.UnitInfoPanel.Controls.Add(Me.UspIDTextbox)
        Me.UnitInfoPanel.Controls.Add(Me.Label3)
        Me.UnitInfoPanel.Location = New System.Drawing.Point(3, 3)
        Me.UnitInfoPanel.Name = "UnitInfoPanel"
        Me.UnitInfoPanel.Size = New System.Drawing.Size(436, 278)
        Me.UnitInfoPanel.TabIndex = 1
        '
        'HIMethodologyTextbox
        '
        Me.HIMethodologyTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HIMethodologyTextbox.Location = New System.Drawing.Point(172, 131)
        Me.HIMethodologyTextbox.Name = "HIMethodologyTextbox"
        Me.HIMethodologyTextbox.ReadOnly = True
        Me.HIMethodologyTextbox.Size = New System.Drawing.Size(261, 21)
        Me.HIMethodologyTextbox.TabIndex = 10
        Me.HIMethodologyTextbox.Text = "Appendix D"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(4, 135)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(135, 15)
        Me.Label37.TabIndex = 9
        Me.Label37.Text = "Part 75 HI methodology"
        '
        'RemoveUnitButton
        '
        Me.RemoveUnitButton.Location = New System.Drawing.Point(336, 3)
        Me.RemoveUnitButton.Name = "RemoveUnitButton"
        Me.RemoveUnitButton.Size = New System.Drawing.Size(97, 23)
        Me.RemoveUnitButton.TabIndex = 17
        Me.RemoveUnitButton.TabStop = False
        Me.RemoveUnitButton.Text = "Remove Unit"
        Me.RemoveUnitButton.UseVisualStyleBackColor = True
        '
        'MethodologyEndDateTextbox
        '
        Me.MethodologyEndDateTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MethodologyEndDateTextbox.Location = New System.Drawing.Point(172, 216)
        Me.MethodologyEndDateTextbox.Name = "MethodologyEndDateTextbox"
        Me.MethodologyEndDateTextbox.Size = New System.Drawing.Size(97, 21)
        Me.MethodologyEndDateTextbox.TabIndex = 16
        Me.MethodologyEndDateTextbox.Text = "12/31/2011"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(4, 219)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(132, 15)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Methodology End Date"
        '
        'MethodologyStartDateTextbox
        '
        Me.MethodologyStartDateTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MethodologyStartDateTextbox.Location = New System.Drawing.Point(172, 189)
        Me.MethodologyStartDateTextbox.Name = "MethodologyStartDateTextbox"
        Me.MethodologyStartDateTextbox.Size = New System.Drawing.Size(97, 21)
        Me.MethodologyStartDateTextbox.TabIndex = 14
        Me.MethodologyStartDateTextbox.Text = "1/1/2011"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(4, 193)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(135, 15)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Methodology Start Date"
        '
        'CO2MethodologyTextbox
        '
        Me.CO2MethodologyTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CO2MethodologyTextbox.Location = New System.Drawing.Point(172, 158)
        Me.CO2MethodologyTextbox.Name = "CO2MethodologyTextbox"
        Me.CO2MethodologyTextbox.ReadOnly = True
        Me.CO2MethodologyTextbox.Size = New System.Drawing.Size(261, 21)
        Me.CO2MethodologyTextbox.TabIndex = 12
        Me.CO2MethodologyTextbox.Text = "Appendix D and G calculation method--- § 98.33(a)(5)(i)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(4, 162)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(147, 15)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Part 75 CO2 methodology"
        '
        'UnitTypeTextbox
        '
        Me.UnitTypeTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UnitTypeTextbox.Location = New System.Drawing.Point(172, 104)
        Me.UnitTypeTextbox.Name = "UnitTypeTextbox"
        Me.UnitTypeTextbox.ReadOnly = True
        Me.UnitTypeTextbox.Size = New System.Drawing.Size(261, 21)
        Me.UnitTypeTextbox.TabIndex = 8
        Me.UnitTypeTextbox.Text = "Electricity Generator"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 108)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 15)
        Me.Label1.TabIndex = 7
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
        Me.UnitDescriptionTextbox.Location = New System.Drawing.Point(172, 77)
        Me.UnitDescriptionTextbox.Name = "UnitDescriptionTextbox"
        Me.UnitDescriptionTextbox.Size = New System.Drawing.Size(261, 21)
        Me.UnitDescriptionTextbox.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(4, 81)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(147, 15)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Unit description (optional)"
        '
        'UspIDTextbox
        '
        Me.UspIDTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UspIDTextbox.Location = New System.Drawing.Point(172, 50)
        Me.UspIDTextbox.MaxLength = 6
        Me.UspIDTextbox.Name = "UspIDTextbox"
        Me.UspIDTextbox.ReadOnly = True
        Me.UspIDTextbox.Size = New System.Drawing.Size(97, 21)
        Me.UspIDTextbox.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 15)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Unit name"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoScroll = True
        Me.FlowLayoutPanel1.Controls.Add(Me.UnitInfoPanel)
        Me.FlowLayoutPanel1.Controls.Add(Me.WizardImportPanel)
        Me.FlowLayoutPanel1.Controls.Add(Me.FuelDetailsPanel)
        Me.FlowLayoutPanel1.Controls.Add(Me.Panel1)
        Me.FlowLayoutPanel1.Controls.Add(Me.CalculatePanel)
        Me.FlowLayoutPanel1.Controls.Add(Me.AppendixG4Panel)
        Me.FlowLayoutPanel1.Controls.Add(Me.CemsPanel)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(920, 725)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'FuelDetailsPanel
        '
        Me.FuelDetailsPanel.Controls.Add(Me.Label7)
        Me.FuelDetailsPanel.Controls.Add(Me.Part75TotalAnnualHeatInputTextbox)
        Me.FuelDetailsPanel.Controls.Add(Me.Label34)
        Me.FuelDetailsPanel.Controls.Add(Me.ShowFuelDetailsCheckbox)
        Me.FuelDetailsPanel.Controls.Add(Me.RemoveFuelButton)
        Me.FuelDetailsPanel.Controls.Add(Me.FuelDetailsTabControl)
        Me.FuelDetailsPanel.Controls.Add(Me.AddFuelButton)
        Me.FuelDetailsPanel.Controls.Add(Me.Label23)
        Me.FuelDetailsPanel.Location = New System.Drawing.Point(3, 288)
        Me.FuelDetailsPanel.Name = "FuelDetailsPanel"
        Me.FuelDetailsPanel.Size = New System.Drawing.Size(839, 404)
        Me.FuelDetailsPanel.TabIndex = 4
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Chocolate
        Me.Label7.Location = New System.Drawing.Point(752, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(46, 15)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "mmbtu"
        '
        'Part75TotalAnnualHeatInputTextbox
        '
        Me.Part75TotalAnnualHeatInputTextbox.BackColor = System.Drawing.Color.Khaki
        Me.Part75TotalAnnualHeatInputTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Part75TotalAnnualHeatInputTextbox.Location = New System.Drawing.Point(655, 24)
        Me.Part75TotalAnnualHeatInputTextbox.Name = "Part75TotalAnnualHeatInputTextbox"
        Me.Part75TotalAnnualHeatInputTextbox.Size = New System.Drawing.Size(91, 21)
        Me.Part75TotalAnnualHeatInputTextbox.TabIndex = 5
        Me.Part75TotalAnnualHeatInputTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.ForeColor = System.Drawing.Color.Chocolate
        Me.Label34.Location = New System.Drawing.Point(423, 27)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(170, 15)
        Me.Label34.TabIndex = 4
        Me.Label34.Text = "Part 75 total annual heat input"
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
        'FuelDetailsTabControl
        '
        Me.FuelDetailsTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FuelDetailsTabControl.Controls.Add(Me.Fuel1TabPage)
        Me.FuelDetailsTabControl.Location = New System.Drawing.Point(0, 52)
        Me.FuelDetailsTabControl.Name = "FuelDetailsTabControl"
        Me.FuelDetailsTabControl.SelectedIndex = 0
        Me.FuelDetailsTabControl.Size = New System.Drawing.Size(839, 355)
        Me.FuelDetailsTabControl.TabIndex = 7
        '
        'Fuel1TabPage
        '
        Me.Fuel1TabPage.Controls.Add(Me.SubpartCType6FuelDetails1)
        Me.Fuel1TabPage.Location = New System.Drawing.Point(4, 24)
        Me.Fuel1TabPage.Name = "Fuel1TabPage"
        Me.Fuel1TabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.Fuel1TabPage.Size = New System.Drawing.Size(831, 327)
        Me.Fuel1TabPage.TabIndex = 0
        Me.Fuel1TabPage.Text = "Fuel 1"
        Me.Fuel1TabPage.UseVisualStyleBackColor = True
        '
        'SubpartCType6FuelDetails1
        '
        Me.SubpartCType6FuelDetails1.AutoScroll = True
        Me.SubpartCType6FuelDetails1.BackColor = System.Drawing.SystemColors.Window
        Me.SubpartCType6FuelDetails1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubpartCType6FuelDetails1.Location = New System.Drawing.Point(0, 0)
        Me.SubpartCType6FuelDetails1.LockoutSaveOperation = False
        Me.SubpartCType6FuelDetails1.Name = "SubpartCType6FuelDetails1"
        Me.SubpartCType6FuelDetails1.Size = New System.Drawing.Size(832, 324)
        Me.SubpartCType6FuelDetails1.TabIndex = 0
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
        'CalculatePanel
        '
        Me.CalculatePanel.BackColor = System.Drawing.Color.MediumBlue
        Me.CalculatePanel.Controls.Add(Me.CalculatePanelInner)
        Me.CalculatePanel.Location = New System.Drawing.Point(445, 698)
        Me.CalculatePanel.Name = "CalculatePanel"
        Me.CalculatePanel.Size = New System.Drawing.Size(436, 115)
        Me.CalculatePanel.TabIndex = 3
        '
        'CalculatePanelInner
        '
        Me.CalculatePanelInner.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CalculatePanelInner.BackColor = System.Drawing.Color.LightBlue
        Me.CalculatePanelInner.Controls.Add(Me.Label28)
        Me.CalculatePanelInner.Controls.Add(Me.Label24)
        Me.CalculatePanelInner.Controls.Add(Me.CalculateButton)
        Me.CalculatePanelInner.Controls.Add(Me.Label21)
        Me.CalculatePanelInner.Location = New System.Drawing.Point(1, 1)
        Me.CalculatePanelInner.Name = "CalculatePanelInner"
        Me.CalculatePanelInner.Size = New System.Drawing.Size(434, 113)
        Me.CalculatePanelInner.TabIndex = 0
        '
        'Label28
        '
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.ForeColor = System.Drawing.Color.Black
        Me.Label28.Location = New System.Drawing.Point(3, 75)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(427, 31)
        Me.Label28.TabIndex = 3
        Me.Label28.Text = "Unless otherwise noted, data in yellow and blue boxes is only for intermediate ca" & _
            "lculations, and is not included in the GHG XML file."
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label24.Location = New System.Drawing.Point(108, 32)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(322, 31)
        Me.Label24.TabIndex = 2
        Me.Label24.Text = "Complete the blue boxes for all fuels, and click to recalculate GHG emissions dat" & _
            "a for this unit."
        '
        'CalculateButton
        '
        Me.CalculateButton.Location = New System.Drawing.Point(4, 32)
        Me.CalculateButton.Name = "CalculateButton"
        Me.CalculateButton.Size = New System.Drawing.Size(96, 23)
        Me.CalculateButton.TabIndex = 1
        Me.CalculateButton.Text = "Calculate"
        Me.CalculateButton.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.Color.Transparent
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.Color.Black
        Me.Label21.Location = New System.Drawing.Point(3, 9)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(85, 18)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Recalculate"
        '
        'CemsPanel
        '
        Me.CemsPanel.Controls.Add(Me.CemsSubstMoistureHours)
        Me.CemsPanel.Controls.Add(Me.Label40)
        Me.CemsPanel.Controls.Add(Me.CemsSubstStackFlowHours)
        Me.CemsPanel.Controls.Add(Me.Label35)
        Me.CemsPanel.Controls.Add(Me.Label38)
        Me.CemsPanel.Controls.Add(Me.CemsSubstCO2Hours)
        Me.CemsPanel.Controls.Add(Me.Label39)
        Me.CemsPanel.Location = New System.Drawing.Point(445, 871)
        Me.CemsPanel.Name = "CemsPanel"
        Me.CemsPanel.Size = New System.Drawing.Size(436, 214)
        Me.CemsPanel.TabIndex = 7
        '
        'CemsSubstMoistureHours
        '
        Me.CemsSubstMoistureHours.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CemsSubstMoistureHours.Location = New System.Drawing.Point(278, 129)
        Me.CemsSubstMoistureHours.Name = "CemsSubstMoistureHours"
        Me.CemsSubstMoistureHours.Size = New System.Drawing.Size(97, 21)
        Me.CemsSubstMoistureHours.TabIndex = 6
        Me.CemsSubstMoistureHours.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label40
        '
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.ForeColor = System.Drawing.Color.Chocolate
        Me.Label40.Location = New System.Drawing.Point(4, 129)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(268, 82)
        Me.Label40.TabIndex = 5
        Me.Label40.Text = "(If moisture correction is required and a continuous moisture monitor is used) To" & _
            "tal number of operating hours during the year that substitute data was used to d" & _
            "etermine moisture concentration"
        '
        'CemsSubstStackFlowHours
        '
        Me.CemsSubstStackFlowHours.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CemsSubstStackFlowHours.Location = New System.Drawing.Point(278, 78)
        Me.CemsSubstStackFlowHours.Name = "CemsSubstStackFlowHours"
        Me.CemsSubstStackFlowHours.Size = New System.Drawing.Size(97, 21)
        Me.CemsSubstStackFlowHours.TabIndex = 4
        Me.CemsSubstStackFlowHours.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label35
        '
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.ForeColor = System.Drawing.Color.Chocolate
        Me.Label35.Location = New System.Drawing.Point(4, 78)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(268, 51)
        Me.Label35.TabIndex = 3
        Me.Label35.Text = "Total number of operating hours during the year that substitute data was used to d" & _
            "etermine stack flow rate"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.Label38.Location = New System.Drawing.Point(3, 0)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(108, 20)
        Me.Label38.TabIndex = 0
        Me.Label38.Text = "CEMS Details"
        Me.Label38.UseMnemonic = False
        '
        'CemsSubstCO2Hours
        '
        Me.CemsSubstCO2Hours.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CemsSubstCO2Hours.Location = New System.Drawing.Point(278, 27)
        Me.CemsSubstCO2Hours.Name = "CemsSubstCO2Hours"
        Me.CemsSubstCO2Hours.Size = New System.Drawing.Size(97, 21)
        Me.CemsSubstCO2Hours.TabIndex = 2
        Me.CemsSubstCO2Hours.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label39
        '
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.ForeColor = System.Drawing.Color.Chocolate
        Me.Label39.Location = New System.Drawing.Point(4, 27)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(268, 51)
        Me.Label39.TabIndex = 1
        Me.Label39.Text = "Total number of operating hours during the year that substitute data was used to d" & _
            "etermine CO2 concentration"
        '
        'FixLayoutPanelPositionTimer
        '
        Me.FixLayoutPanelPositionTimer.Interval = 50
        '
        'UnitOrisTextbox
        '
        Me.UnitOrisTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UnitOrisTextbox.Location = New System.Drawing.Point(172, 23)
        Me.UnitOrisTextbox.MaxLength = 6
        Me.UnitOrisTextbox.Name = "UnitOrisTextbox"
        Me.UnitOrisTextbox.Size = New System.Drawing.Size(59, 21)
        Me.UnitOrisTextbox.TabIndex = 2
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(4, 26)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(66, 15)
        Me.Label41.TabIndex = 1
        Me.Label41.Text = "ORIS code"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SubpartCType6
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SubpartCType6"
        Me.Size = New System.Drawing.Size(920, 725)
        Me.AppendixG4Panel.ResumeLayout(False)
        Me.AppendixG4Panel.PerformLayout()
        Me.WizardImportPanel.ResumeLayout(False)
        Me.WizardImportPanelInner.ResumeLayout(False)
        Me.WizardImportPanelInner.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.UnitInfoPanel.ResumeLayout(False)
        Me.UnitInfoPanel.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FuelDetailsPanel.ResumeLayout(False)
        Me.FuelDetailsPanel.PerformLayout()
        Me.FuelDetailsTabControl.ResumeLayout(False)
        Me.Fuel1TabPage.ResumeLayout(False)
        Me.CalculatePanel.ResumeLayout(False)
        Me.CalculatePanelInner.ResumeLayout(False)
        Me.CalculatePanelInner.PerformLayout()
        Me.CemsPanel.ResumeLayout(False)
        Me.CemsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents G4MissingHHVHours As System.Windows.Forms.TextBox
    Private WithEvents Label18 As System.Windows.Forms.Label
    Private WithEvents Label19 As System.Windows.Forms.Label
    Private WithEvents G4MissingFuelFlowHours As System.Windows.Forms.TextBox
    Private WithEvents Label20 As System.Windows.Forms.Label
    Private WithEvents WizardImportPanel As System.Windows.Forms.Panel
    Private WithEvents WizardImportPanelInner As System.Windows.Forms.Panel
    Friend WithEvents FindFilesButton As System.Windows.Forms.Button
    Private WithEvents Label16 As System.Windows.Forms.Label
    Private WithEvents FindFilesLabel As System.Windows.Forms.Label
    Private WithEvents ImportDataButton As System.Windows.Forms.Button
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents Part75ImportQ4XmlFileTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label26 As System.Windows.Forms.Label
    Private WithEvents Label17 As System.Windows.Forms.Label
    Private WithEvents Part75ImportQ1XmlFileTextbox As System.Windows.Forms.TextBox
    Private WithEvents Q1BrowseButton As System.Windows.Forms.Button
    Private WithEvents Label25 As System.Windows.Forms.Label
    Private WithEvents Q2BrowseButton As System.Windows.Forms.Button
    Private WithEvents Label22 As System.Windows.Forms.Label
    Private WithEvents Part75ImportQ2XmlFileTextbox As System.Windows.Forms.TextBox
    Private WithEvents Part75ImportQ3XmlFileTextbox As System.Windows.Forms.TextBox
    Private WithEvents Q3BrowseButton As System.Windows.Forms.Button
    Private WithEvents Q4BrowseButton As System.Windows.Forms.Button
    Private WithEvents Label15 As System.Windows.Forms.Label
    Private WithEvents Label14 As System.Windows.Forms.Label
    Private WithEvents Label12 As System.Windows.Forms.Label
    Private WithEvents TotalAnnualBioCO2MetricTonsTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents TotalAnnualCO2MetricTonsTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents TotalAnnualCO2ShortTonsTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents MethodologyEndDateTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents MethodologyStartDateTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents CO2MethodologyTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents UnitTypeTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents UnitDescriptionTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents UspIDTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents FuelDetailsPanel As System.Windows.Forms.Panel
    Private WithEvents AppendixG4Panel As System.Windows.Forms.Panel
    Private WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents AddFuelButton As System.Windows.Forms.Button
    Private WithEvents ShowFuelDetailsCheckbox As System.Windows.Forms.CheckBox
    Private WithEvents RemoveFuelButton As System.Windows.Forms.Button
    Private WithEvents FuelDetailsTabControl As System.Windows.Forms.TabControl
    Private WithEvents Fuel1TabPage As System.Windows.Forms.TabPage
    Private WithEvents CalculatePanel As System.Windows.Forms.Panel
    Private WithEvents CalculatePanelInner As System.Windows.Forms.Panel
    Private WithEvents Label24 As System.Windows.Forms.Label
    Private WithEvents CalculateButton As System.Windows.Forms.Button
    Private WithEvents Label21 As System.Windows.Forms.Label
    Private WithEvents Label27 As System.Windows.Forms.Label
    Private WithEvents Label28 As System.Windows.Forms.Label
    Private WithEvents ShortTonsToMetricTonsDivisorTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label30 As System.Windows.Forms.Label
    Private WithEvents Part75ImportOrisTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label29 As System.Windows.Forms.Label
    Private WithEvents Part75ImportUspIDTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label31 As System.Windows.Forms.Label
    Private WithEvents FixLayoutPanelPositionTimer As System.Windows.Forms.Timer
    Private WithEvents UnitInfoPanel As System.Windows.Forms.Panel
    Private WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents Label23 As System.Windows.Forms.Label
    Private WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Private WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Private WithEvents Label32 As System.Windows.Forms.Label
    Private WithEvents TotalAnnualBioCO2ShortTonsTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label33 As System.Windows.Forms.Label
    Private WithEvents Label36 As System.Windows.Forms.Label
    Private WithEvents Part75ImportFolderTextbox As System.Windows.Forms.TextBox
    Private WithEvents FolderBrowseButton As System.Windows.Forms.Button
    Private WithEvents RemoveUnitButton As System.Windows.Forms.Button
    Private WithEvents HIMethodologyTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label37 As System.Windows.Forms.Label
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents Part75TotalAnnualHeatInputTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label34 As System.Windows.Forms.Label
    Private WithEvents SubpartCType6FuelDetails1 As SubpartCType6FuelDetails
    Private WithEvents CemsPanel As System.Windows.Forms.Panel
    Private WithEvents CemsSubstStackFlowHours As System.Windows.Forms.TextBox
    Private WithEvents Label35 As System.Windows.Forms.Label
    Private WithEvents Label38 As System.Windows.Forms.Label
    Private WithEvents CemsSubstCO2Hours As System.Windows.Forms.TextBox
    Private WithEvents Label39 As System.Windows.Forms.Label
    Private WithEvents CemsSubstMoistureHours As System.Windows.Forms.TextBox
    Private WithEvents Label40 As System.Windows.Forms.Label
    Private WithEvents UnitOrisTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label41 As System.Windows.Forms.Label
End Class
