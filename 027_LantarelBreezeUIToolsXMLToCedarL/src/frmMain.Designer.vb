Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents txtFilename As System.Windows.Forms.TextBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents chkNOxppm As System.Windows.Forms.CheckBox
    Private WithEvents txtNOxppmPID As System.Windows.Forms.TextBox
    Private WithEvents buttonLoadData As System.Windows.Forms.Button
    Private WithEvents txtSO2ppmPID As System.Windows.Forms.TextBox
    Private WithEvents chkSO2ppm As System.Windows.Forms.CheckBox
    Private WithEvents txtCO2DiluentPID As System.Windows.Forms.TextBox
    Private WithEvents chkCO2 As System.Windows.Forms.CheckBox
    Private WithEvents txtO2DryPID As System.Windows.Forms.TextBox
    Private WithEvents chkO2Dry As System.Windows.Forms.CheckBox
    Private WithEvents txtO2WetPID As System.Windows.Forms.TextBox
    Private WithEvents chkO2Wet As System.Windows.Forms.CheckBox
    Private WithEvents txtMoisturePID As System.Windows.Forms.TextBox
    Private WithEvents chkMoisture As System.Windows.Forms.CheckBox
    Private WithEvents txtStackFlowPID As System.Windows.Forms.TextBox
    Private WithEvents chkStackFlow As System.Windows.Forms.CheckBox
    Private WithEvents txtUnitOpTimePID As System.Windows.Forms.TextBox
    Private WithEvents chkUnitOpTime As System.Windows.Forms.CheckBox
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents txtUnitID As System.Windows.Forms.TextBox
    Private WithEvents txtUnitLoadPID As System.Windows.Forms.TextBox
    Private WithEvents chkUnitLoad As System.Windows.Forms.CheckBox
    Private WithEvents txtStackFlowFactor As System.Windows.Forms.TextBox
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents txtADFuelOpTimePID As System.Windows.Forms.TextBox
    Private WithEvents chkADFuelOpTime As System.Windows.Forms.CheckBox
    Private WithEvents txtADFuelCode As System.Windows.Forms.TextBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents txtADFuelGCVPID As System.Windows.Forms.TextBox
    Private WithEvents chkADFuelGCV As System.Windows.Forms.CheckBox
    Private WithEvents txtADFuelMassFlowPID As System.Windows.Forms.TextBox
    Private WithEvents chkADFuelMassFlow As System.Windows.Forms.CheckBox
    Private WithEvents txtADFuelVolFlowPID As System.Windows.Forms.TextBox
    Private WithEvents chkADFuelVolFlow As System.Windows.Forms.CheckBox
    Private WithEvents txtADFuelGCVFactor As System.Windows.Forms.TextBox
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents txtADFuelDensityPID As System.Windows.Forms.TextBox
    Private WithEvents chkADFuelDensity As System.Windows.Forms.CheckBox
    Private WithEvents txtADFuelMassFlowFactor As System.Windows.Forms.TextBox
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents txtADFuelVolFlowFactor As System.Windows.Forms.TextBox
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents txtCalCID1 As System.Windows.Forms.TextBox
    Private WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents txtCalPIDSpan1 As System.Windows.Forms.TextBox
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents txtCalPIDZero1 As System.Windows.Forms.TextBox
    Private WithEvents Label12 As System.Windows.Forms.Label
    Private WithEvents txtCalSpan1 As System.Windows.Forms.TextBox
    Private WithEvents chkCal1 As System.Windows.Forms.CheckBox
    Private WithEvents chkCal3 As System.Windows.Forms.CheckBox
    Private WithEvents txtCalPIDSpan3 As System.Windows.Forms.TextBox
    Private WithEvents txtCalPIDZero3 As System.Windows.Forms.TextBox
    Private WithEvents txtCalSpan3 As System.Windows.Forms.TextBox
    Private WithEvents txtCalCID3 As System.Windows.Forms.TextBox
    Private WithEvents chkCal2 As System.Windows.Forms.CheckBox
    Private WithEvents txtCalPIDSpan2 As System.Windows.Forms.TextBox
    Private WithEvents txtCalPIDZero2 As System.Windows.Forms.TextBox
    Private WithEvents txtCalSpan2 As System.Windows.Forms.TextBox
    Private WithEvents txtCalCID2 As System.Windows.Forms.TextBox
    Private WithEvents txtCalInstSpan3 As System.Windows.Forms.TextBox
    Private WithEvents txtCalInstSpan2 As System.Windows.Forms.TextBox
    Private WithEvents txtCalInstSpan1 As System.Windows.Forms.TextBox
    Private WithEvents Label14 As System.Windows.Forms.Label
    Private WithEvents txtCalAllowableDrift3 As System.Windows.Forms.TextBox
    Private WithEvents txtCalAllowableDrift2 As System.Windows.Forms.TextBox
    Private WithEvents txtCalAllowableDrift1 As System.Windows.Forms.TextBox
    Private WithEvents Label15 As System.Windows.Forms.Label
    Private WithEvents buttonGetGCVUOMFromCedar As System.Windows.Forms.Button
    Private WithEvents buttonGetVolFlowUOMFromCedar As System.Windows.Forms.Button
    Private WithEvents Cedar4Panel As System.Windows.Forms.Panel
    Private WithEvents txtC4UserDB As System.Windows.Forms.TextBox
    Private WithEvents txtC4DataDB As System.Windows.Forms.TextBox
    Private WithEvents txtC4ConfigDB As System.Windows.Forms.TextBox
    Private WithEvents dragDropSupportedForUserDB As System.Windows.Forms.Label
    Private WithEvents dragDropSupportedForDataDB As System.Windows.Forms.Label
    Private WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Cedar5Panel As System.Windows.Forms.Panel
    Private WithEvents txtC5DataDBConnection As System.Windows.Forms.TextBox
    Private WithEvents txtC5ConfigDBConnection As System.Windows.Forms.TextBox
    Private WithEvents Label16 As System.Windows.Forms.Label
    Private WithEvents Label17 As System.Windows.Forms.Label
    Private WithEvents txtC5SiteID As System.Windows.Forms.TextBox
    Private WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents C5RadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents C4RadioButton As System.Windows.Forms.RadioButton
    Private WithEvents txtC5CalMinutesToAdd3 As System.Windows.Forms.TextBox
    Private WithEvents txtC5CalMinutesToAdd2 As System.Windows.Forms.TextBox
    Private WithEvents txtC5CalMinutesToAdd1 As System.Windows.Forms.TextBox
    Private WithEvents Label20 As System.Windows.Forms.Label
    Private WithEvents txtC5DataDBDotNetConnection As System.Windows.Forms.TextBox
    Private WithEvents Label18 As System.Windows.Forms.Label
    Private WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.buttonLoadData = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.buttonGetVolFlowUOMFromCedar = New System.Windows.Forms.Button
        Me.buttonGetGCVUOMFromCedar = New System.Windows.Forms.Button
        Me.Label20 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Cedar4Panel = New System.Windows.Forms.Panel
        Me.dragDropSupportedForUserDB = New System.Windows.Forms.Label
        Me.dragDropSupportedForDataDB = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Cedar5Panel = New System.Windows.Forms.Panel
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.C5RadioButton = New System.Windows.Forms.RadioButton
        Me.C4RadioButton = New System.Windows.Forms.RadioButton
        Me.txtC4UserDB = New System.Windows.Forms.TextBox
        Me.txtC4DataDB = New System.Windows.Forms.TextBox
        Me.txtC4ConfigDB = New System.Windows.Forms.TextBox
        Me.txtC5DataDBDotNetConnection = New System.Windows.Forms.TextBox
        Me.txtC5SiteID = New System.Windows.Forms.TextBox
        Me.txtC5DataDBConnection = New System.Windows.Forms.TextBox
        Me.txtC5ConfigDBConnection = New System.Windows.Forms.TextBox
        Me.txtC5CalMinutesToAdd3 = New System.Windows.Forms.TextBox
        Me.txtC5CalMinutesToAdd2 = New System.Windows.Forms.TextBox
        Me.txtC5CalMinutesToAdd1 = New System.Windows.Forms.TextBox
        Me.txtCalAllowableDrift3 = New System.Windows.Forms.TextBox
        Me.txtCalAllowableDrift2 = New System.Windows.Forms.TextBox
        Me.txtCalAllowableDrift1 = New System.Windows.Forms.TextBox
        Me.txtCalInstSpan3 = New System.Windows.Forms.TextBox
        Me.txtCalInstSpan2 = New System.Windows.Forms.TextBox
        Me.txtCalInstSpan1 = New System.Windows.Forms.TextBox
        Me.chkCal3 = New System.Windows.Forms.CheckBox
        Me.txtCalPIDSpan3 = New System.Windows.Forms.TextBox
        Me.txtCalPIDZero3 = New System.Windows.Forms.TextBox
        Me.txtCalSpan3 = New System.Windows.Forms.TextBox
        Me.txtCalCID3 = New System.Windows.Forms.TextBox
        Me.chkCal2 = New System.Windows.Forms.CheckBox
        Me.txtCalPIDSpan2 = New System.Windows.Forms.TextBox
        Me.txtCalPIDZero2 = New System.Windows.Forms.TextBox
        Me.txtCalSpan2 = New System.Windows.Forms.TextBox
        Me.txtCalCID2 = New System.Windows.Forms.TextBox
        Me.chkCal1 = New System.Windows.Forms.CheckBox
        Me.txtCalPIDSpan1 = New System.Windows.Forms.TextBox
        Me.txtCalPIDZero1 = New System.Windows.Forms.TextBox
        Me.txtCalSpan1 = New System.Windows.Forms.TextBox
        Me.txtCalCID1 = New System.Windows.Forms.TextBox
        Me.txtADFuelMassFlowFactor = New System.Windows.Forms.TextBox
        Me.txtADFuelVolFlowFactor = New System.Windows.Forms.TextBox
        Me.txtADFuelDensityPID = New System.Windows.Forms.TextBox
        Me.chkADFuelDensity = New System.Windows.Forms.CheckBox
        Me.txtADFuelGCVFactor = New System.Windows.Forms.TextBox
        Me.txtADFuelGCVPID = New System.Windows.Forms.TextBox
        Me.chkADFuelGCV = New System.Windows.Forms.CheckBox
        Me.txtADFuelMassFlowPID = New System.Windows.Forms.TextBox
        Me.chkADFuelMassFlow = New System.Windows.Forms.CheckBox
        Me.txtADFuelVolFlowPID = New System.Windows.Forms.TextBox
        Me.chkADFuelVolFlow = New System.Windows.Forms.CheckBox
        Me.txtADFuelOpTimePID = New System.Windows.Forms.TextBox
        Me.chkADFuelOpTime = New System.Windows.Forms.CheckBox
        Me.txtADFuelCode = New System.Windows.Forms.TextBox
        Me.txtStackFlowFactor = New System.Windows.Forms.TextBox
        Me.txtUnitID = New System.Windows.Forms.TextBox
        Me.txtUnitOpTimePID = New System.Windows.Forms.TextBox
        Me.chkUnitOpTime = New System.Windows.Forms.CheckBox
        Me.txtUnitLoadPID = New System.Windows.Forms.TextBox
        Me.chkUnitLoad = New System.Windows.Forms.CheckBox
        Me.txtStackFlowPID = New System.Windows.Forms.TextBox
        Me.chkStackFlow = New System.Windows.Forms.CheckBox
        Me.txtMoisturePID = New System.Windows.Forms.TextBox
        Me.chkMoisture = New System.Windows.Forms.CheckBox
        Me.txtO2WetPID = New System.Windows.Forms.TextBox
        Me.chkO2Wet = New System.Windows.Forms.CheckBox
        Me.txtO2DryPID = New System.Windows.Forms.TextBox
        Me.chkO2Dry = New System.Windows.Forms.CheckBox
        Me.txtCO2DiluentPID = New System.Windows.Forms.TextBox
        Me.chkCO2 = New System.Windows.Forms.CheckBox
        Me.txtSO2ppmPID = New System.Windows.Forms.TextBox
        Me.chkSO2ppm = New System.Windows.Forms.CheckBox
        Me.txtFilename = New System.Windows.Forms.TextBox
        Me.txtNOxppmPID = New System.Windows.Forms.TextBox
        Me.chkNOxppm = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Cedar4Panel.SuspendLayout()
        Me.Cedar5Panel.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(8, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(670, 16)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "This utility loads hourly data and daily cal data from an ECMPS XML emissions fil" & _
            "e into a Cedar database."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(7, 164)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 15)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "XML file:"
        '
        'buttonLoadData
        '
        Me.buttonLoadData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonLoadData.Location = New System.Drawing.Point(598, 485)
        Me.buttonLoadData.Name = "buttonLoadData"
        Me.buttonLoadData.Size = New System.Drawing.Size(80, 23)
        Me.buttonLoadData.TabIndex = 33
        Me.buttonLoadData.Text = "Load Data"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(7, 183)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(68, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Unit ID:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(287, 374)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 20)
        Me.Label5.TabIndex = 34
        Me.Label5.Text = "x"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(329, 16)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(56, 19)
        Me.Label14.TabIndex = 41
        Me.Label14.Text = "Inst. Span"
        Me.ToolTip1.SetToolTip(Me.Label14, "75 instrument span")
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(391, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(58, 19)
        Me.Label15.TabIndex = 45
        Me.Label15.Text = "Allow. Drift"
        Me.ToolTip1.SetToolTip(Me.Label15, "Allowable Drift (in ppm, %O2, or %CO2)")
        '
        'buttonGetVolFlowUOMFromCedar
        '
        Me.buttonGetVolFlowUOMFromCedar.Location = New System.Drawing.Point(273, 61)
        Me.buttonGetVolFlowUOMFromCedar.Name = "buttonGetVolFlowUOMFromCedar"
        Me.buttonGetVolFlowUOMFromCedar.Size = New System.Drawing.Size(23, 23)
        Me.buttonGetVolFlowUOMFromCedar.TabIndex = 56
        Me.buttonGetVolFlowUOMFromCedar.Text = "*"
        Me.ToolTip1.SetToolTip(Me.buttonGetVolFlowUOMFromCedar, "Look at CeDAR measurement units to determine GCV multiplication factor (gas only)")
        Me.buttonGetVolFlowUOMFromCedar.UseVisualStyleBackColor = True
        '
        'buttonGetGCVUOMFromCedar
        '
        Me.buttonGetGCVUOMFromCedar.Location = New System.Drawing.Point(273, 101)
        Me.buttonGetGCVUOMFromCedar.Name = "buttonGetGCVUOMFromCedar"
        Me.buttonGetGCVUOMFromCedar.Size = New System.Drawing.Size(23, 23)
        Me.buttonGetGCVUOMFromCedar.TabIndex = 57
        Me.buttonGetGCVUOMFromCedar.Text = "*"
        Me.ToolTip1.SetToolTip(Me.buttonGetGCVUOMFromCedar, "Look at CeDAR measurement units to determine GCV multiplication factor (gas only)")
        Me.buttonGetGCVUOMFromCedar.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(455, 16)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(77, 19)
        Me.Label20.TabIndex = 53
        Me.Label20.Text = "C5 Time Add"
        Me.ToolTip1.SetToolTip(Me.Label20, "75 instrument span")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.buttonGetGCVUOMFromCedar)
        Me.GroupBox1.Controls.Add(Me.buttonGetVolFlowUOMFromCedar)
        Me.GroupBox1.Controls.Add(Me.txtADFuelMassFlowFactor)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.txtADFuelVolFlowFactor)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.txtADFuelDensityPID)
        Me.GroupBox1.Controls.Add(Me.chkADFuelDensity)
        Me.GroupBox1.Controls.Add(Me.txtADFuelGCVFactor)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtADFuelGCVPID)
        Me.GroupBox1.Controls.Add(Me.chkADFuelGCV)
        Me.GroupBox1.Controls.Add(Me.txtADFuelMassFlowPID)
        Me.GroupBox1.Controls.Add(Me.chkADFuelMassFlow)
        Me.GroupBox1.Controls.Add(Me.txtADFuelVolFlowPID)
        Me.GroupBox1.Controls.Add(Me.chkADFuelVolFlow)
        Me.GroupBox1.Controls.Add(Me.txtADFuelOpTimePID)
        Me.GroupBox1.Controls.Add(Me.chkADFuelOpTime)
        Me.GroupBox1.Controls.Add(Me.txtADFuelCode)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Location = New System.Drawing.Point(371, 211)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(307, 154)
        Me.GroupBox1.TabIndex = 36
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Appendix D Fuel"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(200, 86)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(12, 20)
        Me.Label9.TabIndex = 54
        Me.Label9.Text = "x"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(200, 66)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(12, 20)
        Me.Label8.TabIndex = 52
        Me.Label8.Text = "x"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(200, 106)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(12, 20)
        Me.Label7.TabIndex = 48
        Me.Label7.Text = "x"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(10, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 16)
        Me.Label6.TabIndex = 38
        Me.Label6.Text = "Fuel:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtC5CalMinutesToAdd3)
        Me.GroupBox2.Controls.Add(Me.txtC5CalMinutesToAdd2)
        Me.GroupBox2.Controls.Add(Me.txtC5CalMinutesToAdd1)
        Me.GroupBox2.Controls.Add(Me.Label20)
        Me.GroupBox2.Controls.Add(Me.txtCalAllowableDrift3)
        Me.GroupBox2.Controls.Add(Me.txtCalAllowableDrift2)
        Me.GroupBox2.Controls.Add(Me.txtCalAllowableDrift1)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.txtCalInstSpan3)
        Me.GroupBox2.Controls.Add(Me.txtCalInstSpan2)
        Me.GroupBox2.Controls.Add(Me.txtCalInstSpan1)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.chkCal3)
        Me.GroupBox2.Controls.Add(Me.txtCalPIDSpan3)
        Me.GroupBox2.Controls.Add(Me.txtCalPIDZero3)
        Me.GroupBox2.Controls.Add(Me.txtCalSpan3)
        Me.GroupBox2.Controls.Add(Me.txtCalCID3)
        Me.GroupBox2.Controls.Add(Me.chkCal2)
        Me.GroupBox2.Controls.Add(Me.txtCalPIDSpan2)
        Me.GroupBox2.Controls.Add(Me.txtCalPIDZero2)
        Me.GroupBox2.Controls.Add(Me.txtCalSpan2)
        Me.GroupBox2.Controls.Add(Me.txtCalCID2)
        Me.GroupBox2.Controls.Add(Me.chkCal1)
        Me.GroupBox2.Controls.Add(Me.txtCalPIDSpan1)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.txtCalPIDZero1)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.txtCalSpan1)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.txtCalCID1)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 398)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(541, 110)
        Me.GroupBox2.TabIndex = 37
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Daily Cal Checks"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(228, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(95, 19)
        Me.Label13.TabIndex = 28
        Me.Label13.Text = "Cal PID - Span"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(127, 16)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(95, 19)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "Cal PID - Zero"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(83, 16)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(38, 16)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "Span"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(34, 16)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(43, 16)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "CID"
        '
        'Cedar4Panel
        '
        Me.Cedar4Panel.Controls.Add(Me.txtC4UserDB)
        Me.Cedar4Panel.Controls.Add(Me.txtC4DataDB)
        Me.Cedar4Panel.Controls.Add(Me.txtC4ConfigDB)
        Me.Cedar4Panel.Controls.Add(Me.dragDropSupportedForUserDB)
        Me.Cedar4Panel.Controls.Add(Me.dragDropSupportedForDataDB)
        Me.Cedar4Panel.Controls.Add(Me.Label1)
        Me.Cedar4Panel.Location = New System.Drawing.Point(538, 12)
        Me.Cedar4Panel.Name = "Cedar4Panel"
        Me.Cedar4Panel.Size = New System.Drawing.Size(670, 66)
        Me.Cedar4Panel.TabIndex = 38
        Me.Cedar4Panel.Visible = False
        '
        'dragDropSupportedForUserDB
        '
        Me.dragDropSupportedForUserDB.Location = New System.Drawing.Point(0, 48)
        Me.dragDropSupportedForUserDB.Name = "dragDropSupportedForUserDB"
        Me.dragDropSupportedForUserDB.Size = New System.Drawing.Size(67, 16)
        Me.dragDropSupportedForUserDB.TabIndex = 11
        Me.dragDropSupportedForUserDB.Text = "User DB:"
        '
        'dragDropSupportedForDataDB
        '
        Me.dragDropSupportedForDataDB.Location = New System.Drawing.Point(0, 28)
        Me.dragDropSupportedForDataDB.Name = "dragDropSupportedForDataDB"
        Me.dragDropSupportedForDataDB.Size = New System.Drawing.Size(67, 16)
        Me.dragDropSupportedForDataDB.TabIndex = 9
        Me.dragDropSupportedForDataDB.Text = "Data DB:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 16)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Config DB:"
        '
        'Cedar5Panel
        '
        Me.Cedar5Panel.Controls.Add(Me.txtC5DataDBDotNetConnection)
        Me.Cedar5Panel.Controls.Add(Me.Label18)
        Me.Cedar5Panel.Controls.Add(Me.txtC5SiteID)
        Me.Cedar5Panel.Controls.Add(Me.Label19)
        Me.Cedar5Panel.Controls.Add(Me.txtC5DataDBConnection)
        Me.Cedar5Panel.Controls.Add(Me.txtC5ConfigDBConnection)
        Me.Cedar5Panel.Controls.Add(Me.Label16)
        Me.Cedar5Panel.Controls.Add(Me.Label17)
        Me.Cedar5Panel.Location = New System.Drawing.Point(10, 62)
        Me.Cedar5Panel.Name = "Cedar5Panel"
        Me.Cedar5Panel.Size = New System.Drawing.Size(668, 91)
        Me.Cedar5Panel.TabIndex = 39
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(1, 64)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(138, 17)
        Me.Label18.TabIndex = 21
        Me.Label18.Text = "Data DB Connection (.net):"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(1, 5)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(67, 17)
        Me.Label19.TabIndex = 19
        Me.Label19.Text = "Site ID:"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(1, 45)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(138, 17)
        Me.Label16.TabIndex = 17
        Me.Label16.Text = "Data DB Connection:"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(1, 25)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(138, 17)
        Me.Label17.TabIndex = 15
        Me.Label17.Text = "Config DB Connection:"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.C5RadioButton)
        Me.Panel2.Controls.Add(Me.C4RadioButton)
        Me.Panel2.Location = New System.Drawing.Point(11, 29)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(263, 25)
        Me.Panel2.TabIndex = 41
        '
        'C5RadioButton
        '
        Me.C5RadioButton.AutoSize = True
        Me.C5RadioButton.Checked = True
        Me.C5RadioButton.Location = New System.Drawing.Point(86, 3)
        Me.C5RadioButton.Name = "C5RadioButton"
        Me.C5RadioButton.Size = New System.Drawing.Size(68, 17)
        Me.C5RadioButton.TabIndex = 42
        Me.C5RadioButton.TabStop = True
        Me.C5RadioButton.Text = "Cedar 5+"
        Me.C5RadioButton.UseVisualStyleBackColor = True
        '
        'C4RadioButton
        '
        Me.C4RadioButton.AutoSize = True
        Me.C4RadioButton.Location = New System.Drawing.Point(2, 3)
        Me.C4RadioButton.Name = "C4RadioButton"
        Me.C4RadioButton.Size = New System.Drawing.Size(62, 17)
        Me.C4RadioButton.TabIndex = 41
        Me.C4RadioButton.Text = "Cedar 4"
        Me.C4RadioButton.UseVisualStyleBackColor = True
        '
        'txtC4UserDB
        '
        Me.txtC4UserDB.AllowDrop = True
        Me.txtC4UserDB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtC4UserDB.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "C4UserDB", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtC4UserDB.Location = New System.Drawing.Point(72, 45)
        Me.txtC4UserDB.Name = "txtC4UserDB"
        Me.txtC4UserDB.Size = New System.Drawing.Size(598, 20)
        Me.txtC4UserDB.TabIndex = 12
        Me.txtC4UserDB.Text = My.MySettings.Default.C4UserDB
        '
        'txtC4DataDB
        '
        Me.txtC4DataDB.AllowDrop = True
        Me.txtC4DataDB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtC4DataDB.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "C4DataDB", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtC4DataDB.Location = New System.Drawing.Point(72, 25)
        Me.txtC4DataDB.Name = "txtC4DataDB"
        Me.txtC4DataDB.Size = New System.Drawing.Size(598, 20)
        Me.txtC4DataDB.TabIndex = 10
        Me.txtC4DataDB.Text = My.MySettings.Default.C4DataDB
        '
        'txtC4ConfigDB
        '
        Me.txtC4ConfigDB.AllowDrop = True
        Me.txtC4ConfigDB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtC4ConfigDB.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "C4ConfigDB", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtC4ConfigDB.Location = New System.Drawing.Point(72, 5)
        Me.txtC4ConfigDB.Name = "txtC4ConfigDB"
        Me.txtC4ConfigDB.Size = New System.Drawing.Size(598, 20)
        Me.txtC4ConfigDB.TabIndex = 8
        Me.txtC4ConfigDB.Text = My.MySettings.Default.C4ConfigDB
        '
        'txtC5DataDBDotNetConnection
        '
        Me.txtC5DataDBDotNetConnection.AllowDrop = True
        Me.txtC5DataDBDotNetConnection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtC5DataDBDotNetConnection.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "C5DataDBDotNet", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtC5DataDBDotNetConnection.Location = New System.Drawing.Point(144, 61)
        Me.txtC5DataDBDotNetConnection.Name = "txtC5DataDBDotNetConnection"
        Me.txtC5DataDBDotNetConnection.Size = New System.Drawing.Size(524, 20)
        Me.txtC5DataDBDotNetConnection.TabIndex = 22
        Me.txtC5DataDBDotNetConnection.Text = My.MySettings.Default.C5DataDBDotNet
        '
        'txtC5SiteID
        '
        Me.txtC5SiteID.AllowDrop = True
        Me.txtC5SiteID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "C5SiteID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtC5SiteID.Location = New System.Drawing.Point(144, 3)
        Me.txtC5SiteID.Name = "txtC5SiteID"
        Me.txtC5SiteID.Size = New System.Drawing.Size(97, 20)
        Me.txtC5SiteID.TabIndex = 20
        Me.txtC5SiteID.Text = My.MySettings.Default.C5SiteID
        '
        'txtC5DataDBConnection
        '
        Me.txtC5DataDBConnection.AllowDrop = True
        Me.txtC5DataDBConnection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtC5DataDBConnection.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "C5DataDB", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtC5DataDBConnection.Location = New System.Drawing.Point(144, 42)
        Me.txtC5DataDBConnection.Name = "txtC5DataDBConnection"
        Me.txtC5DataDBConnection.Size = New System.Drawing.Size(524, 20)
        Me.txtC5DataDBConnection.TabIndex = 18
        Me.txtC5DataDBConnection.Text = My.MySettings.Default.C5DataDB
        '
        'txtC5ConfigDBConnection
        '
        Me.txtC5ConfigDBConnection.AllowDrop = True
        Me.txtC5ConfigDBConnection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtC5ConfigDBConnection.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "C5ConfigDB", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtC5ConfigDBConnection.Location = New System.Drawing.Point(144, 23)
        Me.txtC5ConfigDBConnection.Name = "txtC5ConfigDBConnection"
        Me.txtC5ConfigDBConnection.Size = New System.Drawing.Size(524, 20)
        Me.txtC5ConfigDBConnection.TabIndex = 16
        Me.txtC5ConfigDBConnection.Text = My.MySettings.Default.C5ConfigDB
        '
        'txtC5CalMinutesToAdd3
        '
        Me.txtC5CalMinutesToAdd3.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal3C5MinutesToAdd", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtC5CalMinutesToAdd3.Location = New System.Drawing.Point(458, 75)
        Me.txtC5CalMinutesToAdd3.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtC5CalMinutesToAdd3.Name = "txtC5CalMinutesToAdd3"
        Me.txtC5CalMinutesToAdd3.Size = New System.Drawing.Size(53, 20)
        Me.txtC5CalMinutesToAdd3.TabIndex = 56
        Me.txtC5CalMinutesToAdd3.Text = My.MySettings.Default.Cal3C5MinutesToAdd
        Me.ToolTip1.SetToolTip(Me.txtC5CalMinutesToAdd3, "Add this many minutes to the zero injection end time to get the C5 QAStartTime")
        '
        'txtC5CalMinutesToAdd2
        '
        Me.txtC5CalMinutesToAdd2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal2C5MinutesToAdd", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtC5CalMinutesToAdd2.Location = New System.Drawing.Point(458, 55)
        Me.txtC5CalMinutesToAdd2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtC5CalMinutesToAdd2.Name = "txtC5CalMinutesToAdd2"
        Me.txtC5CalMinutesToAdd2.Size = New System.Drawing.Size(53, 20)
        Me.txtC5CalMinutesToAdd2.TabIndex = 55
        Me.txtC5CalMinutesToAdd2.Text = My.MySettings.Default.Cal2C5MinutesToAdd
        Me.ToolTip1.SetToolTip(Me.txtC5CalMinutesToAdd2, "Add this many minutes to the zero injection end time to get the C5 QAStartTime")
        '
        'txtC5CalMinutesToAdd1
        '
        Me.txtC5CalMinutesToAdd1.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal1C5MinutesToAdd", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtC5CalMinutesToAdd1.Location = New System.Drawing.Point(458, 35)
        Me.txtC5CalMinutesToAdd1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtC5CalMinutesToAdd1.Name = "txtC5CalMinutesToAdd1"
        Me.txtC5CalMinutesToAdd1.Size = New System.Drawing.Size(53, 20)
        Me.txtC5CalMinutesToAdd1.TabIndex = 54
        Me.txtC5CalMinutesToAdd1.Text = My.MySettings.Default.Cal1C5MinutesToAdd
        Me.ToolTip1.SetToolTip(Me.txtC5CalMinutesToAdd1, "Add this many minutes to the zero injection end time to get the C5 QAStartTime")
        '
        'txtCalAllowableDrift3
        '
        Me.txtCalAllowableDrift3.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal3AllowableDrift", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalAllowableDrift3.Location = New System.Drawing.Point(394, 75)
        Me.txtCalAllowableDrift3.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalAllowableDrift3.Name = "txtCalAllowableDrift3"
        Me.txtCalAllowableDrift3.Size = New System.Drawing.Size(55, 20)
        Me.txtCalAllowableDrift3.TabIndex = 48
        Me.txtCalAllowableDrift3.Text = My.MySettings.Default.Cal3AllowableDrift
        '
        'txtCalAllowableDrift2
        '
        Me.txtCalAllowableDrift2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal2AllowableDrift", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalAllowableDrift2.Location = New System.Drawing.Point(394, 55)
        Me.txtCalAllowableDrift2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalAllowableDrift2.Name = "txtCalAllowableDrift2"
        Me.txtCalAllowableDrift2.Size = New System.Drawing.Size(55, 20)
        Me.txtCalAllowableDrift2.TabIndex = 47
        Me.txtCalAllowableDrift2.Text = My.MySettings.Default.Cal2AllowableDrift
        '
        'txtCalAllowableDrift1
        '
        Me.txtCalAllowableDrift1.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal1AllowableDrift", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalAllowableDrift1.Location = New System.Drawing.Point(394, 35)
        Me.txtCalAllowableDrift1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalAllowableDrift1.Name = "txtCalAllowableDrift1"
        Me.txtCalAllowableDrift1.Size = New System.Drawing.Size(55, 20)
        Me.txtCalAllowableDrift1.TabIndex = 46
        Me.txtCalAllowableDrift1.Text = My.MySettings.Default.Cal1AllowableDrift
        '
        'txtCalInstSpan3
        '
        Me.txtCalInstSpan3.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal3InstSpan", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalInstSpan3.Location = New System.Drawing.Point(332, 75)
        Me.txtCalInstSpan3.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalInstSpan3.Name = "txtCalInstSpan3"
        Me.txtCalInstSpan3.Size = New System.Drawing.Size(53, 20)
        Me.txtCalInstSpan3.TabIndex = 44
        Me.txtCalInstSpan3.Text = My.MySettings.Default.Cal3InstSpan
        '
        'txtCalInstSpan2
        '
        Me.txtCalInstSpan2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal2InstSpan", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalInstSpan2.Location = New System.Drawing.Point(332, 55)
        Me.txtCalInstSpan2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalInstSpan2.Name = "txtCalInstSpan2"
        Me.txtCalInstSpan2.Size = New System.Drawing.Size(53, 20)
        Me.txtCalInstSpan2.TabIndex = 43
        Me.txtCalInstSpan2.Text = My.MySettings.Default.Cal2InstSpan
        '
        'txtCalInstSpan1
        '
        Me.txtCalInstSpan1.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal1InstSpan", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalInstSpan1.Location = New System.Drawing.Point(332, 35)
        Me.txtCalInstSpan1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalInstSpan1.Name = "txtCalInstSpan1"
        Me.txtCalInstSpan1.Size = New System.Drawing.Size(53, 20)
        Me.txtCalInstSpan1.TabIndex = 42
        Me.txtCalInstSpan1.Text = My.MySettings.Default.Cal1InstSpan
        '
        'chkCal3
        '
        Me.chkCal3.AutoSize = True
        Me.chkCal3.Checked = My.MySettings.Default.Cal3Enabled
        Me.chkCal3.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "Cal3Enabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkCal3.Location = New System.Drawing.Point(16, 78)
        Me.chkCal3.Name = "chkCal3"
        Me.chkCal3.Size = New System.Drawing.Size(15, 14)
        Me.chkCal3.TabIndex = 40
        Me.chkCal3.UseVisualStyleBackColor = True
        '
        'txtCalPIDSpan3
        '
        Me.txtCalPIDSpan3.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal3UpscalePID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalPIDSpan3.Location = New System.Drawing.Point(231, 75)
        Me.txtCalPIDSpan3.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalPIDSpan3.Name = "txtCalPIDSpan3"
        Me.txtCalPIDSpan3.Size = New System.Drawing.Size(92, 20)
        Me.txtCalPIDSpan3.TabIndex = 39
        Me.txtCalPIDSpan3.Text = My.MySettings.Default.Cal3UpscalePID
        '
        'txtCalPIDZero3
        '
        Me.txtCalPIDZero3.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal3ZeroPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalPIDZero3.Location = New System.Drawing.Point(130, 75)
        Me.txtCalPIDZero3.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalPIDZero3.Name = "txtCalPIDZero3"
        Me.txtCalPIDZero3.Size = New System.Drawing.Size(92, 20)
        Me.txtCalPIDZero3.TabIndex = 38
        Me.txtCalPIDZero3.Text = My.MySettings.Default.Cal3ZeroPID
        '
        'txtCalSpan3
        '
        Me.txtCalSpan3.AllowDrop = True
        Me.txtCalSpan3.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal3Span", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalSpan3.Location = New System.Drawing.Point(86, 75)
        Me.txtCalSpan3.Name = "txtCalSpan3"
        Me.txtCalSpan3.Size = New System.Drawing.Size(35, 20)
        Me.txtCalSpan3.TabIndex = 37
        Me.txtCalSpan3.Text = My.MySettings.Default.Cal3Span
        '
        'txtCalCID3
        '
        Me.txtCalCID3.AllowDrop = True
        Me.txtCalCID3.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal3CID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalCID3.Location = New System.Drawing.Point(37, 75)
        Me.txtCalCID3.Name = "txtCalCID3"
        Me.txtCalCID3.Size = New System.Drawing.Size(40, 20)
        Me.txtCalCID3.TabIndex = 36
        Me.txtCalCID3.Text = My.MySettings.Default.Cal3CID
        '
        'chkCal2
        '
        Me.chkCal2.AutoSize = True
        Me.chkCal2.Checked = My.MySettings.Default.Cal2Enabled
        Me.chkCal2.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "Cal2Enabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkCal2.Location = New System.Drawing.Point(16, 58)
        Me.chkCal2.Name = "chkCal2"
        Me.chkCal2.Size = New System.Drawing.Size(15, 14)
        Me.chkCal2.TabIndex = 35
        Me.chkCal2.UseVisualStyleBackColor = True
        '
        'txtCalPIDSpan2
        '
        Me.txtCalPIDSpan2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal2UpscalePID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalPIDSpan2.Location = New System.Drawing.Point(231, 55)
        Me.txtCalPIDSpan2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalPIDSpan2.Name = "txtCalPIDSpan2"
        Me.txtCalPIDSpan2.Size = New System.Drawing.Size(92, 20)
        Me.txtCalPIDSpan2.TabIndex = 34
        Me.txtCalPIDSpan2.Text = My.MySettings.Default.Cal2UpscalePID
        '
        'txtCalPIDZero2
        '
        Me.txtCalPIDZero2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal2ZeroPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalPIDZero2.Location = New System.Drawing.Point(130, 55)
        Me.txtCalPIDZero2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalPIDZero2.Name = "txtCalPIDZero2"
        Me.txtCalPIDZero2.Size = New System.Drawing.Size(92, 20)
        Me.txtCalPIDZero2.TabIndex = 33
        Me.txtCalPIDZero2.Text = My.MySettings.Default.Cal2ZeroPID
        '
        'txtCalSpan2
        '
        Me.txtCalSpan2.AllowDrop = True
        Me.txtCalSpan2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal2Span", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalSpan2.Location = New System.Drawing.Point(86, 55)
        Me.txtCalSpan2.Name = "txtCalSpan2"
        Me.txtCalSpan2.Size = New System.Drawing.Size(35, 20)
        Me.txtCalSpan2.TabIndex = 32
        Me.txtCalSpan2.Text = My.MySettings.Default.Cal2Span
        '
        'txtCalCID2
        '
        Me.txtCalCID2.AllowDrop = True
        Me.txtCalCID2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal2CID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalCID2.Location = New System.Drawing.Point(37, 55)
        Me.txtCalCID2.Name = "txtCalCID2"
        Me.txtCalCID2.Size = New System.Drawing.Size(40, 20)
        Me.txtCalCID2.TabIndex = 31
        Me.txtCalCID2.Text = My.MySettings.Default.Cal2CID
        '
        'chkCal1
        '
        Me.chkCal1.AutoSize = True
        Me.chkCal1.Checked = My.MySettings.Default.Cal1Enabled
        Me.chkCal1.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "Cal1Enabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkCal1.Location = New System.Drawing.Point(16, 38)
        Me.chkCal1.Name = "chkCal1"
        Me.chkCal1.Size = New System.Drawing.Size(15, 14)
        Me.chkCal1.TabIndex = 30
        Me.chkCal1.UseVisualStyleBackColor = True
        '
        'txtCalPIDSpan1
        '
        Me.txtCalPIDSpan1.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal1UpscalePID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalPIDSpan1.Location = New System.Drawing.Point(231, 35)
        Me.txtCalPIDSpan1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalPIDSpan1.Name = "txtCalPIDSpan1"
        Me.txtCalPIDSpan1.Size = New System.Drawing.Size(92, 20)
        Me.txtCalPIDSpan1.TabIndex = 29
        Me.txtCalPIDSpan1.Text = My.MySettings.Default.Cal1UpscalePID
        '
        'txtCalPIDZero1
        '
        Me.txtCalPIDZero1.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal1ZeroPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalPIDZero1.Location = New System.Drawing.Point(130, 35)
        Me.txtCalPIDZero1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCalPIDZero1.Name = "txtCalPIDZero1"
        Me.txtCalPIDZero1.Size = New System.Drawing.Size(92, 20)
        Me.txtCalPIDZero1.TabIndex = 27
        Me.txtCalPIDZero1.Text = My.MySettings.Default.Cal1ZeroPID
        '
        'txtCalSpan1
        '
        Me.txtCalSpan1.AllowDrop = True
        Me.txtCalSpan1.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal1Span", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalSpan1.Location = New System.Drawing.Point(86, 35)
        Me.txtCalSpan1.Name = "txtCalSpan1"
        Me.txtCalSpan1.Size = New System.Drawing.Size(35, 20)
        Me.txtCalSpan1.TabIndex = 13
        Me.txtCalSpan1.Text = My.MySettings.Default.Cal1Span
        '
        'txtCalCID1
        '
        Me.txtCalCID1.AllowDrop = True
        Me.txtCalCID1.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Cal1CID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCalCID1.Location = New System.Drawing.Point(37, 35)
        Me.txtCalCID1.Name = "txtCalCID1"
        Me.txtCalCID1.Size = New System.Drawing.Size(40, 20)
        Me.txtCalCID1.TabIndex = 11
        Me.txtCalCID1.Text = My.MySettings.Default.Cal1CID
        '
        'txtADFuelMassFlowFactor
        '
        Me.txtADFuelMassFlowFactor.AllowDrop = True
        Me.txtADFuelMassFlowFactor.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ADFuelMassFlowMultiplier", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtADFuelMassFlowFactor.Location = New System.Drawing.Point(218, 83)
        Me.txtADFuelMassFlowFactor.Name = "txtADFuelMassFlowFactor"
        Me.txtADFuelMassFlowFactor.Size = New System.Drawing.Size(49, 20)
        Me.txtADFuelMassFlowFactor.TabIndex = 55
        Me.txtADFuelMassFlowFactor.Text = My.MySettings.Default.ADFuelMassFlowMultiplier
        Me.ToolTip1.SetToolTip(Me.txtADFuelMassFlowFactor, "Multiply fuel flow data by this factor before writing to Data DB")
        '
        'txtADFuelVolFlowFactor
        '
        Me.txtADFuelVolFlowFactor.AllowDrop = True
        Me.txtADFuelVolFlowFactor.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ADFuelVolFlowMultiplier", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtADFuelVolFlowFactor.Location = New System.Drawing.Point(218, 63)
        Me.txtADFuelVolFlowFactor.Name = "txtADFuelVolFlowFactor"
        Me.txtADFuelVolFlowFactor.Size = New System.Drawing.Size(49, 20)
        Me.txtADFuelVolFlowFactor.TabIndex = 53
        Me.txtADFuelVolFlowFactor.Text = My.MySettings.Default.ADFuelVolFlowMultiplier
        Me.ToolTip1.SetToolTip(Me.txtADFuelVolFlowFactor, "Multiply fuel flow data by this factor before writing to Data DB")
        '
        'txtADFuelDensityPID
        '
        Me.txtADFuelDensityPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ADFuelDensityPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtADFuelDensityPID.Location = New System.Drawing.Point(100, 123)
        Me.txtADFuelDensityPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtADFuelDensityPID.Name = "txtADFuelDensityPID"
        Me.txtADFuelDensityPID.Size = New System.Drawing.Size(92, 20)
        Me.txtADFuelDensityPID.TabIndex = 51
        Me.txtADFuelDensityPID.Text = My.MySettings.Default.ADFuelDensityPID
        '
        'chkADFuelDensity
        '
        Me.chkADFuelDensity.Checked = My.MySettings.Default.ADFuelDensityEnabled
        Me.chkADFuelDensity.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ADFuelDensityEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkADFuelDensity.Location = New System.Drawing.Point(13, 123)
        Me.chkADFuelDensity.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkADFuelDensity.Name = "chkADFuelDensity"
        Me.chkADFuelDensity.Size = New System.Drawing.Size(81, 20)
        Me.chkADFuelDensity.TabIndex = 50
        Me.chkADFuelDensity.Text = "Oil Density"
        '
        'txtADFuelGCVFactor
        '
        Me.txtADFuelGCVFactor.AllowDrop = True
        Me.txtADFuelGCVFactor.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ADFuelGCVMultiplier", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtADFuelGCVFactor.Location = New System.Drawing.Point(218, 103)
        Me.txtADFuelGCVFactor.Name = "txtADFuelGCVFactor"
        Me.txtADFuelGCVFactor.Size = New System.Drawing.Size(49, 20)
        Me.txtADFuelGCVFactor.TabIndex = 49
        Me.txtADFuelGCVFactor.Text = My.MySettings.Default.ADFuelGCVMultiplier
        Me.ToolTip1.SetToolTip(Me.txtADFuelGCVFactor, "Multiply GCV data by this factor before writing to Data DB")
        '
        'txtADFuelGCVPID
        '
        Me.txtADFuelGCVPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ADFuelGCVPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtADFuelGCVPID.Location = New System.Drawing.Point(100, 103)
        Me.txtADFuelGCVPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtADFuelGCVPID.Name = "txtADFuelGCVPID"
        Me.txtADFuelGCVPID.Size = New System.Drawing.Size(92, 20)
        Me.txtADFuelGCVPID.TabIndex = 47
        Me.txtADFuelGCVPID.Text = My.MySettings.Default.ADFuelGCVPID
        '
        'chkADFuelGCV
        '
        Me.chkADFuelGCV.Checked = My.MySettings.Default.ADFuelGCVEnabled
        Me.chkADFuelGCV.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ADFuelGCVEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkADFuelGCV.Location = New System.Drawing.Point(13, 103)
        Me.chkADFuelGCV.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkADFuelGCV.Name = "chkADFuelGCV"
        Me.chkADFuelGCV.Size = New System.Drawing.Size(81, 20)
        Me.chkADFuelGCV.TabIndex = 46
        Me.chkADFuelGCV.Text = "GCV"
        '
        'txtADFuelMassFlowPID
        '
        Me.txtADFuelMassFlowPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ADFuelMassFlowPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtADFuelMassFlowPID.Location = New System.Drawing.Point(100, 83)
        Me.txtADFuelMassFlowPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtADFuelMassFlowPID.Name = "txtADFuelMassFlowPID"
        Me.txtADFuelMassFlowPID.Size = New System.Drawing.Size(92, 20)
        Me.txtADFuelMassFlowPID.TabIndex = 45
        Me.txtADFuelMassFlowPID.Text = My.MySettings.Default.ADFuelMassFlowPID
        '
        'chkADFuelMassFlow
        '
        Me.chkADFuelMassFlow.Checked = My.MySettings.Default.ADFuelMassFlowEnabled
        Me.chkADFuelMassFlow.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ADFuelMassFlowEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkADFuelMassFlow.Location = New System.Drawing.Point(13, 83)
        Me.chkADFuelMassFlow.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkADFuelMassFlow.Name = "chkADFuelMassFlow"
        Me.chkADFuelMassFlow.Size = New System.Drawing.Size(81, 20)
        Me.chkADFuelMassFlow.TabIndex = 44
        Me.chkADFuelMassFlow.Text = "Mass Flow"
        '
        'txtADFuelVolFlowPID
        '
        Me.txtADFuelVolFlowPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ADFuelVolFlowPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtADFuelVolFlowPID.Location = New System.Drawing.Point(100, 63)
        Me.txtADFuelVolFlowPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtADFuelVolFlowPID.Name = "txtADFuelVolFlowPID"
        Me.txtADFuelVolFlowPID.Size = New System.Drawing.Size(92, 20)
        Me.txtADFuelVolFlowPID.TabIndex = 43
        Me.txtADFuelVolFlowPID.Text = My.MySettings.Default.ADFuelVolFlowPID
        '
        'chkADFuelVolFlow
        '
        Me.chkADFuelVolFlow.Checked = My.MySettings.Default.ADFuelVolFlowEnabled
        Me.chkADFuelVolFlow.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ADFuelVolFlowEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkADFuelVolFlow.Location = New System.Drawing.Point(13, 63)
        Me.chkADFuelVolFlow.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkADFuelVolFlow.Name = "chkADFuelVolFlow"
        Me.chkADFuelVolFlow.Size = New System.Drawing.Size(81, 20)
        Me.chkADFuelVolFlow.TabIndex = 42
        Me.chkADFuelVolFlow.Text = "Vol Flow"
        '
        'txtADFuelOpTimePID
        '
        Me.txtADFuelOpTimePID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ADFuelOpTimePID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtADFuelOpTimePID.Location = New System.Drawing.Point(100, 43)
        Me.txtADFuelOpTimePID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtADFuelOpTimePID.Name = "txtADFuelOpTimePID"
        Me.txtADFuelOpTimePID.Size = New System.Drawing.Size(92, 20)
        Me.txtADFuelOpTimePID.TabIndex = 41
        Me.txtADFuelOpTimePID.Text = My.MySettings.Default.ADFuelOpTimePID
        '
        'chkADFuelOpTime
        '
        Me.chkADFuelOpTime.Checked = My.MySettings.Default.ADFuelOpTimeEnabled
        Me.chkADFuelOpTime.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ADFuelOpTimeEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkADFuelOpTime.Location = New System.Drawing.Point(13, 43)
        Me.chkADFuelOpTime.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkADFuelOpTime.Name = "chkADFuelOpTime"
        Me.chkADFuelOpTime.Size = New System.Drawing.Size(81, 20)
        Me.chkADFuelOpTime.TabIndex = 40
        Me.chkADFuelOpTime.Text = "Op Time"
        '
        'txtADFuelCode
        '
        Me.txtADFuelCode.AllowDrop = True
        Me.txtADFuelCode.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ADFuel", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtADFuelCode.Location = New System.Drawing.Point(47, 21)
        Me.txtADFuelCode.Name = "txtADFuelCode"
        Me.txtADFuelCode.Size = New System.Drawing.Size(47, 20)
        Me.txtADFuelCode.TabIndex = 39
        Me.txtADFuelCode.Text = My.MySettings.Default.ADFuel
        '
        'txtStackFlowFactor
        '
        Me.txtStackFlowFactor.AllowDrop = True
        Me.txtStackFlowFactor.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "StackFlowMultiplier", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtStackFlowFactor.Location = New System.Drawing.Point(305, 372)
        Me.txtStackFlowFactor.Name = "txtStackFlowFactor"
        Me.txtStackFlowFactor.Size = New System.Drawing.Size(49, 20)
        Me.txtStackFlowFactor.TabIndex = 35
        Me.txtStackFlowFactor.Text = My.MySettings.Default.StackFlowMultiplier
        Me.ToolTip1.SetToolTip(Me.txtStackFlowFactor, "Multiply stack flow data by this factor before writing to Data DB")
        '
        'txtUnitID
        '
        Me.txtUnitID.AllowDrop = True
        Me.txtUnitID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "UnitID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtUnitID.Location = New System.Drawing.Point(80, 179)
        Me.txtUnitID.Name = "txtUnitID"
        Me.txtUnitID.Size = New System.Drawing.Size(61, 20)
        Me.txtUnitID.TabIndex = 10
        Me.txtUnitID.Text = My.MySettings.Default.UnitID
        '
        'txtUnitOpTimePID
        '
        Me.txtUnitOpTimePID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "UnitOpTimePID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtUnitOpTimePID.Location = New System.Drawing.Point(183, 231)
        Me.txtUnitOpTimePID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtUnitOpTimePID.Name = "txtUnitOpTimePID"
        Me.txtUnitOpTimePID.Size = New System.Drawing.Size(92, 20)
        Me.txtUnitOpTimePID.TabIndex = 32
        Me.txtUnitOpTimePID.Text = My.MySettings.Default.UnitOpTimePID
        '
        'chkUnitOpTime
        '
        Me.chkUnitOpTime.Checked = My.MySettings.Default.UnitOpTimeEnabled
        Me.chkUnitOpTime.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "UnitOpTimeEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkUnitOpTime.Location = New System.Drawing.Point(25, 231)
        Me.chkUnitOpTime.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkUnitOpTime.Name = "chkUnitOpTime"
        Me.chkUnitOpTime.Size = New System.Drawing.Size(153, 20)
        Me.chkUnitOpTime.TabIndex = 31
        Me.chkUnitOpTime.Text = "Unit Op Time"
        '
        'txtUnitLoadPID
        '
        Me.txtUnitLoadPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "UnitLoadPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtUnitLoadPID.Location = New System.Drawing.Point(183, 211)
        Me.txtUnitLoadPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtUnitLoadPID.Name = "txtUnitLoadPID"
        Me.txtUnitLoadPID.Size = New System.Drawing.Size(92, 20)
        Me.txtUnitLoadPID.TabIndex = 28
        Me.txtUnitLoadPID.Text = My.MySettings.Default.UnitLoadPID
        '
        'chkUnitLoad
        '
        Me.chkUnitLoad.Checked = My.MySettings.Default.UnitLoadEnabled
        Me.chkUnitLoad.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "UnitLoadEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkUnitLoad.Location = New System.Drawing.Point(25, 211)
        Me.chkUnitLoad.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkUnitLoad.Name = "chkUnitLoad"
        Me.chkUnitLoad.Size = New System.Drawing.Size(153, 20)
        Me.chkUnitLoad.TabIndex = 27
        Me.chkUnitLoad.Text = "Unit Load (usually MW)"
        '
        'txtStackFlowPID
        '
        Me.txtStackFlowPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "StackFlowPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtStackFlowPID.Location = New System.Drawing.Point(183, 372)
        Me.txtStackFlowPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtStackFlowPID.Name = "txtStackFlowPID"
        Me.txtStackFlowPID.Size = New System.Drawing.Size(92, 20)
        Me.txtStackFlowPID.TabIndex = 26
        Me.txtStackFlowPID.Text = My.MySettings.Default.StackFlowPID
        '
        'chkStackFlow
        '
        Me.chkStackFlow.Checked = My.MySettings.Default.StackFlowEnabled
        Me.chkStackFlow.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "StackFlowEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkStackFlow.Location = New System.Drawing.Point(25, 372)
        Me.chkStackFlow.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkStackFlow.Name = "chkStackFlow"
        Me.chkStackFlow.Size = New System.Drawing.Size(153, 19)
        Me.chkStackFlow.TabIndex = 25
        Me.chkStackFlow.Text = "Stack Flow"
        '
        'txtMoisturePID
        '
        Me.txtMoisturePID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "MoisturePID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtMoisturePID.Location = New System.Drawing.Point(183, 352)
        Me.txtMoisturePID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtMoisturePID.Name = "txtMoisturePID"
        Me.txtMoisturePID.Size = New System.Drawing.Size(92, 20)
        Me.txtMoisturePID.TabIndex = 24
        Me.txtMoisturePID.Text = My.MySettings.Default.MoisturePID
        '
        'chkMoisture
        '
        Me.chkMoisture.Checked = My.MySettings.Default.MoistureEnabled
        Me.chkMoisture.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "MoistureEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkMoisture.Location = New System.Drawing.Point(25, 352)
        Me.chkMoisture.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkMoisture.Name = "chkMoisture"
        Me.chkMoisture.Size = New System.Drawing.Size(153, 20)
        Me.chkMoisture.TabIndex = 23
        Me.chkMoisture.Text = "Moisture"
        '
        'txtO2WetPID
        '
        Me.txtO2WetPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "O2WetPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtO2WetPID.Location = New System.Drawing.Point(183, 331)
        Me.txtO2WetPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtO2WetPID.Name = "txtO2WetPID"
        Me.txtO2WetPID.Size = New System.Drawing.Size(92, 20)
        Me.txtO2WetPID.TabIndex = 22
        Me.txtO2WetPID.Text = My.MySettings.Default.O2WetPID
        '
        'chkO2Wet
        '
        Me.chkO2Wet.Checked = My.MySettings.Default.O2WetEnabled
        Me.chkO2Wet.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "O2WetEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkO2Wet.Location = New System.Drawing.Point(25, 331)
        Me.chkO2Wet.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkO2Wet.Name = "chkO2Wet"
        Me.chkO2Wet.Size = New System.Drawing.Size(153, 21)
        Me.chkO2Wet.TabIndex = 21
        Me.chkO2Wet.Text = "% O2-wet"
        '
        'txtO2DryPID
        '
        Me.txtO2DryPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "O2DryPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtO2DryPID.Location = New System.Drawing.Point(183, 311)
        Me.txtO2DryPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtO2DryPID.Name = "txtO2DryPID"
        Me.txtO2DryPID.Size = New System.Drawing.Size(92, 20)
        Me.txtO2DryPID.TabIndex = 20
        Me.txtO2DryPID.Text = My.MySettings.Default.O2DryPID
        '
        'chkO2Dry
        '
        Me.chkO2Dry.Checked = My.MySettings.Default.O2DryEnabled
        Me.chkO2Dry.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "O2DryEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkO2Dry.Location = New System.Drawing.Point(25, 311)
        Me.chkO2Dry.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkO2Dry.Name = "chkO2Dry"
        Me.chkO2Dry.Size = New System.Drawing.Size(153, 20)
        Me.chkO2Dry.TabIndex = 19
        Me.chkO2Dry.Text = "% O2-dry"
        '
        'txtCO2DiluentPID
        '
        Me.txtCO2DiluentPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "CO2PID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCO2DiluentPID.Location = New System.Drawing.Point(183, 291)
        Me.txtCO2DiluentPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtCO2DiluentPID.Name = "txtCO2DiluentPID"
        Me.txtCO2DiluentPID.Size = New System.Drawing.Size(92, 20)
        Me.txtCO2DiluentPID.TabIndex = 18
        Me.txtCO2DiluentPID.Text = My.MySettings.Default.CO2PID
        '
        'chkCO2
        '
        Me.chkCO2.Checked = My.MySettings.Default.CO2Enabled
        Me.chkCO2.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "CO2Enabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkCO2.Location = New System.Drawing.Point(25, 291)
        Me.chkCO2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkCO2.Name = "chkCO2"
        Me.chkCO2.Size = New System.Drawing.Size(153, 20)
        Me.chkCO2.TabIndex = 17
        Me.chkCO2.Text = "% CO2"
        '
        'txtSO2ppmPID
        '
        Me.txtSO2ppmPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "SO2PID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtSO2ppmPID.Location = New System.Drawing.Point(183, 251)
        Me.txtSO2ppmPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtSO2ppmPID.Name = "txtSO2ppmPID"
        Me.txtSO2ppmPID.Size = New System.Drawing.Size(92, 20)
        Me.txtSO2ppmPID.TabIndex = 12
        Me.txtSO2ppmPID.Text = My.MySettings.Default.SO2PID
        '
        'chkSO2ppm
        '
        Me.chkSO2ppm.Checked = My.MySettings.Default.SO2Enabled
        Me.chkSO2ppm.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "SO2Enabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkSO2ppm.Location = New System.Drawing.Point(25, 251)
        Me.chkSO2ppm.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkSO2ppm.Name = "chkSO2ppm"
        Me.chkSO2ppm.Size = New System.Drawing.Size(153, 20)
        Me.chkSO2ppm.TabIndex = 11
        Me.chkSO2ppm.Text = "SO2 ppm"
        '
        'txtFilename
        '
        Me.txtFilename.AllowDrop = True
        Me.txtFilename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilename.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "EmissionsXMLFile", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtFilename.Location = New System.Drawing.Point(80, 159)
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Size = New System.Drawing.Size(597, 20)
        Me.txtFilename.TabIndex = 8
        Me.txtFilename.Text = My.MySettings.Default.EmissionsXMLFile
        '
        'txtNOxppmPID
        '
        Me.txtNOxppmPID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "NOxPID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtNOxppmPID.Location = New System.Drawing.Point(183, 271)
        Me.txtNOxppmPID.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtNOxppmPID.Name = "txtNOxppmPID"
        Me.txtNOxppmPID.Size = New System.Drawing.Size(92, 20)
        Me.txtNOxppmPID.TabIndex = 14
        Me.txtNOxppmPID.Text = My.MySettings.Default.NOxPID
        '
        'chkNOxppm
        '
        Me.chkNOxppm.Checked = My.MySettings.Default.NOxEnabled
        Me.chkNOxppm.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "NOxEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkNOxppm.Location = New System.Drawing.Point(25, 271)
        Me.chkNOxppm.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkNOxppm.Name = "chkNOxppm"
        Me.chkNOxppm.Size = New System.Drawing.Size(153, 20)
        Me.chkNOxppm.TabIndex = 13
        Me.chkNOxppm.Text = "NOx ppm"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(688, 522)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Cedar4Panel)
        Me.Controls.Add(Me.Cedar5Panel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtStackFlowFactor)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtUnitID)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.buttonLoadData)
        Me.Controls.Add(Me.txtUnitOpTimePID)
        Me.Controls.Add(Me.chkUnitOpTime)
        Me.Controls.Add(Me.txtUnitLoadPID)
        Me.Controls.Add(Me.chkUnitLoad)
        Me.Controls.Add(Me.txtStackFlowPID)
        Me.Controls.Add(Me.chkStackFlow)
        Me.Controls.Add(Me.txtMoisturePID)
        Me.Controls.Add(Me.chkMoisture)
        Me.Controls.Add(Me.txtO2WetPID)
        Me.Controls.Add(Me.chkO2Wet)
        Me.Controls.Add(Me.txtO2DryPID)
        Me.Controls.Add(Me.chkO2Dry)
        Me.Controls.Add(Me.txtCO2DiluentPID)
        Me.Controls.Add(Me.chkCO2)
        Me.Controls.Add(Me.txtSO2ppmPID)
        Me.Controls.Add(Me.chkSO2ppm)
        Me.Controls.Add(Me.txtFilename)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtNOxppmPID)
        Me.Controls.Add(Me.chkNOxppm)
        Me.Controls.Add(Me.Label3)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.Text = "breez75X - ECMPS XML-to-CeDAR Data Loader Utility"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Cedar4Panel.ResumeLayout(False)
        Me.Cedar4Panel.PerformLayout()
        Me.Cedar5Panel.ResumeLayout(False)
        Me.Cedar5Panel.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
