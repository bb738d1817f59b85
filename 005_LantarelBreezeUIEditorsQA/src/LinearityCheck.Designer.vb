Namespace Lantarel.Breeze.UI.Editors.QA
Partial Class LinearityCheck
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbcLinearity = New System.Windows.Forms.TabControl()
        Me.tabSummary = New System.Windows.Forms.TabPage()
        Me.tlpSummaryPage = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlComment = New System.Windows.Forms.Panel()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.tlpSummary = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlSummaryLeft = New System.Windows.Forms.Panel()
        Me.txtBeginTime = New System.Windows.Forms.TextBox()
        Me.txtTestResult = New System.Windows.Forms.TextBox()
        Me.txtTestNumber = New System.Windows.Forms.TextBox()
        Me.txtUSP = New System.Windows.Forms.TextBox()
        Me.lblBeginTime = New System.Windows.Forms.Label()
        Me.lblTestResult = New System.Windows.Forms.Label()
        Me.lblTestNumber = New System.Windows.Forms.Label()
        Me.lblUSP = New System.Windows.Forms.Label()
        Me.pnlSummaryRight = New System.Windows.Forms.Panel()
        Me.cboTestReason = New System.Windows.Forms.ComboBox()
        Me.chkGracePeriod = New System.Windows.Forms.CheckBox()
        Me.txtEndTime = New System.Windows.Forms.TextBox()
        Me.txtSpanCode = New System.Windows.Forms.TextBox()
        Me.txtComponent = New System.Windows.Forms.TextBox()
        Me.lblEndTime = New System.Windows.Forms.Label()
        Me.lblGracePeriod = New System.Windows.Forms.Label()
        Me.lblTestReason = New System.Windows.Forms.Label()
        Me.lblSpan = New System.Windows.Forms.Label()
        Me.lblComponent = New System.Windows.Forms.Label()
        Me.tabLow = New System.Windows.Forms.TabPage()
        Me.tlpLowGasLevelPage = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpInjections = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlTimes = New System.Windows.Forms.Panel()
        Me.txtLowTime3 = New System.Windows.Forms.TextBox()
        Me.txtLowTime2 = New System.Windows.Forms.TextBox()
        Me.txtLowTime1 = New System.Windows.Forms.TextBox()
        Me.lblMean = New System.Windows.Forms.Label()
        Me.lblTimes = New System.Windows.Forms.Label()
        Me.pnlReferences = New System.Windows.Forms.Panel()
        Me.txtLowReferenceMean = New System.Windows.Forms.TextBox()
        Me.txtLowReference3 = New System.Windows.Forms.TextBox()
        Me.txtLowReference2 = New System.Windows.Forms.TextBox()
        Me.txtLowReference1 = New System.Windows.Forms.TextBox()
        Me.lblReferenceValue = New System.Windows.Forms.Label()
        Me.pnlMeasureds = New System.Windows.Forms.Panel()
        Me.txtLowMeasuredMean = New System.Windows.Forms.TextBox()
        Me.txtLowMeasured3 = New System.Windows.Forms.TextBox()
        Me.txtLowMeasured2 = New System.Windows.Forms.TextBox()
        Me.txtLowMeasured1 = New System.Windows.Forms.TextBox()
        Me.lblMeasuredValue = New System.Windows.Forms.Label()
        Me.fraErrors = New System.Windows.Forms.GroupBox()
        Me.tlpError = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlErrors = New System.Windows.Forms.Panel()
        Me.lblLE = New System.Windows.Forms.Label()
        Me.lblMeanError = New System.Windows.Forms.Label()
        Me.pnlErrorValues = New System.Windows.Forms.Panel()
        Me.txtLowLE = New System.Windows.Forms.TextBox()
        Me.txtLowMeanError = New System.Windows.Forms.TextBox()
        Me.lblErrorValue = New System.Windows.Forms.Label()
        Me.pnlErrorLimits = New System.Windows.Forms.Panel()
        Me.txtLowLELimit = New System.Windows.Forms.TextBox()
        Me.txtLowMeanLimit = New System.Windows.Forms.TextBox()
        Me.lblLELimit = New System.Windows.Forms.Label()
        Me.lblMeanLimit = New System.Windows.Forms.Label()
        Me.lblErrorLimit = New System.Windows.Forms.Label()
        Me.tlpResults = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlError = New System.Windows.Forms.Panel()
        Me.txtLowError = New System.Windows.Forms.TextBox()
        Me.lblError = New System.Windows.Forms.Label()
        Me.pnlAPS = New System.Windows.Forms.Panel()
        Me.lblAPS = New System.Windows.Forms.Label()
        Me.chkLowAPS = New System.Windows.Forms.CheckBox()
        Me.tabMid = New System.Windows.Forms.TabPage()
        Me.tlpMidGasLevelPage = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtMidTime3 = New System.Windows.Forms.TextBox()
        Me.txtMidTime2 = New System.Windows.Forms.TextBox()
        Me.txtMidTime1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtMidReferenceMean = New System.Windows.Forms.TextBox()
        Me.txtMidReference3 = New System.Windows.Forms.TextBox()
        Me.txtMidReference2 = New System.Windows.Forms.TextBox()
        Me.txtMidReference1 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.txtMidMeasuredMean = New System.Windows.Forms.TextBox()
        Me.txtMidMeasured3 = New System.Windows.Forms.TextBox()
        Me.txtMidMeasured2 = New System.Windows.Forms.TextBox()
        Me.txtMidMeasured1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.txtMidLE = New System.Windows.Forms.TextBox()
        Me.txtMidMeanError = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.txtMidLELimit = New System.Windows.Forms.TextBox()
        Me.txtMidMeanLimit = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.txtMidError = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.chkMidAPS = New System.Windows.Forms.CheckBox()
        Me.tabHigh = New System.Windows.Forms.TabPage()
        Me.tlpHighGasLevelPage = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.txtHighTime3 = New System.Windows.Forms.TextBox()
        Me.txtHighTime2 = New System.Windows.Forms.TextBox()
        Me.txtHighTime1 = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.txtHighReferenceMean = New System.Windows.Forms.TextBox()
        Me.txtHighReference3 = New System.Windows.Forms.TextBox()
        Me.txtHighReference2 = New System.Windows.Forms.TextBox()
        Me.txtHighReference1 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.txtHighMeasuredMean = New System.Windows.Forms.TextBox()
        Me.txtHighMeasured3 = New System.Windows.Forms.TextBox()
        Me.txtHighMeasured2 = New System.Windows.Forms.TextBox()
        Me.txtHighMeasured1 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.txtHighLE = New System.Windows.Forms.TextBox()
        Me.txtHighMeanError = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.txtHighLELimit = New System.Windows.Forms.TextBox()
        Me.txtHighMeanLimit = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.txtHighError = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.chkHighAPS = New System.Windows.Forms.CheckBox()
        Me.tabCylinders = New System.Windows.Forms.TabPage()
        Me.xgcCylinders = New Xceed.Grid.GridControl()
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow()
        Me.tbcLinearity.SuspendLayout()
        Me.tabSummary.SuspendLayout()
        Me.tlpSummaryPage.SuspendLayout()
        Me.pnlComment.SuspendLayout()
        Me.tlpSummary.SuspendLayout()
        Me.pnlSummaryLeft.SuspendLayout()
        Me.pnlSummaryRight.SuspendLayout()
        Me.tabLow.SuspendLayout()
        Me.tlpLowGasLevelPage.SuspendLayout()
        Me.tlpInjections.SuspendLayout()
        Me.pnlTimes.SuspendLayout()
        Me.pnlReferences.SuspendLayout()
        Me.pnlMeasureds.SuspendLayout()
        Me.fraErrors.SuspendLayout()
        Me.tlpError.SuspendLayout()
        Me.pnlErrors.SuspendLayout()
        Me.pnlErrorValues.SuspendLayout()
        Me.pnlErrorLimits.SuspendLayout()
        Me.tlpResults.SuspendLayout()
        Me.pnlError.SuspendLayout()
        Me.pnlAPS.SuspendLayout()
        Me.tabMid.SuspendLayout()
        Me.tlpMidGasLevelPage.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.tabHigh.SuspendLayout()
        Me.tlpHighGasLevelPage.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.Panel16.SuspendLayout()
        Me.tabCylinders.SuspendLayout()
        CType(Me.xgcCylinders, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbcLinearity
        '
        Me.tbcLinearity.Controls.Add(Me.tabSummary)
        Me.tbcLinearity.Controls.Add(Me.tabLow)
        Me.tbcLinearity.Controls.Add(Me.tabMid)
        Me.tbcLinearity.Controls.Add(Me.tabHigh)
        Me.tbcLinearity.Controls.Add(Me.tabCylinders)
        Me.tbcLinearity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbcLinearity.Location = New System.Drawing.Point(0, 0)
        Me.tbcLinearity.Name = "tbcLinearity"
        Me.tbcLinearity.SelectedIndex = 0
        Me.tbcLinearity.Size = New System.Drawing.Size(423, 276)
        Me.tbcLinearity.TabIndex = 1
        '
        'tabSummary
        '
        Me.tabSummary.Controls.Add(Me.tlpSummaryPage)
        Me.tabSummary.Location = New System.Drawing.Point(4, 22)
        Me.tabSummary.Name = "tabSummary"
        Me.tabSummary.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSummary.Size = New System.Drawing.Size(415, 250)
        Me.tabSummary.TabIndex = 3
        Me.tabSummary.Text = "Summary"
        Me.tabSummary.UseVisualStyleBackColor = True
        '
        'tlpSummaryPage
        '
        Me.tlpSummaryPage.ColumnCount = 1
        Me.tlpSummaryPage.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSummaryPage.Controls.Add(Me.pnlComment, 0, 1)
        Me.tlpSummaryPage.Controls.Add(Me.tlpSummary, 0, 0)
        Me.tlpSummaryPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSummaryPage.Location = New System.Drawing.Point(3, 3)
        Me.tlpSummaryPage.Name = "tlpSummaryPage"
        Me.tlpSummaryPage.RowCount = 2
        Me.tlpSummaryPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 175.0!))
        Me.tlpSummaryPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSummaryPage.Size = New System.Drawing.Size(409, 244)
        Me.tlpSummaryPage.TabIndex = 1
        '
        'pnlComment
        '
        Me.pnlComment.Controls.Add(Me.txtComment)
        Me.pnlComment.Controls.Add(Me.lblComment)
        Me.pnlComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlComment.Location = New System.Drawing.Point(0, 175)
        Me.pnlComment.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlComment.Name = "pnlComment"
        Me.pnlComment.Size = New System.Drawing.Size(409, 69)
        Me.pnlComment.TabIndex = 5
        '
        'txtComment
        '
        Me.txtComment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComment.Location = New System.Drawing.Point(60, 3)
        Me.txtComment.MaxLength = 1000
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(346, 63)
        Me.txtComment.TabIndex = 4
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Location = New System.Drawing.Point(0, 6)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(54, 13)
        Me.lblComment.TabIndex = 0
        Me.lblComment.Text = "Comment:"
        '
        'tlpSummary
        '
        Me.tlpSummary.ColumnCount = 2
        Me.tlpSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSummary.Controls.Add(Me.pnlSummaryLeft, 0, 0)
        Me.tlpSummary.Controls.Add(Me.pnlSummaryRight, 1, 0)
        Me.tlpSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSummary.Location = New System.Drawing.Point(0, 0)
        Me.tlpSummary.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpSummary.Name = "tlpSummary"
        Me.tlpSummary.RowCount = 1
        Me.tlpSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSummary.Size = New System.Drawing.Size(409, 175)
        Me.tlpSummary.TabIndex = 4
        '
        'pnlSummaryLeft
        '
        Me.pnlSummaryLeft.Controls.Add(Me.txtBeginTime)
        Me.pnlSummaryLeft.Controls.Add(Me.txtTestResult)
        Me.pnlSummaryLeft.Controls.Add(Me.txtTestNumber)
        Me.pnlSummaryLeft.Controls.Add(Me.txtUSP)
        Me.pnlSummaryLeft.Controls.Add(Me.lblBeginTime)
        Me.pnlSummaryLeft.Controls.Add(Me.lblTestResult)
        Me.pnlSummaryLeft.Controls.Add(Me.lblTestNumber)
        Me.pnlSummaryLeft.Controls.Add(Me.lblUSP)
        Me.pnlSummaryLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummaryLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlSummaryLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummaryLeft.Name = "pnlSummaryLeft"
        Me.pnlSummaryLeft.Size = New System.Drawing.Size(204, 175)
        Me.pnlSummaryLeft.TabIndex = 0
        '
        'txtBeginTime
        '
        Me.txtBeginTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBeginTime.Location = New System.Drawing.Point(79, 101)
        Me.txtBeginTime.Name = "txtBeginTime"
        Me.txtBeginTime.ReadOnly = True
        Me.txtBeginTime.Size = New System.Drawing.Size(121, 20)
        Me.txtBeginTime.TabIndex = 7
        Me.txtBeginTime.TabStop = False
        '
        'txtTestResult
        '
        Me.txtTestResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestResult.Location = New System.Drawing.Point(79, 79)
        Me.txtTestResult.Name = "txtTestResult"
        Me.txtTestResult.ReadOnly = True
        Me.txtTestResult.Size = New System.Drawing.Size(121, 20)
        Me.txtTestResult.TabIndex = 6
        Me.txtTestResult.TabStop = False
        '
        'txtTestNumber
        '
        Me.txtTestNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestNumber.Location = New System.Drawing.Point(79, 56)
        Me.txtTestNumber.MaxLength = 18
        Me.txtTestNumber.Name = "txtTestNumber"
        Me.txtTestNumber.Size = New System.Drawing.Size(121, 20)
        Me.txtTestNumber.TabIndex = 1
        '
        'txtUSP
        '
        Me.txtUSP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUSP.Location = New System.Drawing.Point(79, 8)
        Me.txtUSP.Name = "txtUSP"
        Me.txtUSP.ReadOnly = True
        Me.txtUSP.Size = New System.Drawing.Size(121, 20)
        Me.txtUSP.TabIndex = 4
        Me.txtUSP.TabStop = False
        '
        'lblBeginTime
        '
        Me.lblBeginTime.AutoSize = True
        Me.lblBeginTime.Location = New System.Drawing.Point(5, 104)
        Me.lblBeginTime.Name = "lblBeginTime"
        Me.lblBeginTime.Size = New System.Drawing.Size(63, 13)
        Me.lblBeginTime.TabIndex = 3
        Me.lblBeginTime.Text = "Begin Time:"
        '
        'lblTestResult
        '
        Me.lblTestResult.AutoSize = True
        Me.lblTestResult.Location = New System.Drawing.Point(4, 82)
        Me.lblTestResult.Name = "lblTestResult"
        Me.lblTestResult.Size = New System.Drawing.Size(64, 13)
        Me.lblTestResult.TabIndex = 2
        Me.lblTestResult.Text = "Test Result:"
        '
        'lblTestNumber
        '
        Me.lblTestNumber.AutoSize = True
        Me.lblTestNumber.Location = New System.Drawing.Point(4, 59)
        Me.lblTestNumber.Name = "lblTestNumber"
        Me.lblTestNumber.Size = New System.Drawing.Size(71, 13)
        Me.lblTestNumber.TabIndex = 1
        Me.lblTestNumber.Text = "Test Number:"
        '
        'lblUSP
        '
        Me.lblUSP.AutoSize = True
        Me.lblUSP.Location = New System.Drawing.Point(4, 11)
        Me.lblUSP.Name = "lblUSP"
        Me.lblUSP.Size = New System.Drawing.Size(76, 13)
        Me.lblUSP.TabIndex = 0
        Me.lblUSP.Text = "Unit/Stack ID:"
        '
        'pnlSummaryRight
        '
        Me.pnlSummaryRight.Controls.Add(Me.cboTestReason)
        Me.pnlSummaryRight.Controls.Add(Me.chkGracePeriod)
        Me.pnlSummaryRight.Controls.Add(Me.txtEndTime)
        Me.pnlSummaryRight.Controls.Add(Me.txtSpanCode)
        Me.pnlSummaryRight.Controls.Add(Me.txtComponent)
        Me.pnlSummaryRight.Controls.Add(Me.lblEndTime)
        Me.pnlSummaryRight.Controls.Add(Me.lblGracePeriod)
        Me.pnlSummaryRight.Controls.Add(Me.lblTestReason)
        Me.pnlSummaryRight.Controls.Add(Me.lblSpan)
        Me.pnlSummaryRight.Controls.Add(Me.lblComponent)
        Me.pnlSummaryRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummaryRight.Location = New System.Drawing.Point(204, 0)
        Me.pnlSummaryRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummaryRight.Name = "pnlSummaryRight"
        Me.pnlSummaryRight.Size = New System.Drawing.Size(205, 175)
        Me.pnlSummaryRight.TabIndex = 1
        '
        'cboTestReason
        '
        Me.cboTestReason.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTestReason.FormattingEnabled = True
        Me.cboTestReason.Location = New System.Drawing.Point(79, 55)
        Me.cboTestReason.Name = "cboTestReason"
        Me.cboTestReason.Size = New System.Drawing.Size(122, 21)
        Me.cboTestReason.TabIndex = 2
        '
        'chkGracePeriod
        '
        Me.chkGracePeriod.AutoSize = True
        Me.chkGracePeriod.Location = New System.Drawing.Point(79, 82)
        Me.chkGracePeriod.Name = "chkGracePeriod"
        Me.chkGracePeriod.Size = New System.Drawing.Size(15, 14)
        Me.chkGracePeriod.TabIndex = 3
        Me.chkGracePeriod.UseVisualStyleBackColor = True
        '
        'txtEndTime
        '
        Me.txtEndTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEndTime.Location = New System.Drawing.Point(80, 101)
        Me.txtEndTime.Name = "txtEndTime"
        Me.txtEndTime.ReadOnly = True
        Me.txtEndTime.Size = New System.Drawing.Size(122, 20)
        Me.txtEndTime.TabIndex = 7
        Me.txtEndTime.TabStop = False
        '
        'txtSpanCode
        '
        Me.txtSpanCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSpanCode.Location = New System.Drawing.Point(78, 29)
        Me.txtSpanCode.Name = "txtSpanCode"
        Me.txtSpanCode.ReadOnly = True
        Me.txtSpanCode.Size = New System.Drawing.Size(123, 20)
        Me.txtSpanCode.TabIndex = 6
        Me.txtSpanCode.TabStop = False
        '
        'txtComponent
        '
        Me.txtComponent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComponent.Location = New System.Drawing.Point(78, 8)
        Me.txtComponent.Name = "txtComponent"
        Me.txtComponent.ReadOnly = True
        Me.txtComponent.Size = New System.Drawing.Size(123, 20)
        Me.txtComponent.TabIndex = 5
        Me.txtComponent.TabStop = False
        '
        'lblEndTime
        '
        Me.lblEndTime.AutoSize = True
        Me.lblEndTime.Location = New System.Drawing.Point(3, 104)
        Me.lblEndTime.Name = "lblEndTime"
        Me.lblEndTime.Size = New System.Drawing.Size(55, 13)
        Me.lblEndTime.TabIndex = 4
        Me.lblEndTime.Text = "End Time:"
        '
        'lblGracePeriod
        '
        Me.lblGracePeriod.AutoSize = True
        Me.lblGracePeriod.Location = New System.Drawing.Point(3, 82)
        Me.lblGracePeriod.Name = "lblGracePeriod"
        Me.lblGracePeriod.Size = New System.Drawing.Size(72, 13)
        Me.lblGracePeriod.TabIndex = 3
        Me.lblGracePeriod.Text = "Grace Period:"
        '
        'lblTestReason
        '
        Me.lblTestReason.AutoSize = True
        Me.lblTestReason.Location = New System.Drawing.Point(2, 58)
        Me.lblTestReason.Name = "lblTestReason"
        Me.lblTestReason.Size = New System.Drawing.Size(71, 13)
        Me.lblTestReason.TabIndex = 2
        Me.lblTestReason.Text = "Test Reason:"
        '
        'lblSpan
        '
        Me.lblSpan.AutoSize = True
        Me.lblSpan.Location = New System.Drawing.Point(3, 34)
        Me.lblSpan.Name = "lblSpan"
        Me.lblSpan.Size = New System.Drawing.Size(63, 13)
        Me.lblSpan.TabIndex = 1
        Me.lblSpan.Text = "Span Code:"
        '
        'lblComponent
        '
        Me.lblComponent.AutoSize = True
        Me.lblComponent.Location = New System.Drawing.Point(2, 13)
        Me.lblComponent.Name = "lblComponent"
        Me.lblComponent.Size = New System.Drawing.Size(78, 13)
        Me.lblComponent.TabIndex = 0
        Me.lblComponent.Text = "Component ID:"
        '
        'tabLow
        '
        Me.tabLow.Controls.Add(Me.tlpLowGasLevelPage)
        Me.tabLow.Location = New System.Drawing.Point(4, 22)
        Me.tabLow.Name = "tabLow"
        Me.tabLow.Size = New System.Drawing.Size(415, 250)
        Me.tabLow.TabIndex = 0
        Me.tabLow.Text = "Low"
        Me.tabLow.UseVisualStyleBackColor = True
        '
        'tlpLowGasLevelPage
        '
        Me.tlpLowGasLevelPage.ColumnCount = 1
        Me.tlpLowGasLevelPage.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpLowGasLevelPage.Controls.Add(Me.tlpInjections, 0, 0)
        Me.tlpLowGasLevelPage.Controls.Add(Me.fraErrors, 0, 1)
        Me.tlpLowGasLevelPage.Controls.Add(Me.tlpResults, 0, 2)
        Me.tlpLowGasLevelPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpLowGasLevelPage.Location = New System.Drawing.Point(0, 0)
        Me.tlpLowGasLevelPage.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpLowGasLevelPage.Name = "tlpLowGasLevelPage"
        Me.tlpLowGasLevelPage.RowCount = 3
        Me.tlpLowGasLevelPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 127.0!))
        Me.tlpLowGasLevelPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 89.0!))
        Me.tlpLowGasLevelPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.tlpLowGasLevelPage.Size = New System.Drawing.Size(415, 250)
        Me.tlpLowGasLevelPage.TabIndex = 0
        '
        'tlpInjections
        '
        Me.tlpInjections.ColumnCount = 3
        Me.tlpInjections.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpInjections.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpInjections.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpInjections.Controls.Add(Me.pnlTimes, 0, 0)
        Me.tlpInjections.Controls.Add(Me.pnlReferences, 1, 0)
        Me.tlpInjections.Controls.Add(Me.pnlMeasureds, 2, 0)
        Me.tlpInjections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpInjections.Location = New System.Drawing.Point(0, 0)
        Me.tlpInjections.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpInjections.Name = "tlpInjections"
        Me.tlpInjections.RowCount = 1
        Me.tlpInjections.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 127.0!))
        Me.tlpInjections.Size = New System.Drawing.Size(415, 127)
        Me.tlpInjections.TabIndex = 0
        '
        'pnlTimes
        '
        Me.pnlTimes.Controls.Add(Me.txtLowTime3)
        Me.pnlTimes.Controls.Add(Me.txtLowTime2)
        Me.pnlTimes.Controls.Add(Me.txtLowTime1)
        Me.pnlTimes.Controls.Add(Me.lblMean)
        Me.pnlTimes.Controls.Add(Me.lblTimes)
        Me.pnlTimes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTimes.Location = New System.Drawing.Point(0, 0)
        Me.pnlTimes.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTimes.Name = "pnlTimes"
        Me.pnlTimes.Size = New System.Drawing.Size(138, 127)
        Me.pnlTimes.TabIndex = 0
        '
        'txtLowTime3
        '
        Me.txtLowTime3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowTime3.Location = New System.Drawing.Point(3, 77)
        Me.txtLowTime3.Name = "txtLowTime3"
        Me.txtLowTime3.Size = New System.Drawing.Size(132, 20)
        Me.txtLowTime3.TabIndex = 3
        '
        'txtLowTime2
        '
        Me.txtLowTime2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowTime2.Location = New System.Drawing.Point(3, 51)
        Me.txtLowTime2.Name = "txtLowTime2"
        Me.txtLowTime2.Size = New System.Drawing.Size(132, 20)
        Me.txtLowTime2.TabIndex = 2
        '
        'txtLowTime1
        '
        Me.txtLowTime1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowTime1.Location = New System.Drawing.Point(3, 25)
        Me.txtLowTime1.Name = "txtLowTime1"
        Me.txtLowTime1.Size = New System.Drawing.Size(132, 20)
        Me.txtLowTime1.TabIndex = 1
        '
        'lblMean
        '
        Me.lblMean.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMean.AutoSize = True
        Me.lblMean.Location = New System.Drawing.Point(98, 105)
        Me.lblMean.Name = "lblMean"
        Me.lblMean.Size = New System.Drawing.Size(37, 13)
        Me.lblMean.TabIndex = 1
        Me.lblMean.Text = "Mean:"
        '
        'lblTimes
        '
        Me.lblTimes.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblTimes.AutoSize = True
        Me.lblTimes.Location = New System.Drawing.Point(26, 9)
        Me.lblTimes.Name = "lblTimes"
        Me.lblTimes.Size = New System.Drawing.Size(73, 13)
        Me.lblTimes.TabIndex = 0
        Me.lblTimes.Text = "Injection Time"
        '
        'pnlReferences
        '
        Me.pnlReferences.Controls.Add(Me.txtLowReferenceMean)
        Me.pnlReferences.Controls.Add(Me.txtLowReference3)
        Me.pnlReferences.Controls.Add(Me.txtLowReference2)
        Me.pnlReferences.Controls.Add(Me.txtLowReference1)
        Me.pnlReferences.Controls.Add(Me.lblReferenceValue)
        Me.pnlReferences.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlReferences.Location = New System.Drawing.Point(138, 0)
        Me.pnlReferences.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlReferences.Name = "pnlReferences"
        Me.pnlReferences.Size = New System.Drawing.Size(138, 127)
        Me.pnlReferences.TabIndex = 1
        '
        'txtLowReferenceMean
        '
        Me.txtLowReferenceMean.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowReferenceMean.Location = New System.Drawing.Point(3, 102)
        Me.txtLowReferenceMean.Name = "txtLowReferenceMean"
        Me.txtLowReferenceMean.ReadOnly = True
        Me.txtLowReferenceMean.Size = New System.Drawing.Size(132, 20)
        Me.txtLowReferenceMean.TabIndex = 4
        Me.txtLowReferenceMean.TabStop = False
        '
        'txtLowReference3
        '
        Me.txtLowReference3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowReference3.Location = New System.Drawing.Point(3, 77)
        Me.txtLowReference3.Name = "txtLowReference3"
        Me.txtLowReference3.Size = New System.Drawing.Size(132, 20)
        Me.txtLowReference3.TabIndex = 6
        '
        'txtLowReference2
        '
        Me.txtLowReference2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowReference2.Location = New System.Drawing.Point(3, 51)
        Me.txtLowReference2.Name = "txtLowReference2"
        Me.txtLowReference2.Size = New System.Drawing.Size(132, 20)
        Me.txtLowReference2.TabIndex = 5
        '
        'txtLowReference1
        '
        Me.txtLowReference1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowReference1.Location = New System.Drawing.Point(3, 25)
        Me.txtLowReference1.Name = "txtLowReference1"
        Me.txtLowReference1.Size = New System.Drawing.Size(132, 20)
        Me.txtLowReference1.TabIndex = 4
        '
        'lblReferenceValue
        '
        Me.lblReferenceValue.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblReferenceValue.AutoSize = True
        Me.lblReferenceValue.Location = New System.Drawing.Point(25, 9)
        Me.lblReferenceValue.Name = "lblReferenceValue"
        Me.lblReferenceValue.Size = New System.Drawing.Size(87, 13)
        Me.lblReferenceValue.TabIndex = 0
        Me.lblReferenceValue.Text = "Reference Value"
        '
        'pnlMeasureds
        '
        Me.pnlMeasureds.Controls.Add(Me.txtLowMeasuredMean)
        Me.pnlMeasureds.Controls.Add(Me.txtLowMeasured3)
        Me.pnlMeasureds.Controls.Add(Me.txtLowMeasured2)
        Me.pnlMeasureds.Controls.Add(Me.txtLowMeasured1)
        Me.pnlMeasureds.Controls.Add(Me.lblMeasuredValue)
        Me.pnlMeasureds.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMeasureds.Location = New System.Drawing.Point(276, 0)
        Me.pnlMeasureds.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlMeasureds.Name = "pnlMeasureds"
        Me.pnlMeasureds.Size = New System.Drawing.Size(139, 127)
        Me.pnlMeasureds.TabIndex = 2
        '
        'txtLowMeasuredMean
        '
        Me.txtLowMeasuredMean.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowMeasuredMean.Location = New System.Drawing.Point(3, 102)
        Me.txtLowMeasuredMean.Name = "txtLowMeasuredMean"
        Me.txtLowMeasuredMean.ReadOnly = True
        Me.txtLowMeasuredMean.Size = New System.Drawing.Size(133, 20)
        Me.txtLowMeasuredMean.TabIndex = 4
        Me.txtLowMeasuredMean.TabStop = False
        '
        'txtLowMeasured3
        '
        Me.txtLowMeasured3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowMeasured3.Location = New System.Drawing.Point(3, 77)
        Me.txtLowMeasured3.Name = "txtLowMeasured3"
        Me.txtLowMeasured3.Size = New System.Drawing.Size(133, 20)
        Me.txtLowMeasured3.TabIndex = 9
        '
        'txtLowMeasured2
        '
        Me.txtLowMeasured2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowMeasured2.Location = New System.Drawing.Point(3, 51)
        Me.txtLowMeasured2.Name = "txtLowMeasured2"
        Me.txtLowMeasured2.Size = New System.Drawing.Size(133, 20)
        Me.txtLowMeasured2.TabIndex = 8
        '
        'txtLowMeasured1
        '
        Me.txtLowMeasured1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowMeasured1.Location = New System.Drawing.Point(3, 25)
        Me.txtLowMeasured1.Name = "txtLowMeasured1"
        Me.txtLowMeasured1.Size = New System.Drawing.Size(133, 20)
        Me.txtLowMeasured1.TabIndex = 7
        '
        'lblMeasuredValue
        '
        Me.lblMeasuredValue.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblMeasuredValue.AutoSize = True
        Me.lblMeasuredValue.Location = New System.Drawing.Point(28, 9)
        Me.lblMeasuredValue.Name = "lblMeasuredValue"
        Me.lblMeasuredValue.Size = New System.Drawing.Size(84, 13)
        Me.lblMeasuredValue.TabIndex = 0
        Me.lblMeasuredValue.Text = "Measured Value"
        '
        'fraErrors
        '
        Me.fraErrors.Controls.Add(Me.tlpError)
        Me.fraErrors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraErrors.Location = New System.Drawing.Point(3, 130)
        Me.fraErrors.Name = "fraErrors"
        Me.fraErrors.Padding = New System.Windows.Forms.Padding(0)
        Me.fraErrors.Size = New System.Drawing.Size(409, 83)
        Me.fraErrors.TabIndex = 1
        Me.fraErrors.TabStop = False
        '
        'tlpError
        '
        Me.tlpError.ColumnCount = 3
        Me.tlpError.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 133.0!))
        Me.tlpError.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpError.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpError.Controls.Add(Me.pnlErrors, 0, 0)
        Me.tlpError.Controls.Add(Me.pnlErrorValues, 1, 0)
        Me.tlpError.Controls.Add(Me.pnlErrorLimits, 2, 0)
        Me.tlpError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpError.Location = New System.Drawing.Point(0, 13)
        Me.tlpError.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpError.Name = "tlpError"
        Me.tlpError.RowCount = 1
        Me.tlpError.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.tlpError.Size = New System.Drawing.Size(409, 70)
        Me.tlpError.TabIndex = 0
        '
        'pnlErrors
        '
        Me.pnlErrors.Controls.Add(Me.lblLE)
        Me.pnlErrors.Controls.Add(Me.lblMeanError)
        Me.pnlErrors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlErrors.Location = New System.Drawing.Point(0, 0)
        Me.pnlErrors.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlErrors.Name = "pnlErrors"
        Me.pnlErrors.Size = New System.Drawing.Size(133, 70)
        Me.pnlErrors.TabIndex = 0
        '
        'lblLE
        '
        Me.lblLE.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLE.AutoSize = True
        Me.lblLE.Location = New System.Drawing.Point(36, 45)
        Me.lblLE.Name = "lblLE"
        Me.lblLE.Size = New System.Drawing.Size(97, 13)
        Me.lblLE.TabIndex = 1
        Me.lblLE.Text = "Linearity Error ( % ):"
        '
        'lblMeanError
        '
        Me.lblMeanError.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMeanError.AutoSize = True
        Me.lblMeanError.Location = New System.Drawing.Point(10, 19)
        Me.lblMeanError.Name = "lblMeanError"
        Me.lblMeanError.Size = New System.Drawing.Size(123, 13)
        Me.lblMeanError.TabIndex = 0
        Me.lblMeanError.Text = "Mean Difference ( |R-A|):"
        '
        'pnlErrorValues
        '
        Me.pnlErrorValues.Controls.Add(Me.txtLowLE)
        Me.pnlErrorValues.Controls.Add(Me.txtLowMeanError)
        Me.pnlErrorValues.Controls.Add(Me.lblErrorValue)
        Me.pnlErrorValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlErrorValues.Location = New System.Drawing.Point(133, 0)
        Me.pnlErrorValues.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlErrorValues.Name = "pnlErrorValues"
        Me.pnlErrorValues.Size = New System.Drawing.Size(138, 70)
        Me.pnlErrorValues.TabIndex = 1
        '
        'txtLowLE
        '
        Me.txtLowLE.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowLE.Location = New System.Drawing.Point(3, 42)
        Me.txtLowLE.Name = "txtLowLE"
        Me.txtLowLE.ReadOnly = True
        Me.txtLowLE.Size = New System.Drawing.Size(132, 20)
        Me.txtLowLE.TabIndex = 2
        Me.txtLowLE.TabStop = False
        '
        'txtLowMeanError
        '
        Me.txtLowMeanError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowMeanError.Location = New System.Drawing.Point(3, 16)
        Me.txtLowMeanError.Name = "txtLowMeanError"
        Me.txtLowMeanError.ReadOnly = True
        Me.txtLowMeanError.Size = New System.Drawing.Size(132, 20)
        Me.txtLowMeanError.TabIndex = 1
        Me.txtLowMeanError.TabStop = False
        '
        'lblErrorValue
        '
        Me.lblErrorValue.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblErrorValue.AutoSize = True
        Me.lblErrorValue.Location = New System.Drawing.Point(40, 0)
        Me.lblErrorValue.Name = "lblErrorValue"
        Me.lblErrorValue.Size = New System.Drawing.Size(59, 13)
        Me.lblErrorValue.TabIndex = 0
        Me.lblErrorValue.Text = "Error Value"
        '
        'pnlErrorLimits
        '
        Me.pnlErrorLimits.Controls.Add(Me.txtLowLELimit)
        Me.pnlErrorLimits.Controls.Add(Me.txtLowMeanLimit)
        Me.pnlErrorLimits.Controls.Add(Me.lblLELimit)
        Me.pnlErrorLimits.Controls.Add(Me.lblMeanLimit)
        Me.pnlErrorLimits.Controls.Add(Me.lblErrorLimit)
        Me.pnlErrorLimits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlErrorLimits.Location = New System.Drawing.Point(271, 0)
        Me.pnlErrorLimits.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlErrorLimits.Name = "pnlErrorLimits"
        Me.pnlErrorLimits.Size = New System.Drawing.Size(138, 70)
        Me.pnlErrorLimits.TabIndex = 2
        '
        'txtLowLELimit
        '
        Me.txtLowLELimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowLELimit.Location = New System.Drawing.Point(33, 42)
        Me.txtLowLELimit.Name = "txtLowLELimit"
        Me.txtLowLELimit.ReadOnly = True
        Me.txtLowLELimit.Size = New System.Drawing.Size(102, 20)
        Me.txtLowLELimit.TabIndex = 4
        Me.txtLowLELimit.TabStop = False
        '
        'txtLowMeanLimit
        '
        Me.txtLowMeanLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowMeanLimit.Location = New System.Drawing.Point(33, 16)
        Me.txtLowMeanLimit.Name = "txtLowMeanLimit"
        Me.txtLowMeanLimit.ReadOnly = True
        Me.txtLowMeanLimit.Size = New System.Drawing.Size(102, 20)
        Me.txtLowMeanLimit.TabIndex = 3
        Me.txtLowMeanLimit.TabStop = False
        '
        'lblLELimit
        '
        Me.lblLELimit.AutoSize = True
        Me.lblLELimit.Location = New System.Drawing.Point(2, 45)
        Me.lblLELimit.Name = "lblLELimit"
        Me.lblLELimit.Size = New System.Drawing.Size(31, 13)
        Me.lblLELimit.TabIndex = 2
        Me.lblLELimit.Text = "Limit:"
        '
        'lblMeanLimit
        '
        Me.lblMeanLimit.AutoSize = True
        Me.lblMeanLimit.Location = New System.Drawing.Point(3, 19)
        Me.lblMeanLimit.Name = "lblMeanLimit"
        Me.lblMeanLimit.Size = New System.Drawing.Size(31, 13)
        Me.lblMeanLimit.TabIndex = 1
        Me.lblMeanLimit.Text = "Limit:"
        '
        'lblErrorLimit
        '
        Me.lblErrorLimit.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblErrorLimit.AutoSize = True
        Me.lblErrorLimit.Location = New System.Drawing.Point(52, 0)
        Me.lblErrorLimit.Name = "lblErrorLimit"
        Me.lblErrorLimit.Size = New System.Drawing.Size(53, 13)
        Me.lblErrorLimit.TabIndex = 0
        Me.lblErrorLimit.Text = "Error Limit"
        '
        'tlpResults
        '
        Me.tlpResults.ColumnCount = 3
        Me.tlpResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.80323!))
        Me.tlpResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 71.0!))
        Me.tlpResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.19677!))
        Me.tlpResults.Controls.Add(Me.pnlError, 0, 0)
        Me.tlpResults.Controls.Add(Me.pnlAPS, 1, 0)
        Me.tlpResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpResults.Location = New System.Drawing.Point(0, 216)
        Me.tlpResults.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpResults.Name = "tlpResults"
        Me.tlpResults.RowCount = 1
        Me.tlpResults.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpResults.Size = New System.Drawing.Size(415, 34)
        Me.tlpResults.TabIndex = 2
        '
        'pnlError
        '
        Me.pnlError.Controls.Add(Me.txtLowError)
        Me.pnlError.Controls.Add(Me.lblError)
        Me.pnlError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlError.Location = New System.Drawing.Point(0, 0)
        Me.pnlError.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlError.Name = "pnlError"
        Me.pnlError.Size = New System.Drawing.Size(167, 34)
        Me.pnlError.TabIndex = 0
        '
        'txtLowError
        '
        Me.txtLowError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowError.Location = New System.Drawing.Point(34, 1)
        Me.txtLowError.Name = "txtLowError"
        Me.txtLowError.ReadOnly = True
        Me.txtLowError.Size = New System.Drawing.Size(130, 20)
        Me.txtLowError.TabIndex = 1
        Me.txtLowError.TabStop = False
        '
        'lblError
        '
        Me.lblError.AutoSize = True
        Me.lblError.Location = New System.Drawing.Point(3, 4)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(32, 13)
        Me.lblError.TabIndex = 0
        Me.lblError.Text = "Error:"
        '
        'pnlAPS
        '
        Me.pnlAPS.Controls.Add(Me.lblAPS)
        Me.pnlAPS.Controls.Add(Me.chkLowAPS)
        Me.pnlAPS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAPS.Location = New System.Drawing.Point(167, 0)
        Me.pnlAPS.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlAPS.Name = "pnlAPS"
        Me.pnlAPS.Size = New System.Drawing.Size(71, 34)
        Me.pnlAPS.TabIndex = 1
        '
        'lblAPS
        '
        Me.lblAPS.AutoSize = True
        Me.lblAPS.Location = New System.Drawing.Point(3, 4)
        Me.lblAPS.Name = "lblAPS"
        Me.lblAPS.Size = New System.Drawing.Size(31, 13)
        Me.lblAPS.TabIndex = 1
        Me.lblAPS.Text = "APS:"
        '
        'chkLowAPS
        '
        Me.chkLowAPS.AutoSize = True
        Me.chkLowAPS.Enabled = False
        Me.chkLowAPS.Location = New System.Drawing.Point(40, 4)
        Me.chkLowAPS.Name = "chkLowAPS"
        Me.chkLowAPS.Size = New System.Drawing.Size(15, 14)
        Me.chkLowAPS.TabIndex = 0
        Me.chkLowAPS.TabStop = False
        Me.chkLowAPS.UseVisualStyleBackColor = True
        '
        'tabMid
        '
        Me.tabMid.Controls.Add(Me.tlpMidGasLevelPage)
        Me.tabMid.Location = New System.Drawing.Point(4, 22)
        Me.tabMid.Name = "tabMid"
        Me.tabMid.Size = New System.Drawing.Size(415, 250)
        Me.tabMid.TabIndex = 1
        Me.tabMid.Text = "Mid"
        Me.tabMid.UseVisualStyleBackColor = True
        '
        'tlpMidGasLevelPage
        '
        Me.tlpMidGasLevelPage.ColumnCount = 1
        Me.tlpMidGasLevelPage.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpMidGasLevelPage.Controls.Add(Me.TableLayoutPanel2, 0, 0)
        Me.tlpMidGasLevelPage.Controls.Add(Me.GroupBox1, 0, 1)
        Me.tlpMidGasLevelPage.Controls.Add(Me.TableLayoutPanel4, 0, 2)
        Me.tlpMidGasLevelPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMidGasLevelPage.Location = New System.Drawing.Point(0, 0)
        Me.tlpMidGasLevelPage.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMidGasLevelPage.Name = "tlpMidGasLevelPage"
        Me.tlpMidGasLevelPage.RowCount = 3
        Me.tlpMidGasLevelPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 127.0!))
        Me.tlpMidGasLevelPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 89.0!))
        Me.tlpMidGasLevelPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.tlpMidGasLevelPage.Size = New System.Drawing.Size(415, 250)
        Me.tlpMidGasLevelPage.TabIndex = 1
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Panel2, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Panel3, 2, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 127.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(415, 127)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtMidTime3)
        Me.Panel1.Controls.Add(Me.txtMidTime2)
        Me.Panel1.Controls.Add(Me.txtMidTime1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(138, 127)
        Me.Panel1.TabIndex = 0
        '
        'txtMidTime3
        '
        Me.txtMidTime3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidTime3.Location = New System.Drawing.Point(3, 77)
        Me.txtMidTime3.Name = "txtMidTime3"
        Me.txtMidTime3.Size = New System.Drawing.Size(132, 20)
        Me.txtMidTime3.TabIndex = 3
        '
        'txtMidTime2
        '
        Me.txtMidTime2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidTime2.Location = New System.Drawing.Point(3, 51)
        Me.txtMidTime2.Name = "txtMidTime2"
        Me.txtMidTime2.Size = New System.Drawing.Size(132, 20)
        Me.txtMidTime2.TabIndex = 2
        '
        'txtMidTime1
        '
        Me.txtMidTime1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidTime1.Location = New System.Drawing.Point(3, 25)
        Me.txtMidTime1.Name = "txtMidTime1"
        Me.txtMidTime1.Size = New System.Drawing.Size(132, 20)
        Me.txtMidTime1.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(98, 105)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Mean:"
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Injection Time"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.txtMidReferenceMean)
        Me.Panel2.Controls.Add(Me.txtMidReference3)
        Me.Panel2.Controls.Add(Me.txtMidReference2)
        Me.Panel2.Controls.Add(Me.txtMidReference1)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(138, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(138, 127)
        Me.Panel2.TabIndex = 1
        '
        'txtMidReferenceMean
        '
        Me.txtMidReferenceMean.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidReferenceMean.Location = New System.Drawing.Point(3, 102)
        Me.txtMidReferenceMean.Name = "txtMidReferenceMean"
        Me.txtMidReferenceMean.ReadOnly = True
        Me.txtMidReferenceMean.Size = New System.Drawing.Size(132, 20)
        Me.txtMidReferenceMean.TabIndex = 4
        Me.txtMidReferenceMean.TabStop = False
        '
        'txtMidReference3
        '
        Me.txtMidReference3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidReference3.Location = New System.Drawing.Point(3, 77)
        Me.txtMidReference3.Name = "txtMidReference3"
        Me.txtMidReference3.Size = New System.Drawing.Size(132, 20)
        Me.txtMidReference3.TabIndex = 6
        '
        'txtMidReference2
        '
        Me.txtMidReference2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidReference2.Location = New System.Drawing.Point(3, 51)
        Me.txtMidReference2.Name = "txtMidReference2"
        Me.txtMidReference2.Size = New System.Drawing.Size(132, 20)
        Me.txtMidReference2.TabIndex = 5
        '
        'txtMidReference1
        '
        Me.txtMidReference1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidReference1.Location = New System.Drawing.Point(3, 25)
        Me.txtMidReference1.Name = "txtMidReference1"
        Me.txtMidReference1.Size = New System.Drawing.Size(132, 20)
        Me.txtMidReference1.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(25, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Reference Value"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.txtMidMeasuredMean)
        Me.Panel3.Controls.Add(Me.txtMidMeasured3)
        Me.Panel3.Controls.Add(Me.txtMidMeasured2)
        Me.Panel3.Controls.Add(Me.txtMidMeasured1)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(276, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(139, 127)
        Me.Panel3.TabIndex = 2
        '
        'txtMidMeasuredMean
        '
        Me.txtMidMeasuredMean.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidMeasuredMean.Location = New System.Drawing.Point(3, 102)
        Me.txtMidMeasuredMean.Name = "txtMidMeasuredMean"
        Me.txtMidMeasuredMean.ReadOnly = True
        Me.txtMidMeasuredMean.Size = New System.Drawing.Size(133, 20)
        Me.txtMidMeasuredMean.TabIndex = 4
        Me.txtMidMeasuredMean.TabStop = False
        '
        'txtMidMeasured3
        '
        Me.txtMidMeasured3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidMeasured3.Location = New System.Drawing.Point(3, 77)
        Me.txtMidMeasured3.Name = "txtMidMeasured3"
        Me.txtMidMeasured3.Size = New System.Drawing.Size(133, 20)
        Me.txtMidMeasured3.TabIndex = 9
        '
        'txtMidMeasured2
        '
        Me.txtMidMeasured2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidMeasured2.Location = New System.Drawing.Point(3, 51)
        Me.txtMidMeasured2.Name = "txtMidMeasured2"
        Me.txtMidMeasured2.Size = New System.Drawing.Size(133, 20)
        Me.txtMidMeasured2.TabIndex = 8
        '
        'txtMidMeasured1
        '
        Me.txtMidMeasured1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidMeasured1.Location = New System.Drawing.Point(3, 25)
        Me.txtMidMeasured1.Name = "txtMidMeasured1"
        Me.txtMidMeasured1.Size = New System.Drawing.Size(133, 20)
        Me.txtMidMeasured1.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(28, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Measured Value"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel3)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 130)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupBox1.Size = New System.Drawing.Size(409, 83)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 133.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Panel4, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel5, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel6, 2, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 13)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(409, 70)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label5)
        Me.Panel4.Controls.Add(Me.Label6)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(133, 70)
        Me.Panel4.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(36, 45)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(97, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Linearity Error ( % ):"
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 19)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(123, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Mean Difference ( |R-A|):"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.txtMidLE)
        Me.Panel5.Controls.Add(Me.txtMidMeanError)
        Me.Panel5.Controls.Add(Me.Label7)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(133, 0)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(138, 70)
        Me.Panel5.TabIndex = 1
        '
        'txtMidLE
        '
        Me.txtMidLE.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidLE.Location = New System.Drawing.Point(3, 42)
        Me.txtMidLE.Name = "txtMidLE"
        Me.txtMidLE.ReadOnly = True
        Me.txtMidLE.Size = New System.Drawing.Size(132, 20)
        Me.txtMidLE.TabIndex = 2
        Me.txtMidLE.TabStop = False
        '
        'txtMidMeanError
        '
        Me.txtMidMeanError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidMeanError.Location = New System.Drawing.Point(3, 16)
        Me.txtMidMeanError.Name = "txtMidMeanError"
        Me.txtMidMeanError.ReadOnly = True
        Me.txtMidMeanError.Size = New System.Drawing.Size(132, 20)
        Me.txtMidMeanError.TabIndex = 1
        Me.txtMidMeanError.TabStop = False
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(40, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(59, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Error Value"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.txtMidLELimit)
        Me.Panel6.Controls.Add(Me.txtMidMeanLimit)
        Me.Panel6.Controls.Add(Me.Label8)
        Me.Panel6.Controls.Add(Me.Label9)
        Me.Panel6.Controls.Add(Me.Label10)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(271, 0)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(138, 70)
        Me.Panel6.TabIndex = 2
        '
        'txtMidLELimit
        '
        Me.txtMidLELimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidLELimit.Location = New System.Drawing.Point(33, 42)
        Me.txtMidLELimit.Name = "txtMidLELimit"
        Me.txtMidLELimit.ReadOnly = True
        Me.txtMidLELimit.Size = New System.Drawing.Size(102, 20)
        Me.txtMidLELimit.TabIndex = 4
        Me.txtMidLELimit.TabStop = False
        '
        'txtMidMeanLimit
        '
        Me.txtMidMeanLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidMeanLimit.Location = New System.Drawing.Point(33, 16)
        Me.txtMidMeanLimit.Name = "txtMidMeanLimit"
        Me.txtMidMeanLimit.ReadOnly = True
        Me.txtMidMeanLimit.Size = New System.Drawing.Size(102, 20)
        Me.txtMidMeanLimit.TabIndex = 3
        Me.txtMidMeanLimit.TabStop = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(2, 45)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "Limit:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(3, 19)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(31, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Limit:"
        '
        'Label10
        '
        Me.Label10.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(52, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 13)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Error Limit"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.80323!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 71.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.19677!))
        Me.TableLayoutPanel4.Controls.Add(Me.Panel7, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.Panel8, 1, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 216)
        Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(415, 34)
        Me.TableLayoutPanel4.TabIndex = 2
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.txtMidError)
        Me.Panel7.Controls.Add(Me.Label11)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(167, 34)
        Me.Panel7.TabIndex = 0
        '
        'txtMidError
        '
        Me.txtMidError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMidError.Location = New System.Drawing.Point(34, 1)
        Me.txtMidError.Name = "txtMidError"
        Me.txtMidError.ReadOnly = True
        Me.txtMidError.Size = New System.Drawing.Size(130, 20)
        Me.txtMidError.TabIndex = 1
        Me.txtMidError.TabStop = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(3, 4)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(32, 13)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Error:"
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.Label12)
        Me.Panel8.Controls.Add(Me.chkMidAPS)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(167, 0)
        Me.Panel8.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(71, 34)
        Me.Panel8.TabIndex = 1
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(3, 4)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(31, 13)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "APS:"
        '
        'chkMidAPS
        '
        Me.chkMidAPS.AutoSize = True
        Me.chkMidAPS.Enabled = False
        Me.chkMidAPS.Location = New System.Drawing.Point(40, 4)
        Me.chkMidAPS.Name = "chkMidAPS"
        Me.chkMidAPS.Size = New System.Drawing.Size(15, 14)
        Me.chkMidAPS.TabIndex = 0
        Me.chkMidAPS.TabStop = False
        Me.chkMidAPS.UseVisualStyleBackColor = True
        '
        'tabHigh
        '
        Me.tabHigh.Controls.Add(Me.tlpHighGasLevelPage)
        Me.tabHigh.Location = New System.Drawing.Point(4, 22)
        Me.tabHigh.Name = "tabHigh"
        Me.tabHigh.Size = New System.Drawing.Size(415, 250)
        Me.tabHigh.TabIndex = 2
        Me.tabHigh.Text = "High"
        Me.tabHigh.UseVisualStyleBackColor = True
        '
        'tlpHighGasLevelPage
        '
        Me.tlpHighGasLevelPage.ColumnCount = 1
        Me.tlpHighGasLevelPage.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpHighGasLevelPage.Controls.Add(Me.TableLayoutPanel5, 0, 0)
        Me.tlpHighGasLevelPage.Controls.Add(Me.GroupBox2, 0, 1)
        Me.tlpHighGasLevelPage.Controls.Add(Me.TableLayoutPanel7, 0, 2)
        Me.tlpHighGasLevelPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpHighGasLevelPage.Location = New System.Drawing.Point(0, 0)
        Me.tlpHighGasLevelPage.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpHighGasLevelPage.Name = "tlpHighGasLevelPage"
        Me.tlpHighGasLevelPage.RowCount = 3
        Me.tlpHighGasLevelPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 127.0!))
        Me.tlpHighGasLevelPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 89.0!))
        Me.tlpHighGasLevelPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.tlpHighGasLevelPage.Size = New System.Drawing.Size(415, 250)
        Me.tlpHighGasLevelPage.TabIndex = 1
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 3
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel5.Controls.Add(Me.Panel9, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.Panel10, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.Panel11, 2, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel5.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 127.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(415, 127)
        Me.TableLayoutPanel5.TabIndex = 0
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.txtHighTime3)
        Me.Panel9.Controls.Add(Me.txtHighTime2)
        Me.Panel9.Controls.Add(Me.txtHighTime1)
        Me.Panel9.Controls.Add(Me.Label13)
        Me.Panel9.Controls.Add(Me.Label14)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(0, 0)
        Me.Panel9.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(138, 127)
        Me.Panel9.TabIndex = 0
        '
        'txtHighTime3
        '
        Me.txtHighTime3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighTime3.Location = New System.Drawing.Point(3, 77)
        Me.txtHighTime3.Name = "txtHighTime3"
        Me.txtHighTime3.Size = New System.Drawing.Size(132, 20)
        Me.txtHighTime3.TabIndex = 3
        '
        'txtHighTime2
        '
        Me.txtHighTime2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighTime2.Location = New System.Drawing.Point(3, 51)
        Me.txtHighTime2.Name = "txtHighTime2"
        Me.txtHighTime2.Size = New System.Drawing.Size(132, 20)
        Me.txtHighTime2.TabIndex = 2
        '
        'txtHighTime1
        '
        Me.txtHighTime1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighTime1.Location = New System.Drawing.Point(3, 25)
        Me.txtHighTime1.Name = "txtHighTime1"
        Me.txtHighTime1.Size = New System.Drawing.Size(132, 20)
        Me.txtHighTime1.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(98, 105)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(37, 13)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "Mean:"
        '
        'Label14
        '
        Me.Label14.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(26, 9)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(73, 13)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Injection Time"
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.txtHighReferenceMean)
        Me.Panel10.Controls.Add(Me.txtHighReference3)
        Me.Panel10.Controls.Add(Me.txtHighReference2)
        Me.Panel10.Controls.Add(Me.txtHighReference1)
        Me.Panel10.Controls.Add(Me.Label15)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(138, 0)
        Me.Panel10.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(138, 127)
        Me.Panel10.TabIndex = 1
        '
        'txtHighReferenceMean
        '
        Me.txtHighReferenceMean.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighReferenceMean.Location = New System.Drawing.Point(3, 102)
        Me.txtHighReferenceMean.Name = "txtHighReferenceMean"
        Me.txtHighReferenceMean.ReadOnly = True
        Me.txtHighReferenceMean.Size = New System.Drawing.Size(132, 20)
        Me.txtHighReferenceMean.TabIndex = 4
        Me.txtHighReferenceMean.TabStop = False
        '
        'txtHighReference3
        '
        Me.txtHighReference3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighReference3.Location = New System.Drawing.Point(3, 77)
        Me.txtHighReference3.Name = "txtHighReference3"
        Me.txtHighReference3.Size = New System.Drawing.Size(132, 20)
        Me.txtHighReference3.TabIndex = 6
        '
        'txtHighReference2
        '
        Me.txtHighReference2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighReference2.Location = New System.Drawing.Point(3, 51)
        Me.txtHighReference2.Name = "txtHighReference2"
        Me.txtHighReference2.Size = New System.Drawing.Size(132, 20)
        Me.txtHighReference2.TabIndex = 5
        '
        'txtHighReference1
        '
        Me.txtHighReference1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighReference1.Location = New System.Drawing.Point(3, 25)
        Me.txtHighReference1.Name = "txtHighReference1"
        Me.txtHighReference1.Size = New System.Drawing.Size(132, 20)
        Me.txtHighReference1.TabIndex = 4
        '
        'Label15
        '
        Me.Label15.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(25, 9)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(87, 13)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "Reference Value"
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.txtHighMeasuredMean)
        Me.Panel11.Controls.Add(Me.txtHighMeasured3)
        Me.Panel11.Controls.Add(Me.txtHighMeasured2)
        Me.Panel11.Controls.Add(Me.txtHighMeasured1)
        Me.Panel11.Controls.Add(Me.Label16)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel11.Location = New System.Drawing.Point(276, 0)
        Me.Panel11.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(139, 127)
        Me.Panel11.TabIndex = 2
        '
        'txtHighMeasuredMean
        '
        Me.txtHighMeasuredMean.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighMeasuredMean.Location = New System.Drawing.Point(3, 102)
        Me.txtHighMeasuredMean.Name = "txtHighMeasuredMean"
        Me.txtHighMeasuredMean.ReadOnly = True
        Me.txtHighMeasuredMean.Size = New System.Drawing.Size(133, 20)
        Me.txtHighMeasuredMean.TabIndex = 4
        Me.txtHighMeasuredMean.TabStop = False
        '
        'txtHighMeasured3
        '
        Me.txtHighMeasured3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighMeasured3.Location = New System.Drawing.Point(3, 77)
        Me.txtHighMeasured3.Name = "txtHighMeasured3"
        Me.txtHighMeasured3.Size = New System.Drawing.Size(133, 20)
        Me.txtHighMeasured3.TabIndex = 9
        '
        'txtHighMeasured2
        '
        Me.txtHighMeasured2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighMeasured2.Location = New System.Drawing.Point(3, 51)
        Me.txtHighMeasured2.Name = "txtHighMeasured2"
        Me.txtHighMeasured2.Size = New System.Drawing.Size(133, 20)
        Me.txtHighMeasured2.TabIndex = 8
        '
        'txtHighMeasured1
        '
        Me.txtHighMeasured1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighMeasured1.Location = New System.Drawing.Point(3, 25)
        Me.txtHighMeasured1.Name = "txtHighMeasured1"
        Me.txtHighMeasured1.Size = New System.Drawing.Size(133, 20)
        Me.txtHighMeasured1.TabIndex = 7
        '
        'Label16
        '
        Me.Label16.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(28, 9)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(84, 13)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "Measured Value"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TableLayoutPanel6)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 130)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupBox2.Size = New System.Drawing.Size(409, 83)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 3
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 133.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.Panel12, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.Panel13, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.Panel14, 2, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 13)
        Me.TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(409, 70)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.Label17)
        Me.Panel12.Controls.Add(Me.Label18)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(0, 0)
        Me.Panel12.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(133, 70)
        Me.Panel12.TabIndex = 0
        '
        'Label17
        '
        Me.Label17.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(36, 45)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(97, 13)
        Me.Label17.TabIndex = 1
        Me.Label17.Text = "Linearity Error ( % ):"
        '
        'Label18
        '
        Me.Label18.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(10, 19)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(123, 13)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Mean Difference ( |R-A|):"
        '
        'Panel13
        '
        Me.Panel13.Controls.Add(Me.txtHighLE)
        Me.Panel13.Controls.Add(Me.txtHighMeanError)
        Me.Panel13.Controls.Add(Me.Label19)
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel13.Location = New System.Drawing.Point(133, 0)
        Me.Panel13.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(138, 70)
        Me.Panel13.TabIndex = 1
        '
        'txtHighLE
        '
        Me.txtHighLE.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighLE.Location = New System.Drawing.Point(3, 42)
        Me.txtHighLE.Name = "txtHighLE"
        Me.txtHighLE.ReadOnly = True
        Me.txtHighLE.Size = New System.Drawing.Size(132, 20)
        Me.txtHighLE.TabIndex = 2
        Me.txtHighLE.TabStop = False
        '
        'txtHighMeanError
        '
        Me.txtHighMeanError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighMeanError.Location = New System.Drawing.Point(3, 16)
        Me.txtHighMeanError.Name = "txtHighMeanError"
        Me.txtHighMeanError.ReadOnly = True
        Me.txtHighMeanError.Size = New System.Drawing.Size(132, 20)
        Me.txtHighMeanError.TabIndex = 1
        Me.txtHighMeanError.TabStop = False
        '
        'Label19
        '
        Me.Label19.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(40, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(59, 13)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "Error Value"
        '
        'Panel14
        '
        Me.Panel14.Controls.Add(Me.txtHighLELimit)
        Me.Panel14.Controls.Add(Me.txtHighMeanLimit)
        Me.Panel14.Controls.Add(Me.Label20)
        Me.Panel14.Controls.Add(Me.Label21)
        Me.Panel14.Controls.Add(Me.Label22)
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel14.Location = New System.Drawing.Point(271, 0)
        Me.Panel14.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(138, 70)
        Me.Panel14.TabIndex = 2
        '
        'txtHighLELimit
        '
        Me.txtHighLELimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighLELimit.Location = New System.Drawing.Point(33, 42)
        Me.txtHighLELimit.Name = "txtHighLELimit"
        Me.txtHighLELimit.ReadOnly = True
        Me.txtHighLELimit.Size = New System.Drawing.Size(102, 20)
        Me.txtHighLELimit.TabIndex = 4
        Me.txtHighLELimit.TabStop = False
        '
        'txtHighMeanLimit
        '
        Me.txtHighMeanLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighMeanLimit.Location = New System.Drawing.Point(33, 16)
        Me.txtHighMeanLimit.Name = "txtHighMeanLimit"
        Me.txtHighMeanLimit.ReadOnly = True
        Me.txtHighMeanLimit.Size = New System.Drawing.Size(102, 20)
        Me.txtHighMeanLimit.TabIndex = 3
        Me.txtHighMeanLimit.TabStop = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(2, 45)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(31, 13)
        Me.Label20.TabIndex = 2
        Me.Label20.Text = "Limit:"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(3, 19)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(31, 13)
        Me.Label21.TabIndex = 1
        Me.Label21.Text = "Limit:"
        '
        'Label22
        '
        Me.Label22.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(52, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(53, 13)
        Me.Label22.TabIndex = 0
        Me.Label22.Text = "Error Limit"
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.ColumnCount = 3
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.80323!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 71.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.19677!))
        Me.TableLayoutPanel7.Controls.Add(Me.Panel15, 0, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.Panel16, 1, 0)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(0, 216)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(415, 34)
        Me.TableLayoutPanel7.TabIndex = 2
        '
        'Panel15
        '
        Me.Panel15.Controls.Add(Me.txtHighError)
        Me.Panel15.Controls.Add(Me.Label23)
        Me.Panel15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel15.Location = New System.Drawing.Point(0, 0)
        Me.Panel15.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(167, 34)
        Me.Panel15.TabIndex = 0
        '
        'txtHighError
        '
        Me.txtHighError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHighError.Location = New System.Drawing.Point(34, 1)
        Me.txtHighError.Name = "txtHighError"
        Me.txtHighError.ReadOnly = True
        Me.txtHighError.Size = New System.Drawing.Size(130, 20)
        Me.txtHighError.TabIndex = 1
        Me.txtHighError.TabStop = False
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(3, 4)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(32, 13)
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Error:"
        '
        'Panel16
        '
        Me.Panel16.Controls.Add(Me.Label24)
        Me.Panel16.Controls.Add(Me.chkHighAPS)
        Me.Panel16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel16.Location = New System.Drawing.Point(167, 0)
        Me.Panel16.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(71, 34)
        Me.Panel16.TabIndex = 1
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(3, 4)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(31, 13)
        Me.Label24.TabIndex = 1
        Me.Label24.Text = "APS:"
        '
        'chkHighAPS
        '
        Me.chkHighAPS.AutoSize = True
        Me.chkHighAPS.Enabled = False
        Me.chkHighAPS.Location = New System.Drawing.Point(40, 4)
        Me.chkHighAPS.Name = "chkHighAPS"
        Me.chkHighAPS.Size = New System.Drawing.Size(15, 14)
        Me.chkHighAPS.TabIndex = 0
        Me.chkHighAPS.TabStop = False
        Me.chkHighAPS.UseVisualStyleBackColor = True
        '
        'tabCylinders
        '
        Me.tabCylinders.Controls.Add(Me.xgcCylinders)
        Me.tabCylinders.Location = New System.Drawing.Point(4, 22)
        Me.tabCylinders.Name = "tabCylinders"
        Me.tabCylinders.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCylinders.Size = New System.Drawing.Size(415, 250)
        Me.tabCylinders.TabIndex = 4
        Me.tabCylinders.Text = "Cylinders"
        Me.tabCylinders.UseVisualStyleBackColor = True
        '
        'xgcCylinders
        '
        Me.xgcCylinders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xgcCylinders.DataRowTemplate = Me.dataRowTemplate1
        Me.xgcCylinders.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.xgcCylinders.Location = New System.Drawing.Point(0, 6)
        Me.xgcCylinders.Name = "xgcCylinders"
        Me.xgcCylinders.Size = New System.Drawing.Size(412, 244)
        Me.xgcCylinders.TabIndex = 0
        Me.xgcCylinders.UIVirtualizationMode = CType(0, Xceed.Grid.UIVirtualizationMode)
        '
        'LinearityCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tbcLinearity)
        Me.MinimumSize = New System.Drawing.Size(400, 270)
        Me.Name = "LinearityCheck"
        Me.Size = New System.Drawing.Size(423, 276)
        Me.tbcLinearity.ResumeLayout(False)
        Me.tabSummary.ResumeLayout(False)
        Me.tlpSummaryPage.ResumeLayout(False)
        Me.pnlComment.ResumeLayout(False)
        Me.pnlComment.PerformLayout()
        Me.tlpSummary.ResumeLayout(False)
        Me.pnlSummaryLeft.ResumeLayout(False)
        Me.pnlSummaryLeft.PerformLayout()
        Me.pnlSummaryRight.ResumeLayout(False)
        Me.pnlSummaryRight.PerformLayout()
        Me.tabLow.ResumeLayout(False)
        Me.tlpLowGasLevelPage.ResumeLayout(False)
        Me.tlpInjections.ResumeLayout(False)
        Me.pnlTimes.ResumeLayout(False)
        Me.pnlTimes.PerformLayout()
        Me.pnlReferences.ResumeLayout(False)
        Me.pnlReferences.PerformLayout()
        Me.pnlMeasureds.ResumeLayout(False)
        Me.pnlMeasureds.PerformLayout()
        Me.fraErrors.ResumeLayout(False)
        Me.tlpError.ResumeLayout(False)
        Me.pnlErrors.ResumeLayout(False)
        Me.pnlErrors.PerformLayout()
        Me.pnlErrorValues.ResumeLayout(False)
        Me.pnlErrorValues.PerformLayout()
        Me.pnlErrorLimits.ResumeLayout(False)
        Me.pnlErrorLimits.PerformLayout()
        Me.tlpResults.ResumeLayout(False)
        Me.pnlError.ResumeLayout(False)
        Me.pnlError.PerformLayout()
        Me.pnlAPS.ResumeLayout(False)
        Me.pnlAPS.PerformLayout()
        Me.tabMid.ResumeLayout(False)
        Me.tlpMidGasLevelPage.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.tabHigh.ResumeLayout(False)
        Me.tlpHighGasLevelPage.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.Panel10.ResumeLayout(False)
        Me.Panel10.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.Panel12.ResumeLayout(False)
        Me.Panel12.PerformLayout()
        Me.Panel13.ResumeLayout(False)
        Me.Panel13.PerformLayout()
        Me.Panel14.ResumeLayout(False)
        Me.Panel14.PerformLayout()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.Panel15.ResumeLayout(False)
        Me.Panel15.PerformLayout()
        Me.Panel16.ResumeLayout(False)
        Me.Panel16.PerformLayout()
        Me.tabCylinders.ResumeLayout(False)
        CType(Me.xgcCylinders, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
