<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainTaskPanel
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
        Me.components = New System.ComponentModel.Container
        Me.SmartExplorerTaskPane1 = New Xceed.SmartUI.Controls.ExplorerTaskPane.SmartExplorerTaskPane(Me.components)
        Me.TaskGroup_Import = New Xceed.SmartUI.Controls.ExplorerTaskPane.Group("Import")
        Me.TaskImportXmlFile = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("Import GHG XML File...")
        Me.TaskGroup_GHGData = New Xceed.SmartUI.Controls.ExplorerTaskPane.Group("GHG Data")
        Me.Task_RY2012Notice = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("2012 Reporting Notice")
        Me.Task_FacilityInfo = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("Facility Information")
        Me.Task_ReportYearInfo = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("Reporting Year General Information")
        Me.Task_AddUnit = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("      Add Unit...")
        Me.Task_EmissionsRollupData = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("Emissions Rollup Data")
        Me.Task_CertStatement = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("Certification Statement")
        Me.Task_SubpartDD = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("Subpart DD (SF6, PFC Inventory)")
        Me.TaskGroup_Save = New Xceed.SmartUI.Controls.ExplorerTaskPane.Group("GHG XML File")
        Me.Task_SaveXml = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("Save XML To File...")
        Me.Task_ViewXml = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("View XML")
        Me.TaskGroup_Reference = New Xceed.SmartUI.Controls.ExplorerTaskPane.Group("Reference")
        Me.Task_TableA1 = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("40 CFR 98 Table A-1")
        Me.Task_TableC1 = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("40 CFR 98 Table C-1")
        Me.Task_TableC2 = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("40 CFR 98 Table C-2")
        Me.Task_BrowsePart98 = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("Browse 40 CFR 98")
        Me.Task_RY2013Notice = New Xceed.SmartUI.Controls.ExplorerTaskPane.Task("2013 Reporting Notice")
        CType(Me.SmartExplorerTaskPane1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SmartExplorerTaskPane1
        '
        Me.SmartExplorerTaskPane1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SmartExplorerTaskPane1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SmartExplorerTaskPane1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SmartExplorerTaskPane1.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.TaskGroup_Import, Me.TaskGroup_GHGData, Me.TaskGroup_Save, Me.TaskGroup_Reference})
        Me.SmartExplorerTaskPane1.Location = New System.Drawing.Point(0, 0)
        Me.SmartExplorerTaskPane1.Name = "SmartExplorerTaskPane1"
        Me.SmartExplorerTaskPane1.Size = New System.Drawing.Size(320, 427)
        Me.SmartExplorerTaskPane1.TabIndex = 0
        Me.SmartExplorerTaskPane1.Text = "SmartExplorerTaskPane1"
        '
        'TaskGroup_Import
        '
        Me.TaskGroup_Import.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.TaskImportXmlFile})
        Me.TaskGroup_Import.Name = "TaskGroup_Import"
        Me.TaskGroup_Import.Text = "Import"
        '
        'TaskImportXmlFile
        '
        Me.TaskImportXmlFile.Name = "TaskImportXmlFile"
        Me.TaskImportXmlFile.Text = "Import GHG XML File..."
        '
        'TaskGroup_GHGData
        '
        Me.TaskGroup_GHGData.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.Task_RY2013Notice, Me.Task_RY2012Notice, Me.Task_FacilityInfo, Me.Task_ReportYearInfo, Me.Task_AddUnit, Me.Task_EmissionsRollupData, Me.Task_CertStatement, Me.Task_SubpartDD})
        Me.TaskGroup_GHGData.Name = "TaskGroup_GHGData"
        Me.TaskGroup_GHGData.Text = "GHG Data"
        '
        'Task_RY2012Notice
        '
        Me.Task_RY2012Notice.Name = "Task1"
        Me.Task_RY2012Notice.Text = "2012 Reporting Notice"
        '
        'Task_FacilityInfo
        '
        Me.Task_FacilityInfo.Image = My.Resources.Resources.bullet_square_yellow
        Me.Task_FacilityInfo.Name = "Task_FacilityInfo"
        Me.Task_FacilityInfo.Text = "Facility Information"
        '
        'Task_ReportYearInfo
        '
        Me.Task_ReportYearInfo.Image = My.Resources.Resources.bullet_square_yellow
        Me.Task_ReportYearInfo.Name = "Task_ReportYearInfo"
        Me.Task_ReportYearInfo.Text = "Reporting Year General Information"
        '
        'Task_AddUnit
        '
        Me.Task_AddUnit.Image = My.Resources.Resources.add2
        Me.Task_AddUnit.Name = "Task_AddUnit"
        Me.Task_AddUnit.Text = "      Add Unit..."
        '
        'Task_EmissionsRollupData
        '
        Me.Task_EmissionsRollupData.Image = My.Resources.Resources.bullet_square_yellow
        Me.Task_EmissionsRollupData.Name = "Task_EmissionsRollupData"
        Me.Task_EmissionsRollupData.Text = "Emissions Rollup Data"
        '
        'Task_CertStatement
        '
        Me.Task_CertStatement.Name = "Task_CertStatement"
        Me.Task_CertStatement.Text = "Certification Statement"
        '
        'Task_SubpartDD
        '
        Me.Task_SubpartDD.Name = "Task1"
        Me.Task_SubpartDD.Text = "Subpart DD (SF6, PFC Inventory)"
        '
        'TaskGroup_Save
        '
        Me.TaskGroup_Save.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.Task_SaveXml, Me.Task_ViewXml})
        Me.TaskGroup_Save.Name = "TaskGroup_Save"
        Me.TaskGroup_Save.Text = "GHG XML File"
        '
        'Task_SaveXml
        '
        Me.Task_SaveXml.Image = My.Resources.Resources.media_play_green
        Me.Task_SaveXml.Name = "Task_Save"
        Me.Task_SaveXml.Text = "Save XML To File..."
        '
        'Task_ViewXml
        '
        Me.Task_ViewXml.Name = "Task_ViewXml"
        Me.Task_ViewXml.Text = "View XML"
        '
        'TaskGroup_Reference
        '
        Me.TaskGroup_Reference.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.Task_TableA1, Me.Task_TableC1, Me.Task_TableC2, Me.Task_BrowsePart98})
        Me.TaskGroup_Reference.Name = "TaskGroup_Reference"
        Me.TaskGroup_Reference.Text = "Reference"
        '
        'Task_TableA1
        '
        Me.Task_TableA1.Name = "Task_TableA1"
        Me.Task_TableA1.Text = "40 CFR 98 Table A-1"
        '
        'Task_TableC1
        '
        Me.Task_TableC1.Name = "Task_TableC1"
        Me.Task_TableC1.Text = "40 CFR 98 Table C-1"
        '
        'Task_TableC2
        '
        Me.Task_TableC2.Name = "Task_TableC2"
        Me.Task_TableC2.Text = "40 CFR 98 Table C-2"
        '
        'Task_BrowsePart98
        '
        Me.Task_BrowsePart98.Name = "Task_BrowsePart98"
        Me.Task_BrowsePart98.Text = "Browse 40 CFR 98"
        '
        'Task_RY2013Notice
        '
        Me.Task_RY2013Notice.Image = My.Resources.Resources.bullet_square_red
        Me.Task_RY2013Notice.Name = "Task_RY2013Notice"
        Me.Task_RY2013Notice.Text = "2013 Reporting Notice"
        '
        'MainTaskPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SmartExplorerTaskPane1)
        Me.Name = "MainTaskPanel"
        Me.Size = New System.Drawing.Size(320, 427)
        CType(Me.SmartExplorerTaskPane1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents SmartExplorerTaskPane1 As Xceed.SmartUI.Controls.ExplorerTaskPane.SmartExplorerTaskPane
    Private WithEvents TaskGroup_Import As Xceed.SmartUI.Controls.ExplorerTaskPane.Group
    Private WithEvents TaskImportXmlFile As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents TaskGroup_GHGData As Xceed.SmartUI.Controls.ExplorerTaskPane.Group
    Private WithEvents Task_FacilityInfo As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_AddUnit As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_EmissionsRollupData As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents TaskGroup_Save As Xceed.SmartUI.Controls.ExplorerTaskPane.Group
    Private WithEvents Task_SaveXml As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_CertStatement As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_ViewXml As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_ReportYearInfo As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents TaskGroup_Reference As Xceed.SmartUI.Controls.ExplorerTaskPane.Group
    Private WithEvents Task_TableA1 As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_TableC1 As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_TableC2 As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_BrowsePart98 As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_SubpartDD As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_RY2012Notice As Xceed.SmartUI.Controls.ExplorerTaskPane.Task
    Private WithEvents Task_RY2013Notice As Xceed.SmartUI.Controls.ExplorerTaskPane.Task

End Class
