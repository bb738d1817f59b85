Namespace Lantarel.Breeze.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If mMsgWindow IsNot Nothing Then
                ' The message window (022) only hides itself on Close; disposing it closes it for good.
                mMsgWindow.Dispose()
                mMsgWindow = Nothing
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.BreezeTaskPanel1 = New Lantarel.Breeze.UI.BreezeTaskPanel()
        Me.TitlePanel1 = New Lantarel.Breeze.UI.TitlePanel()
        Me.WorkspacePanel = New System.Windows.Forms.Panel()
        Me.SubpartTTTTUnitsEditor = New Lantarel.Breeze.UI.SubpartTTTTEditor()
        Me.MatsComplianceGeneratorUI1 = New Lantarel.Breeze.UI.MATSComplianceGeneratorUI()
        Me.CalibrationDataEditor1 = New Lantarel.Breeze.UI.Editors.CalibrationData.CalibrationDataEditor()
        Me.QaGeneratorUI1 = New Lantarel.Breeze.UI.QAGeneratorUI()
        Me.XmlGridEditor1 = New Lantarel.Breeze.UI.Editors.SimpleXML.XMLGridEditor()
        Me.EmissionsGeneratorUI1 = New Lantarel.Breeze.UI.EmissionsGeneratorUI()
        Me.ConflictEditor1 = New Lantarel.Breeze.UI.Editors.HourlyData.HourlyDataEditor()
        Me.ConfigureQFU1 = New Lantarel.Breeze.UI.ConfigureQFU()
        Me.lblNotImplemented = New System.Windows.Forms.Label()
        Me.QualificationPercentUpdateUI1 = New Lantarel.Breeze.UI.QualificationPercentUpdateUI()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewXMLFileInTreeGridToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenXMLFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.BackgroundWorkerQualifications = New System.ComponentModel.BackgroundWorker()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.WorkspacePanel.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 24)
        Me.MainSplitContainer.Name = "MainSplitContainer"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.BreezeTaskPanel1)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.TitlePanel1)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.WorkspacePanel)
        Me.MainSplitContainer.Panel2.Padding = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.MainSplitContainer.Size = New System.Drawing.Size(754, 480)
        Me.MainSplitContainer.SplitterDistance = 254
        Me.MainSplitContainer.TabIndex = 0
        Me.MainSplitContainer.TabStop = False
        '
        'BreezeTaskPanel1
        '
        Me.BreezeTaskPanel1.CanUpdateQualifications = False
        Me.BreezeTaskPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BreezeTaskPanel1.IsAppE = False
        Me.BreezeTaskPanel1.IsLME = False
        Me.BreezeTaskPanel1.IsNonOpQuarter = False
        Me.BreezeTaskPanel1.Location = New System.Drawing.Point(0, 0)
        Me.BreezeTaskPanel1.Name = "BreezeTaskPanel1"
        Me.BreezeTaskPanel1.ReportsMATS = False
        Me.BreezeTaskPanel1.ReportsTTTT = False
        Me.BreezeTaskPanel1.Size = New System.Drawing.Size(254, 480)
        Me.BreezeTaskPanel1.TabIndex = 0
        Me.BreezeTaskPanel1.UsesFlowMonitor = False
        Me.BreezeTaskPanel1.UsesLoad = False
        Me.BreezeTaskPanel1.UsesPMMonitor = False
        '
        'TitlePanel1
        '
        Me.TitlePanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TitlePanel1.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.TitlePanel1.Location = New System.Drawing.Point(0, 3)
        Me.TitlePanel1.Name = "TitlePanel1"
        Me.TitlePanel1.Size = New System.Drawing.Size(493, 23)
        Me.TitlePanel1.TabIndex = 1
        Me.TitlePanel1.Text1 = "(title)"
        Me.TitlePanel1.Text2 = "2000 qtr 0"
        '
        'WorkspacePanel
        '
        Me.WorkspacePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WorkspacePanel.Controls.Add(Me.SubpartTTTTUnitsEditor)
        Me.WorkspacePanel.Controls.Add(Me.MatsComplianceGeneratorUI1)
        Me.WorkspacePanel.Controls.Add(Me.CalibrationDataEditor1)
        Me.WorkspacePanel.Controls.Add(Me.QaGeneratorUI1)
        Me.WorkspacePanel.Controls.Add(Me.XmlGridEditor1)
        Me.WorkspacePanel.Controls.Add(Me.EmissionsGeneratorUI1)
        Me.WorkspacePanel.Controls.Add(Me.ConflictEditor1)
        Me.WorkspacePanel.Controls.Add(Me.ConfigureQFU1)
        Me.WorkspacePanel.Controls.Add(Me.lblNotImplemented)
        Me.WorkspacePanel.Controls.Add(Me.QualificationPercentUpdateUI1)
        Me.WorkspacePanel.Location = New System.Drawing.Point(0, 32)
        Me.WorkspacePanel.Name = "WorkspacePanel"
        Me.WorkspacePanel.Size = New System.Drawing.Size(493, 442)
        Me.WorkspacePanel.TabIndex = 0
        '
        'SubpartTTTTUnitsEditor
        '
        Me.SubpartTTTTUnitsEditor.Location = New System.Drawing.Point(73, 72)
        Me.SubpartTTTTUnitsEditor.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.SubpartTTTTUnitsEditor.Name = "SubpartTTTTUnitsEditor"
        Me.SubpartTTTTUnitsEditor.Size = New System.Drawing.Size(648, 405)
        Me.SubpartTTTTUnitsEditor.TabIndex = 9
        '
        'MatsComplianceGeneratorUI1
        '
        Me.MatsComplianceGeneratorUI1.Location = New System.Drawing.Point(42, 332)
        Me.MatsComplianceGeneratorUI1.Margin = New System.Windows.Forms.Padding(5)
        Me.MatsComplianceGeneratorUI1.Name = "MatsComplianceGeneratorUI1"
        Me.MatsComplianceGeneratorUI1.Size = New System.Drawing.Size(236, 80)
        Me.MatsComplianceGeneratorUI1.TabIndex = 8
        '
        'CalibrationDataEditor1
        '
        Me.CalibrationDataEditor1.Location = New System.Drawing.Point(114, 187)
        Me.CalibrationDataEditor1.Name = "CalibrationDataEditor1"
        Me.CalibrationDataEditor1.Size = New System.Drawing.Size(85, 51)
        Me.CalibrationDataEditor1.TabIndex = 7
        '
        'QaGeneratorUI1
        '
        Me.QaGeneratorUI1.Location = New System.Drawing.Point(196, 199)
        Me.QaGeneratorUI1.Name = "QaGeneratorUI1"
        Me.QaGeneratorUI1.Size = New System.Drawing.Size(218, 115)
        Me.QaGeneratorUI1.TabIndex = 5
        '
        'XmlGridEditor1
        '
        Me.XmlGridEditor1.Location = New System.Drawing.Point(284, 310)
        Me.XmlGridEditor1.Name = "XmlGridEditor1"
        Me.XmlGridEditor1.Size = New System.Drawing.Size(117, 32)
        Me.XmlGridEditor1.TabIndex = 4
        '
        'EmissionsGeneratorUI1
        '
        Me.EmissionsGeneratorUI1.Location = New System.Drawing.Point(6, 235)
        Me.EmissionsGeneratorUI1.Name = "EmissionsGeneratorUI1"
        Me.EmissionsGeneratorUI1.Size = New System.Drawing.Size(258, 79)
        Me.EmissionsGeneratorUI1.TabIndex = 3
        '
        'ConflictEditor1
        '
        Me.ConflictEditor1.BackColor = System.Drawing.SystemColors.Control
        Me.ConflictEditor1.Location = New System.Drawing.Point(23, 187)
        Me.ConflictEditor1.Name = "ConflictEditor1"
        Me.ConflictEditor1.Size = New System.Drawing.Size(167, 51)
        Me.ConflictEditor1.TabIndex = 2
        '
        'ConfigureQFU1
        '
        Me.ConfigureQFU1.Filename = ""
        Me.ConfigureQFU1.Location = New System.Drawing.Point(23, 16)
        Me.ConfigureQFU1.Name = "ConfigureQFU1"
        Me.ConfigureQFU1.Size = New System.Drawing.Size(241, 165)
        Me.ConfigureQFU1.TabIndex = 1
        Me.ConfigureQFU1.Visible = False
        '
        'lblNotImplemented
        '
        Me.lblNotImplemented.AutoSize = True
        Me.lblNotImplemented.Location = New System.Drawing.Point(3, 0)
        Me.lblNotImplemented.Name = "lblNotImplemented"
        Me.lblNotImplemented.Size = New System.Drawing.Size(125, 13)
        Me.lblNotImplemented.TabIndex = 0
        Me.lblNotImplemented.Text = "This item is not available."
        Me.lblNotImplemented.Visible = False
        '
        'QualificationPercentUpdateUI1
        '
        Me.QualificationPercentUpdateUI1.Location = New System.Drawing.Point(174, 87)
        Me.QualificationPercentUpdateUI1.Name = "QualificationPercentUpdateUI1"
        Me.QualificationPercentUpdateUI1.Size = New System.Drawing.Size(208, 73)
        Me.QualificationPercentUpdateUI1.TabIndex = 6
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(754, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(93, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem, Me.ViewXMLFileInTreeGridToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.ToolsToolStripMenuItem.Text = "Tools"
        '
        'LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem
        '
        Me.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem.Name = "LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem"
        Me.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem.Size = New System.Drawing.Size(305, 22)
        Me.LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem.Text = "Load Emissions Data from XML into Cedar..."
        '
        'ViewXMLFileInTreeGridToolStripMenuItem
        '
        Me.ViewXMLFileInTreeGridToolStripMenuItem.Name = "ViewXMLFileInTreeGridToolStripMenuItem"
        Me.ViewXMLFileInTreeGridToolStripMenuItem.Size = New System.Drawing.Size(305, 22)
        Me.ViewXMLFileInTreeGridToolStripMenuItem.Text = "View XML File..."
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'OpenXMLFileDialog
        '
        Me.OpenXMLFileDialog.DefaultExt = "xml"
        Me.OpenXMLFileDialog.Filter = "XML files|*.xml|All files|*.*"
        '
        'BackgroundWorkerQualifications
        '
        Me.BackgroundWorkerQualifications.WorkerReportsProgress = True
        Me.BackgroundWorkerQualifications.WorkerSupportsCancellation = True
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(754, 504)
        Me.Controls.Add(Me.MainSplitContainer)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Main"
        Me.Text = "Breeze75"
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.ResumeLayout(False)
        Me.WorkspacePanel.ResumeLayout(False)
        Me.WorkspacePanel.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Private WithEvents WorkspacePanel As System.Windows.Forms.Panel
    Private WithEvents lblNotImplemented As System.Windows.Forms.Label
    Private WithEvents TitlePanel1 As TitlePanel
    Private WithEvents BreezeTaskPanel1 As BreezeTaskPanel
    Private WithEvents ConfigureQFU1 As ConfigureQFU
    Private WithEvents ConflictEditor1 As UI.Editors.HourlyData.HourlyDataEditor
    Friend WithEvents EmissionsGeneratorUI1 As EmissionsGeneratorUI
    Friend WithEvents XmlGridEditor1 As UI.Editors.SimpleXML.XMLGridEditor
    Private WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewXMLFileInTreeGridToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QaGeneratorUI1 As QAGeneratorUI
    Private WithEvents OpenXMLFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BackgroundWorkerQualifications As System.ComponentModel.BackgroundWorker
    Friend WithEvents QualificationPercentUpdateUI1 As QualificationPercentUpdateUI
    Friend WithEvents CalibrationDataEditor1 As UI.Editors.CalibrationData.CalibrationDataEditor
    Friend WithEvents MatsComplianceGeneratorUI1 As MATSComplianceGeneratorUI
    Friend WithEvents SubpartTTTTUnitsEditor As SubpartTTTTEditor
End Class
End Namespace
