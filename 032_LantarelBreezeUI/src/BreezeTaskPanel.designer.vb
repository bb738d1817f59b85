Namespace Lantarel.Breeze.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BreezeTaskPanel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BreezeTaskPanel))
        Me.SmartExplorerTaskPane1 = New Xceed.SmartUI.Controls.ExplorerTaskPane.SmartExplorerTaskPane(Me.components)
        Me.taskgroupQFU = New Xceed.SmartUI.Controls.ExplorerTaskPane.Group("Facility/Unit")
        Me.taskQFU_SelectQFU = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Select Quarter, Facility, Unit")
        Me.taskQFU_ManageList = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Manage facility/unit list")
        Me.taskgroupMP = New Xceed.SmartUI.Controls.ExplorerTaskPane.Group("Monitor Plan")
        Me.taskMP_View = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("View monitor plan")
        Me.taskMP_Save = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Save / export monitor plan")
        Me.taskgroupMP_AnnualUpdates = New Xceed.SmartUI.Controls.OfficeTaskPane.Group("Annual Updates / Checks")
        Me.taskMP_EvalUnitLoad = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Evaluate unit load")
        Me.taskMP_UpdateMonQuals = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Update qualification percentages")
        Me.taskMP_EvalSpans = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Evaluate ranges")
        Me.taskgroupQA = New Xceed.SmartUI.Controls.ExplorerTaskPane.Group("QA")
        Me.taskQA_Import = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Import from XML")
        Me.taskQA_Summary = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Summary")
        Me.chkboxQA_ShowAll = New Xceed.SmartUI.Controls.OptionList.CheckBoxNode("Show all QA items")
        Me.taskGroupQACEM = New Xceed.SmartUI.Controls.OfficeTaskPane.Group("CEM Tests")
        Me.taskQA_7DayCal = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("7-Day Cal Error Test")
        Me.taskQA_CycleTime = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Cycle Time Test")
        Me.taskQA_Linearity = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Linearity Check")
        Me.taskQA_RATA = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("RATA")
        Me.taskQA_SFTL = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Stack Flow-to-Load")
        Me.taskQA_SFTLRef = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Stack Flow Reference")
        Me.taskQA_OfflineCalDemo = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Offline Cal Demonstration")
        Me.taskQA_MonthlyHg = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Monthly Hg Converter Checks")
        Me.taskQA_PMACA = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("PM ACA Check")
        Me.taskgroupQANonCEM = New Xceed.SmartUI.Controls.OfficeTaskPane.Group("Non-CEM Tests")
        Me.taskQA_AETest = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Appendix E Correlation Test")
        Me.taskQA_FuelFlowAccTest = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Fuel Flowmeter Accuracy Test")
        Me.taskQA_TransmitterTest = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Transmitter Transducer Test")
        Me.taskQA_FFTLCheck = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Fuel Flow-to-Load Check")
        Me.taskQA_FFTLBase = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Fuel Flow-to-Load Baseline")
        Me.taskQA_UnitDefaultTest = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Unit Default Test (LME)")
        Me.taskgroupQAOther = New Xceed.SmartUI.Controls.OfficeTaskPane.Group("Other")
        Me.taskQA_Events = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("QA/Certification Events")
        Me.taskQA_ExtExmp = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Test Extensions/Exemptions")
        Me.taskQA_MiscTests = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Misc. Tests")
        Me.taskQA_Save = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Save / Export")
        Me.taskgroupEm = New Xceed.SmartUI.Controls.ExplorerTaskPane.Group("Emissions")
        Me.taskgroupEmRaw = New Xceed.SmartUI.Controls.OfficeTaskPane.Group("Raw DAHS Data")
        Me.taskEm_HourlyData = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("View/edit hourly data")
        Me.taskEm_Cals = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("View daily cal checks")
        Me.taskEm_IntfChecks = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("View daily interference checks")
        Me.taskgroupEmDataMod = New Xceed.SmartUI.Controls.OfficeTaskPane.Group("Data Modifications")
        Me.chkboxEm_NonOpQtr = New Xceed.SmartUI.Controls.OptionList.CheckBoxNode("Non-operating quarter")
        Me.taskEm_LKAnalyzers = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("LK Analyzers")
        Me.taskEm_InvalidPeriods = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Additional Invalid Data Periods")
        Me.taskgroupTTTT = New Xceed.SmartUI.Controls.OfficeTaskPane.Group("NSPS Subpart TTTT")
        Me.taskTTTT_AnnualOutput = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Annual Output (Q4 report only)")
        Me.taskgroupEmReport = New Xceed.SmartUI.Controls.OfficeTaskPane.Group("Reported Emissions Data")
        Me.taskEm_Summary = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("View/edit comment")
        Me.taskEm_Generate = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Create XML file")
        Me.taskgroupMATS = New Xceed.SmartUI.Controls.ExplorerTaskPane.Group("MATS")
        Me.taskgroupMATSCompliance = New Xceed.SmartUI.Controls.OfficeTaskPane.Group("30-day Compliance")
        Me.taskMATSComp_Generate = New Xceed.SmartUI.Controls.OfficeTaskPane.Task("Create PDF file")
        Me.ValidationProvider1 = New Xceed.Validation.ValidationProvider
        CType(Me.SmartExplorerTaskPane1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ValidationProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SmartExplorerTaskPane1
        '
        Me.SmartExplorerTaskPane1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SmartExplorerTaskPane1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SmartExplorerTaskPane1.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskgroupQFU, Me.taskgroupMP, Me.taskgroupQA, Me.taskgroupEm, Me.taskgroupMATS})
        Me.SmartExplorerTaskPane1.Location = New System.Drawing.Point(0, 0)
        Me.SmartExplorerTaskPane1.Name = "SmartExplorerTaskPane1"
        Me.SmartExplorerTaskPane1.Size = New System.Drawing.Size(250, 394)
        Me.SmartExplorerTaskPane1.TabIndex = 0
        Me.SmartExplorerTaskPane1.Text = "SmartExplorerTaskPane1"
        '
        'taskgroupQFU
        '
        Me.taskgroupQFU.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskQFU_SelectQFU, Me.taskQFU_ManageList})
        Me.taskgroupQFU.Name = "taskgroupQFU"
        Me.taskgroupQFU.OverFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.taskgroupQFU.Text = "Facility/Unit"
        '
        'taskQFU_SelectQFU
        '
        Me.taskQFU_SelectQFU.AccessibleName = "Select Quarter, Facility, Unit"
        Me.taskQFU_SelectQFU.Name = "taskQFU_Select"
        Me.taskQFU_SelectQFU.Text = "Select Quarter, Facility, Unit"
        '
        'taskQFU_ManageList
        '
        Me.taskQFU_ManageList.Name = "taskQFU_Configure"
        Me.taskQFU_ManageList.OverFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.taskQFU_ManageList.Text = "Manage facility/unit list"
        Me.taskQFU_ManageList.UseMnemonic = False
        '
        'taskgroupMP
        '
        Me.taskgroupMP.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskMP_View, Me.taskMP_Save, Me.taskgroupMP_AnnualUpdates})
        Me.taskgroupMP.Name = "taskgroupMP"
        Me.taskgroupMP.Text = "Monitor Plan"
        '
        'taskMP_View
        '
        Me.taskMP_View.Name = "taskMP_Edit"
        Me.taskMP_View.Text = "View monitor plan"
        '
        'taskMP_Save
        '
        Me.taskMP_Save.Image = My.Resources.Resources.disk_yellow
        Me.taskMP_Save.Name = "taskMP_Save"
        Me.taskMP_Save.Text = "Save / export monitor plan"
        Me.taskMP_Save.Visible = False
        '
        'taskgroupMP_AnnualUpdates
        '
        Me.taskgroupMP_AnnualUpdates.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskMP_EvalUnitLoad, Me.taskMP_UpdateMonQuals, Me.taskMP_EvalSpans})
        Me.taskgroupMP_AnnualUpdates.Name = "taskgroupMP_AnnualUpdates"
        Me.taskgroupMP_AnnualUpdates.Text = "Annual Updates / Checks"
        Me.taskgroupMP_AnnualUpdates.Visible = False
        '
        'taskMP_EvalUnitLoad
        '
        Me.taskMP_EvalUnitLoad.Name = "taskMP_EvalUnitLoad"
        Me.taskMP_EvalUnitLoad.Text = "Evaluate unit load"
        Me.taskMP_EvalUnitLoad.Visible = False
        '
        'taskMP_UpdateMonQuals
        '
        Me.taskMP_UpdateMonQuals.Name = "taskMP_UpdateMonQuals"
        Me.taskMP_UpdateMonQuals.Text = "Update qualification percentages"
        Me.taskMP_UpdateMonQuals.Visible = False
        '
        'taskMP_EvalSpans
        '
        Me.taskMP_EvalSpans.Name = "taskMP_EvalSpans"
        Me.taskMP_EvalSpans.Text = "Evaluate ranges"
        Me.taskMP_EvalSpans.Visible = False
        '
        'taskgroupQA
        '
        Me.taskgroupQA.Enabled = False
        Me.taskgroupQA.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskQA_Import, Me.taskQA_Summary, Me.chkboxQA_ShowAll, Me.taskGroupQACEM, Me.taskgroupQANonCEM, Me.taskgroupQAOther, Me.taskQA_Save})
        Me.taskgroupQA.Name = "taskgroupQA"
        Me.taskgroupQA.Text = "QA"
        '
        'taskQA_Import
        '
        Me.taskQA_Import.Name = "taskQA_Import"
        Me.taskQA_Import.Text = "Import from XML"
        Me.taskQA_Import.Visible = False
        '
        'taskQA_Summary
        '
        Me.taskQA_Summary.Name = "taskQA_Summary"
        Me.taskQA_Summary.Text = "Summary"
        Me.taskQA_Summary.Visible = False
        '
        'chkboxQA_ShowAll
        '
        Me.chkboxQA_ShowAll.Name = "chkboxQA_ShowAll"
        Me.chkboxQA_ShowAll.Text = "Show all QA items"
        Me.chkboxQA_ShowAll.Visible = False
        '
        'taskGroupQACEM
        '
        Me.taskGroupQACEM.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskQA_7DayCal, Me.taskQA_CycleTime, Me.taskQA_Linearity, Me.taskQA_RATA, Me.taskQA_SFTL, Me.taskQA_SFTLRef, Me.taskQA_OfflineCalDemo, Me.taskQA_MonthlyHg, Me.taskQA_PMACA})
        Me.taskGroupQACEM.Name = "taskGroupQACEM"
        Me.taskGroupQACEM.Text = "CEM Tests"
        '
        'taskQA_7DayCal
        '
        Me.taskQA_7DayCal.Name = "taskQA_7DayCal"
        Me.taskQA_7DayCal.Text = "7-Day Cal Error Test"
        Me.taskQA_7DayCal.Visible = False
        '
        'taskQA_CycleTime
        '
        Me.taskQA_CycleTime.Name = "taskQA_CycleTime"
        Me.taskQA_CycleTime.Text = "Cycle Time Test"
        Me.taskQA_CycleTime.Visible = False
        '
        'taskQA_Linearity
        '
        Me.taskQA_Linearity.Name = "taskQA_Linearity"
        Me.taskQA_Linearity.Text = "Linearity Check"
        '
        'taskQA_RATA
        '
        Me.taskQA_RATA.Name = "taskQA_RATA"
        Me.taskQA_RATA.Text = "RATA"
        '
        'taskQA_SFTL
        '
        Me.taskQA_SFTL.Name = "taskQA_SFTL"
        Me.taskQA_SFTL.Text = "Stack Flow-to-Load"
        '
        'taskQA_SFTLRef
        '
        Me.taskQA_SFTLRef.Name = "taskQA_SFTLRef"
        Me.taskQA_SFTLRef.Text = "Stack Flow Reference"
        '
        'taskQA_OfflineCalDemo
        '
        Me.taskQA_OfflineCalDemo.Name = "taskQA_OfflineCalDemo"
        Me.taskQA_OfflineCalDemo.Text = "Offline Cal Demonstration"
        Me.taskQA_OfflineCalDemo.Visible = False
        '
        'taskQA_MonthlyHg
        '
        Me.taskQA_MonthlyHg.Name = "taskQA_MonthlyHg"
        Me.taskQA_MonthlyHg.Text = "Monthly Hg Converter Checks"
        Me.taskQA_MonthlyHg.Visible = False
        '
        'taskQA_PMACA
        '
        Me.taskQA_PMACA.Name = "taskQA_PMACA"
        Me.taskQA_PMACA.Text = "PM ACA Check"
        '
        'taskgroupQANonCEM
        '
        Me.taskgroupQANonCEM.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskQA_AETest, Me.taskQA_FuelFlowAccTest, Me.taskQA_TransmitterTest, Me.taskQA_FFTLCheck, Me.taskQA_FFTLBase, Me.taskQA_UnitDefaultTest})
        Me.taskgroupQANonCEM.Name = "taskgroupQANonCEM"
        Me.taskgroupQANonCEM.Text = "Non-CEM Tests"
        Me.taskgroupQANonCEM.Visible = False
        '
        'taskQA_AETest
        '
        Me.taskQA_AETest.Name = "taskQA_AETest"
        Me.taskQA_AETest.Text = "Appendix E Correlation Test"
        '
        'taskQA_FuelFlowAccTest
        '
        Me.taskQA_FuelFlowAccTest.Name = "taskQA_FuelFlowAccTest"
        Me.taskQA_FuelFlowAccTest.Text = "Fuel Flowmeter Accuracy Test"
        '
        'taskQA_TransmitterTest
        '
        Me.taskQA_TransmitterTest.Name = "taskQA_TransmitterTest"
        Me.taskQA_TransmitterTest.Text = "Transmitter Transducer Test"
        '
        'taskQA_FFTLCheck
        '
        Me.taskQA_FFTLCheck.Name = "taskQA_FFTL"
        Me.taskQA_FFTLCheck.Text = "Fuel Flow-to-Load Check"
        '
        'taskQA_FFTLBase
        '
        Me.taskQA_FFTLBase.Name = "Task1"
        Me.taskQA_FFTLBase.Text = "Fuel Flow-to-Load Baseline"
        '
        'taskQA_UnitDefaultTest
        '
        Me.taskQA_UnitDefaultTest.Name = "taskQA_UnitDefaultTest"
        Me.taskQA_UnitDefaultTest.Text = "Unit Default Test (LME)"
        '
        'taskgroupQAOther
        '
        Me.taskgroupQAOther.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskQA_Events, Me.taskQA_ExtExmp, Me.taskQA_MiscTests})
        Me.taskgroupQAOther.Name = "taskgroupQAOther"
        Me.taskgroupQAOther.Text = "Other"
        Me.taskgroupQAOther.Visible = False
        '
        'taskQA_Events
        '
        Me.taskQA_Events.Name = "taskQA_Events"
        Me.taskQA_Events.Text = "QA/Certification Events"
        '
        'taskQA_ExtExmp
        '
        Me.taskQA_ExtExmp.Name = "taskQA_ExtExmp"
        Me.taskQA_ExtExmp.Text = "Test Extensions/Exemptions"
        '
        'taskQA_MiscTests
        '
        Me.taskQA_MiscTests.Name = "taskQA_MiscTests"
        Me.taskQA_MiscTests.Text = "Misc. Tests"
        '
        'taskQA_Save
        '
        Me.taskQA_Save.Image = My.Resources.Resources.disk_yellow
        Me.taskQA_Save.Name = "taskQA_Save"
        Me.taskQA_Save.Text = "Save / Export"
        '
        'taskgroupEm
        '
        Me.taskgroupEm.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskgroupEmRaw, Me.taskgroupEmDataMod, Me.taskgroupTTTT, Me.taskgroupEmReport})
        Me.taskgroupEm.Name = "taskgroupEm"
        Me.taskgroupEm.Text = "Emissions"
        '
        'taskgroupEmRaw
        '
        Me.taskgroupEmRaw.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskEm_HourlyData, Me.taskEm_Cals, Me.taskEm_IntfChecks})
        Me.taskgroupEmRaw.Name = "taskgroupEmRaw"
        Me.taskgroupEmRaw.Text = "Raw DAHS Data"
        '
        'taskEm_HourlyData
        '
        Me.taskEm_HourlyData.Image = My.Resources.Resources.pencil2
        Me.taskEm_HourlyData.Name = "taskEm_HourlyData"
        Me.taskEm_HourlyData.Text = "View/edit hourly data"
        '
        'taskEm_Cals
        '
        Me.taskEm_Cals.Name = "taskEm_Cals"
        Me.taskEm_Cals.Text = "View daily cal checks"
        '
        'taskEm_IntfChecks
        '
        Me.taskEm_IntfChecks.Name = "taskEm_IntfChecks"
        Me.taskEm_IntfChecks.Text = "View daily interference checks"
        Me.taskEm_IntfChecks.Visible = False
        '
        'taskgroupEmDataMod
        '
        Me.taskgroupEmDataMod.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.chkboxEm_NonOpQtr, Me.taskEm_LKAnalyzers, Me.taskEm_InvalidPeriods})
        Me.taskgroupEmDataMod.Name = "taskgroupEmDataMod"
        Me.taskgroupEmDataMod.Text = "Data Modifications"
        Me.taskgroupEmDataMod.Visible = False
        '
        'chkboxEm_NonOpQtr
        '
        Me.chkboxEm_NonOpQtr.Name = "chkboxEm_NonOpQtr"
        Me.chkboxEm_NonOpQtr.Text = "Non-operating quarter"
        Me.chkboxEm_NonOpQtr.Visible = False
        '
        'taskEm_LKAnalyzers
        '
        Me.taskEm_LKAnalyzers.Name = "taskEm_LKAnalyzers"
        Me.taskEm_LKAnalyzers.Text = "LK Analyzers"
        Me.taskEm_LKAnalyzers.Visible = False
        '
        'taskEm_InvalidPeriods
        '
        Me.taskEm_InvalidPeriods.Name = "taskEm_InvalidPeriods"
        Me.taskEm_InvalidPeriods.Text = "Additional Invalid Data Periods"
        Me.taskEm_InvalidPeriods.Visible = False
        '
        'taskgroupTTTT
        '
        Me.taskgroupTTTT.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskTTTT_AnnualOutput})
        Me.taskgroupTTTT.Name = "taskgroupTTTT"
        Me.taskgroupTTTT.Text = "NSPS Subpart TTTT"
        '
        'taskTTTT_AnnualOutput
        '
        Me.taskTTTT_AnnualOutput.Name = "taskTTTT_AnnualOutput"
        Me.taskTTTT_AnnualOutput.Text = "Annual Output (Q4 report only)"
        Me.taskTTTT_AnnualOutput.UseMnemonic = False
        '
        'taskgroupEmReport
        '
        Me.taskgroupEmReport.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskEm_Summary, Me.taskEm_Generate})
        Me.taskgroupEmReport.Name = "taskgroupEmReport"
        Me.taskgroupEmReport.Text = "Reported Emissions Data"
        '
        'taskEm_Summary
        '
        Me.taskEm_Summary.Name = "taskEm_Summary"
        Me.taskEm_Summary.Text = "View/edit comment"
        Me.taskEm_Summary.UseMnemonic = False
        Me.taskEm_Summary.Visible = False
        '
        'taskEm_Generate
        '
        Me.taskEm_Generate.Image = My.Resources.Resources.media_play_green
        Me.taskEm_Generate.Name = "taskEm_Generate"
        Me.taskEm_Generate.Text = "Create XML file"
        '
        'taskgroupMATS
        '
        Me.taskgroupMATS.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskgroupMATSCompliance})
        Me.taskgroupMATS.Name = "tskgroupMATSComp"
        Me.taskgroupMATS.Text = "MATS"
        '
        'taskgroupMATSCompliance
        '
        Me.taskgroupMATSCompliance.Items.AddRange(New Xceed.SmartUI.SmartItem() {Me.taskMATSComp_Generate})
        Me.taskgroupMATSCompliance.Name = "tskGroup_MATSCompliance"
        Me.taskgroupMATSCompliance.Text = "30-day Compliance"
        '
        'taskMATSComp_Generate
        '
        Me.taskMATSComp_Generate.Image = My.Resources.Resources.media_play_green
        Me.taskMATSComp_Generate.Name = "tskMATSComp_Generate"
        Me.taskMATSComp_Generate.Text = "Create PDF file"
        '
        'ValidationProvider1
        '
        Me.ValidationProvider1.Icon = CType(resources.GetObject("ValidationProvider1.Icon"), System.Drawing.Icon)
        '
        'BreezeTaskPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SmartExplorerTaskPane1)
        Me.Name = "BreezeTaskPanel"
        Me.Size = New System.Drawing.Size(250, 394)
        CType(Me.SmartExplorerTaskPane1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ValidationProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents SmartExplorerTaskPane1 As Xceed.SmartUI.Controls.ExplorerTaskPane.SmartExplorerTaskPane
    Private WithEvents taskgroupQFU As Xceed.SmartUI.Controls.ExplorerTaskPane.Group
    Private WithEvents taskQFU_ManageList As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQFU_SelectQFU As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskgroupMP As Xceed.SmartUI.Controls.ExplorerTaskPane.Group
    Private WithEvents taskMP_View As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskMP_Save As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskgroupMP_AnnualUpdates As Xceed.SmartUI.Controls.OfficeTaskPane.Group
    Private WithEvents taskMP_EvalUnitLoad As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskMP_UpdateMonQuals As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskMP_EvalSpans As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskgroupQA As Xceed.SmartUI.Controls.ExplorerTaskPane.Group
    Private WithEvents taskQA_Import As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_Summary As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents chkboxQA_ShowAll As Xceed.SmartUI.Controls.OptionList.CheckBoxNode
    Private WithEvents taskQA_Save As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskGroupQACEM As Xceed.SmartUI.Controls.OfficeTaskPane.Group
    Private WithEvents taskgroupQANonCEM As Xceed.SmartUI.Controls.OfficeTaskPane.Group
    Private WithEvents taskgroupQAOther As Xceed.SmartUI.Controls.OfficeTaskPane.Group
    Private WithEvents taskQA_7DayCal As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_CycleTime As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_Linearity As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_RATA As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_SFTL As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_OfflineCalDemo As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_AETest As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_MonthlyHg As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_FuelFlowAccTest As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_TransmitterTest As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_FFTLCheck As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_UnitDefaultTest As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_Events As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_ExtExmp As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskQA_MiscTests As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskgroupEm As Xceed.SmartUI.Controls.ExplorerTaskPane.Group
    Private WithEvents taskgroupEmRaw As Xceed.SmartUI.Controls.OfficeTaskPane.Group
    Private WithEvents taskgroupEmDataMod As Xceed.SmartUI.Controls.OfficeTaskPane.Group
    Private WithEvents taskgroupEmReport As Xceed.SmartUI.Controls.OfficeTaskPane.Group
    Private WithEvents taskgroupTTTT As Xceed.SmartUI.Controls.OfficeTaskPane.Group
    Private WithEvents taskEm_HourlyData As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskEm_Cals As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskEm_IntfChecks As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents chkboxEm_NonOpQtr As Xceed.SmartUI.Controls.OptionList.CheckBoxNode
    Private WithEvents taskEm_LKAnalyzers As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskEm_InvalidPeriods As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskEm_Generate As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskEm_Summary As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Private WithEvents taskTTTT_AnnualOutput As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Friend WithEvents taskQA_FFTLBase As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Friend WithEvents ValidationProvider1 As Xceed.Validation.ValidationProvider
    Friend WithEvents taskQA_SFTLRef As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Friend WithEvents taskQA_PMACA As Xceed.SmartUI.Controls.OfficeTaskPane.Task
    Friend WithEvents taskgroupMATS As Xceed.SmartUI.Controls.ExplorerTaskPane.Group
    Friend WithEvents taskgroupMATSCompliance As Xceed.SmartUI.Controls.OfficeTaskPane.Group
    Friend WithEvents taskMATSComp_Generate As Xceed.SmartUI.Controls.OfficeTaskPane.Task

End Class
End Namespace
