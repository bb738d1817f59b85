Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SFTLCheck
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
        Me.fraSFLT = New System.Windows.Forms.GroupBox()
        Me.tlpSFTL = New System.Windows.Forms.TableLayoutPanel()
        Me.fraSummary = New System.Windows.Forms.GroupBox()
        Me.tlpSummary = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpSummaryTop = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlSummaryLeft = New System.Windows.Forms.Panel()
        Me.txtYear = New System.Windows.Forms.TextBox()
        Me.txtTestNumber = New System.Windows.Forms.TextBox()
        Me.txtUSP = New System.Windows.Forms.TextBox()
        Me.lblYear = New System.Windows.Forms.Label()
        Me.lblTestNumber = New System.Windows.Forms.Label()
        Me.lblUSP = New System.Windows.Forms.Label()
        Me.pnlSummaryRight = New System.Windows.Forms.Panel()
        Me.cmbTestResult = New System.Windows.Forms.ComboBox()
        Me.cmbTestReason = New System.Windows.Forms.ComboBox()
        Me.txtQuarter = New System.Windows.Forms.TextBox()
        Me.txtMID = New System.Windows.Forms.TextBox()
        Me.lblQuarter = New System.Windows.Forms.Label()
        Me.lblTestResult = New System.Windows.Forms.Label()
        Me.lblTestReason = New System.Windows.Forms.Label()
        Me.lblMID = New System.Windows.Forms.Label()
        Me.pnlSummaryBottom = New System.Windows.Forms.Panel()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.fraData = New System.Windows.Forms.GroupBox()
        Me.tlpCheck = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpCheckTop = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlCheckLeft = New System.Windows.Forms.Panel()
        Me.txtError = New System.Windows.Forms.TextBox()
        Me.lblError = New System.Windows.Forms.Label()
        Me.txtHoursUsed = New System.Windows.Forms.TextBox()
        Me.lblHoursUsed = New System.Windows.Forms.Label()
        Me.cmbBasis = New System.Windows.Forms.ComboBox()
        Me.lblTestBasis = New System.Windows.Forms.Label()
        Me.pnlCheckRight = New System.Windows.Forms.Panel()
        Me.chkBiasIndicator = New System.Windows.Forms.CheckBox()
        Me.cmbOpLevel = New System.Windows.Forms.ComboBox()
        Me.lblOperatingLevel = New System.Windows.Forms.Label()
        Me.lblBiasIndicator = New System.Windows.Forms.Label()
        Me.pnlCheckBottom = New System.Windows.Forms.Panel()
        Me.fraExclusions = New System.Windows.Forms.GroupBox()
        Me.tlpExclusions = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlExclusionsLeft = New System.Windows.Forms.Panel()
        Me.txtBypass = New System.Windows.Forms.TextBox()
        Me.txtRamping = New System.Windows.Forms.TextBox()
        Me.txtFuel = New System.Windows.Forms.TextBox()
        Me.lblBypass = New System.Windows.Forms.Label()
        Me.lblRamping = New System.Windows.Forms.Label()
        Me.lblFuel = New System.Windows.Forms.Label()
        Me.pnlExclusionsRight = New System.Windows.Forms.Panel()
        Me.txtMainBypass = New System.Windows.Forms.TextBox()
        Me.txtTest = New System.Windows.Forms.TextBox()
        Me.txtPreRATA = New System.Windows.Forms.TextBox()
        Me.lblMainBypass = New System.Windows.Forms.Label()
        Me.lblTest = New System.Windows.Forms.Label()
        Me.lblPreRATA = New System.Windows.Forms.Label()
        Me.fraSFLT.SuspendLayout()
        Me.tlpSFTL.SuspendLayout()
        Me.fraSummary.SuspendLayout()
        Me.tlpSummary.SuspendLayout()
        Me.tlpSummaryTop.SuspendLayout()
        Me.pnlSummaryLeft.SuspendLayout()
        Me.pnlSummaryRight.SuspendLayout()
        Me.pnlSummaryBottom.SuspendLayout()
        Me.fraData.SuspendLayout()
        Me.tlpCheck.SuspendLayout()
        Me.tlpCheckTop.SuspendLayout()
        Me.pnlCheckLeft.SuspendLayout()
        Me.pnlCheckRight.SuspendLayout()
        Me.pnlCheckBottom.SuspendLayout()
        Me.fraExclusions.SuspendLayout()
        Me.tlpExclusions.SuspendLayout()
        Me.pnlExclusionsLeft.SuspendLayout()
        Me.pnlExclusionsRight.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraSFLT
        '
        Me.fraSFLT.Controls.Add(Me.tlpSFTL)
        Me.fraSFLT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraSFLT.Location = New System.Drawing.Point(0, 0)
        Me.fraSFLT.Margin = New System.Windows.Forms.Padding(0)
        Me.fraSFLT.Name = "fraSFLT"
        Me.fraSFLT.Padding = New System.Windows.Forms.Padding(2)
        Me.fraSFLT.Size = New System.Drawing.Size(532, 429)
        Me.fraSFLT.TabIndex = 0
        Me.fraSFLT.TabStop = False
        '
        'tlpSFTL
        '
        Me.tlpSFTL.ColumnCount = 1
        Me.tlpSFTL.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSFTL.Controls.Add(Me.fraSummary, 0, 0)
        Me.tlpSFTL.Controls.Add(Me.fraData, 0, 1)
        Me.tlpSFTL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSFTL.Location = New System.Drawing.Point(2, 15)
        Me.tlpSFTL.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpSFTL.Name = "tlpSFTL"
        Me.tlpSFTL.Padding = New System.Windows.Forms.Padding(3)
        Me.tlpSFTL.RowCount = 2
        Me.tlpSFTL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 41.602!))
        Me.tlpSFTL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 58.398!))
        Me.tlpSFTL.Size = New System.Drawing.Size(528, 412)
        Me.tlpSFTL.TabIndex = 0
        '
        'fraSummary
        '
        Me.fraSummary.Controls.Add(Me.tlpSummary)
        Me.fraSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraSummary.Location = New System.Drawing.Point(6, 3)
        Me.fraSummary.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.fraSummary.Name = "fraSummary"
        Me.fraSummary.Padding = New System.Windows.Forms.Padding(2)
        Me.fraSummary.Size = New System.Drawing.Size(516, 168)
        Me.fraSummary.TabIndex = 0
        Me.fraSummary.TabStop = False
        Me.fraSummary.Text = "Summary"
        '
        'tlpSummary
        '
        Me.tlpSummary.ColumnCount = 1
        Me.tlpSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSummary.Controls.Add(Me.tlpSummaryTop, 0, 0)
        Me.tlpSummary.Controls.Add(Me.pnlSummaryBottom, 0, 1)
        Me.tlpSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSummary.Location = New System.Drawing.Point(2, 15)
        Me.tlpSummary.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpSummary.Name = "tlpSummary"
        Me.tlpSummary.Padding = New System.Windows.Forms.Padding(2)
        Me.tlpSummary.RowCount = 2
        Me.tlpSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tlpSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSummary.Size = New System.Drawing.Size(512, 151)
        Me.tlpSummary.TabIndex = 0
        '
        'tlpSummaryTop
        '
        Me.tlpSummaryTop.ColumnCount = 2
        Me.tlpSummaryTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSummaryTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSummaryTop.Controls.Add(Me.pnlSummaryLeft, 0, 0)
        Me.tlpSummaryTop.Controls.Add(Me.pnlSummaryRight, 1, 0)
        Me.tlpSummaryTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSummaryTop.Location = New System.Drawing.Point(2, 2)
        Me.tlpSummaryTop.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpSummaryTop.Name = "tlpSummaryTop"
        Me.tlpSummaryTop.RowCount = 1
        Me.tlpSummaryTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSummaryTop.Size = New System.Drawing.Size(508, 100)
        Me.tlpSummaryTop.TabIndex = 0
        '
        'pnlSummaryLeft
        '
        Me.pnlSummaryLeft.Controls.Add(Me.txtYear)
        Me.pnlSummaryLeft.Controls.Add(Me.txtTestNumber)
        Me.pnlSummaryLeft.Controls.Add(Me.txtUSP)
        Me.pnlSummaryLeft.Controls.Add(Me.lblYear)
        Me.pnlSummaryLeft.Controls.Add(Me.lblTestNumber)
        Me.pnlSummaryLeft.Controls.Add(Me.lblUSP)
        Me.pnlSummaryLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummaryLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlSummaryLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummaryLeft.Name = "pnlSummaryLeft"
        Me.pnlSummaryLeft.Size = New System.Drawing.Size(254, 100)
        Me.pnlSummaryLeft.TabIndex = 0
        '
        'txtYear
        '
        Me.txtYear.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtYear.Location = New System.Drawing.Point(79, 74)
        Me.txtYear.Name = "txtYear"
        Me.txtYear.ReadOnly = True
        Me.txtYear.Size = New System.Drawing.Size(167, 20)
        Me.txtYear.TabIndex = 7
        '
        'txtTestNumber
        '
        Me.txtTestNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestNumber.Location = New System.Drawing.Point(79, 28)
        Me.txtTestNumber.Name = "txtTestNumber"
        Me.txtTestNumber.Size = New System.Drawing.Size(167, 20)
        Me.txtTestNumber.TabIndex = 6
        '
        'txtUSP
        '
        Me.txtUSP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUSP.Location = New System.Drawing.Point(79, 6)
        Me.txtUSP.Name = "txtUSP"
        Me.txtUSP.ReadOnly = True
        Me.txtUSP.Size = New System.Drawing.Size(167, 20)
        Me.txtUSP.TabIndex = 5
        '
        'lblYear
        '
        Me.lblYear.AutoSize = True
        Me.lblYear.Location = New System.Drawing.Point(3, 77)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.Size = New System.Drawing.Size(32, 13)
        Me.lblYear.TabIndex = 4
        Me.lblYear.Text = "Year:"
        '
        'lblTestNumber
        '
        Me.lblTestNumber.AutoSize = True
        Me.lblTestNumber.Location = New System.Drawing.Point(3, 31)
        Me.lblTestNumber.Name = "lblTestNumber"
        Me.lblTestNumber.Size = New System.Drawing.Size(71, 13)
        Me.lblTestNumber.TabIndex = 2
        Me.lblTestNumber.Text = "Test Number:"
        '
        'lblUSP
        '
        Me.lblUSP.AutoSize = True
        Me.lblUSP.Location = New System.Drawing.Point(3, 9)
        Me.lblUSP.Name = "lblUSP"
        Me.lblUSP.Size = New System.Drawing.Size(76, 13)
        Me.lblUSP.TabIndex = 1
        Me.lblUSP.Text = "Unit/Stack ID:"
        '
        'pnlSummaryRight
        '
        Me.pnlSummaryRight.Controls.Add(Me.cmbTestResult)
        Me.pnlSummaryRight.Controls.Add(Me.cmbTestReason)
        Me.pnlSummaryRight.Controls.Add(Me.txtQuarter)
        Me.pnlSummaryRight.Controls.Add(Me.txtMID)
        Me.pnlSummaryRight.Controls.Add(Me.lblQuarter)
        Me.pnlSummaryRight.Controls.Add(Me.lblTestResult)
        Me.pnlSummaryRight.Controls.Add(Me.lblTestReason)
        Me.pnlSummaryRight.Controls.Add(Me.lblMID)
        Me.pnlSummaryRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummaryRight.Location = New System.Drawing.Point(254, 0)
        Me.pnlSummaryRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummaryRight.Name = "pnlSummaryRight"
        Me.pnlSummaryRight.Size = New System.Drawing.Size(254, 100)
        Me.pnlSummaryRight.TabIndex = 1
        '
        'cmbTestResult
        '
        Me.cmbTestResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTestResult.FormattingEnabled = True
        Me.cmbTestResult.Location = New System.Drawing.Point(74, 51)
        Me.cmbTestResult.Name = "cmbTestResult"
        Me.cmbTestResult.Size = New System.Drawing.Size(172, 21)
        Me.cmbTestResult.TabIndex = 7
        '
        'cmbTestReason
        '
        Me.cmbTestReason.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTestReason.FormattingEnabled = True
        Me.cmbTestReason.Location = New System.Drawing.Point(74, 28)
        Me.cmbTestReason.Name = "cmbTestReason"
        Me.cmbTestReason.Size = New System.Drawing.Size(172, 21)
        Me.cmbTestReason.TabIndex = 6
        '
        'txtQuarter
        '
        Me.txtQuarter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQuarter.Location = New System.Drawing.Point(74, 74)
        Me.txtQuarter.Name = "txtQuarter"
        Me.txtQuarter.ReadOnly = True
        Me.txtQuarter.Size = New System.Drawing.Size(172, 20)
        Me.txtQuarter.TabIndex = 5
        '
        'txtMID
        '
        Me.txtMID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMID.Location = New System.Drawing.Point(74, 6)
        Me.txtMID.Name = "txtMID"
        Me.txtMID.ReadOnly = True
        Me.txtMID.Size = New System.Drawing.Size(172, 20)
        Me.txtMID.TabIndex = 4
        '
        'lblQuarter
        '
        Me.lblQuarter.AutoSize = True
        Me.lblQuarter.Location = New System.Drawing.Point(3, 77)
        Me.lblQuarter.Name = "lblQuarter"
        Me.lblQuarter.Size = New System.Drawing.Size(45, 13)
        Me.lblQuarter.TabIndex = 3
        Me.lblQuarter.Text = "Quarter:"
        '
        'lblTestResult
        '
        Me.lblTestResult.AutoSize = True
        Me.lblTestResult.Location = New System.Drawing.Point(3, 54)
        Me.lblTestResult.Name = "lblTestResult"
        Me.lblTestResult.Size = New System.Drawing.Size(64, 13)
        Me.lblTestResult.TabIndex = 2
        Me.lblTestResult.Text = "Test Result:"
        '
        'lblTestReason
        '
        Me.lblTestReason.AutoSize = True
        Me.lblTestReason.Location = New System.Drawing.Point(3, 31)
        Me.lblTestReason.Name = "lblTestReason"
        Me.lblTestReason.Size = New System.Drawing.Size(71, 13)
        Me.lblTestReason.TabIndex = 1
        Me.lblTestReason.Text = "Test Reason:"
        '
        'lblMID
        '
        Me.lblMID.AutoSize = True
        Me.lblMID.Location = New System.Drawing.Point(3, 9)
        Me.lblMID.Name = "lblMID"
        Me.lblMID.Size = New System.Drawing.Size(58, 13)
        Me.lblMID.TabIndex = 0
        Me.lblMID.Text = "System ID:"
        '
        'pnlSummaryBottom
        '
        Me.pnlSummaryBottom.Controls.Add(Me.txtComment)
        Me.pnlSummaryBottom.Controls.Add(Me.lblComment)
        Me.pnlSummaryBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummaryBottom.Location = New System.Drawing.Point(2, 102)
        Me.pnlSummaryBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummaryBottom.Name = "pnlSummaryBottom"
        Me.pnlSummaryBottom.Size = New System.Drawing.Size(508, 47)
        Me.pnlSummaryBottom.TabIndex = 1
        '
        'txtComment
        '
        Me.txtComment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComment.Location = New System.Drawing.Point(63, 6)
        Me.txtComment.MaxLength = 1000
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(442, 38)
        Me.txtComment.TabIndex = 1
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Location = New System.Drawing.Point(3, 9)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(54, 13)
        Me.lblComment.TabIndex = 0
        Me.lblComment.Text = "Comment:"
        '
        'fraData
        '
        Me.fraData.Controls.Add(Me.tlpCheck)
        Me.fraData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraData.Location = New System.Drawing.Point(6, 171)
        Me.fraData.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.fraData.Name = "fraData"
        Me.fraData.Padding = New System.Windows.Forms.Padding(2)
        Me.fraData.Size = New System.Drawing.Size(516, 238)
        Me.fraData.TabIndex = 1
        Me.fraData.TabStop = False
        Me.fraData.Text = "Check"
        '
        'tlpCheck
        '
        Me.tlpCheck.ColumnCount = 1
        Me.tlpCheck.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCheck.Controls.Add(Me.tlpCheckTop, 0, 0)
        Me.tlpCheck.Controls.Add(Me.pnlCheckBottom, 0, 1)
        Me.tlpCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpCheck.Location = New System.Drawing.Point(2, 15)
        Me.tlpCheck.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpCheck.Name = "tlpCheck"
        Me.tlpCheck.Padding = New System.Windows.Forms.Padding(2)
        Me.tlpCheck.RowCount = 2
        Me.tlpCheck.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.tlpCheck.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCheck.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpCheck.Size = New System.Drawing.Size(512, 221)
        Me.tlpCheck.TabIndex = 0
        '
        'tlpCheckTop
        '
        Me.tlpCheckTop.ColumnCount = 2
        Me.tlpCheckTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpCheckTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpCheckTop.Controls.Add(Me.pnlCheckLeft, 0, 0)
        Me.tlpCheckTop.Controls.Add(Me.pnlCheckRight, 1, 0)
        Me.tlpCheckTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpCheckTop.Location = New System.Drawing.Point(2, 2)
        Me.tlpCheckTop.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpCheckTop.Name = "tlpCheckTop"
        Me.tlpCheckTop.RowCount = 1
        Me.tlpCheckTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpCheckTop.Size = New System.Drawing.Size(508, 90)
        Me.tlpCheckTop.TabIndex = 0
        '
        'pnlCheckLeft
        '
        Me.pnlCheckLeft.Controls.Add(Me.txtError)
        Me.pnlCheckLeft.Controls.Add(Me.lblError)
        Me.pnlCheckLeft.Controls.Add(Me.txtHoursUsed)
        Me.pnlCheckLeft.Controls.Add(Me.lblHoursUsed)
        Me.pnlCheckLeft.Controls.Add(Me.cmbBasis)
        Me.pnlCheckLeft.Controls.Add(Me.lblTestBasis)
        Me.pnlCheckLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCheckLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlCheckLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlCheckLeft.Name = "pnlCheckLeft"
        Me.pnlCheckLeft.Size = New System.Drawing.Size(254, 90)
        Me.pnlCheckLeft.TabIndex = 0
        '
        'txtError
        '
        Me.txtError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtError.Location = New System.Drawing.Point(71, 45)
        Me.txtError.Name = "txtError"
        Me.txtError.Size = New System.Drawing.Size(175, 20)
        Me.txtError.TabIndex = 8
        '
        'lblError
        '
        Me.lblError.AutoSize = True
        Me.lblError.Location = New System.Drawing.Point(3, 48)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(59, 13)
        Me.lblError.TabIndex = 7
        Me.lblError.Text = "Difference:"
        '
        'txtHoursUsed
        '
        Me.txtHoursUsed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHoursUsed.Location = New System.Drawing.Point(71, 67)
        Me.txtHoursUsed.Name = "txtHoursUsed"
        Me.txtHoursUsed.Size = New System.Drawing.Size(175, 20)
        Me.txtHoursUsed.TabIndex = 6
        '
        'lblHoursUsed
        '
        Me.lblHoursUsed.AutoSize = True
        Me.lblHoursUsed.Location = New System.Drawing.Point(3, 70)
        Me.lblHoursUsed.Name = "lblHoursUsed"
        Me.lblHoursUsed.Size = New System.Drawing.Size(66, 13)
        Me.lblHoursUsed.TabIndex = 5
        Me.lblHoursUsed.Text = "Hours Used:"
        '
        'cmbBasis
        '
        Me.cmbBasis.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbBasis.FormattingEnabled = True
        Me.cmbBasis.Location = New System.Drawing.Point(71, 4)
        Me.cmbBasis.Name = "cmbBasis"
        Me.cmbBasis.Size = New System.Drawing.Size(175, 21)
        Me.cmbBasis.TabIndex = 3
        '
        'lblTestBasis
        '
        Me.lblTestBasis.AutoSize = True
        Me.lblTestBasis.Location = New System.Drawing.Point(3, 7)
        Me.lblTestBasis.Name = "lblTestBasis"
        Me.lblTestBasis.Size = New System.Drawing.Size(59, 13)
        Me.lblTestBasis.TabIndex = 1
        Me.lblTestBasis.Text = "Test Basis:"
        '
        'pnlCheckRight
        '
        Me.pnlCheckRight.Controls.Add(Me.chkBiasIndicator)
        Me.pnlCheckRight.Controls.Add(Me.cmbOpLevel)
        Me.pnlCheckRight.Controls.Add(Me.lblOperatingLevel)
        Me.pnlCheckRight.Controls.Add(Me.lblBiasIndicator)
        Me.pnlCheckRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCheckRight.Location = New System.Drawing.Point(254, 0)
        Me.pnlCheckRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlCheckRight.Name = "pnlCheckRight"
        Me.pnlCheckRight.Size = New System.Drawing.Size(254, 90)
        Me.pnlCheckRight.TabIndex = 1
        '
        'chkBiasIndicator
        '
        Me.chkBiasIndicator.AutoSize = True
        Me.chkBiasIndicator.Location = New System.Drawing.Point(94, 7)
        Me.chkBiasIndicator.Name = "chkBiasIndicator"
        Me.chkBiasIndicator.Size = New System.Drawing.Size(15, 14)
        Me.chkBiasIndicator.TabIndex = 5
        Me.chkBiasIndicator.UseVisualStyleBackColor = True
        '
        'cmbOpLevel
        '
        Me.cmbOpLevel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOpLevel.FormattingEnabled = True
        Me.cmbOpLevel.Location = New System.Drawing.Point(94, 26)
        Me.cmbOpLevel.Name = "cmbOpLevel"
        Me.cmbOpLevel.Size = New System.Drawing.Size(152, 21)
        Me.cmbOpLevel.TabIndex = 4
        '
        'lblOperatingLevel
        '
        Me.lblOperatingLevel.AutoSize = True
        Me.lblOperatingLevel.Location = New System.Drawing.Point(3, 29)
        Me.lblOperatingLevel.Name = "lblOperatingLevel"
        Me.lblOperatingLevel.Size = New System.Drawing.Size(85, 13)
        Me.lblOperatingLevel.TabIndex = 2
        Me.lblOperatingLevel.Text = "Operating Level:"
        '
        'lblBiasIndicator
        '
        Me.lblBiasIndicator.AutoSize = True
        Me.lblBiasIndicator.Location = New System.Drawing.Point(3, 7)
        Me.lblBiasIndicator.Name = "lblBiasIndicator"
        Me.lblBiasIndicator.Size = New System.Drawing.Size(74, 13)
        Me.lblBiasIndicator.TabIndex = 1
        Me.lblBiasIndicator.Text = "Bias Indicator:"
        '
        'pnlCheckBottom
        '
        Me.pnlCheckBottom.Controls.Add(Me.fraExclusions)
        Me.pnlCheckBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCheckBottom.Location = New System.Drawing.Point(8, 98)
        Me.pnlCheckBottom.Margin = New System.Windows.Forms.Padding(6)
        Me.pnlCheckBottom.Name = "pnlCheckBottom"
        Me.pnlCheckBottom.Size = New System.Drawing.Size(496, 115)
        Me.pnlCheckBottom.TabIndex = 1
        '
        'fraExclusions
        '
        Me.fraExclusions.Controls.Add(Me.tlpExclusions)
        Me.fraExclusions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraExclusions.Location = New System.Drawing.Point(0, 0)
        Me.fraExclusions.Name = "fraExclusions"
        Me.fraExclusions.Size = New System.Drawing.Size(496, 115)
        Me.fraExclusions.TabIndex = 0
        Me.fraExclusions.TabStop = False
        Me.fraExclusions.Text = "Exclusions"
        '
        'tlpExclusions
        '
        Me.tlpExclusions.ColumnCount = 2
        Me.tlpExclusions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpExclusions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpExclusions.Controls.Add(Me.pnlExclusionsLeft, 0, 0)
        Me.tlpExclusions.Controls.Add(Me.pnlExclusionsRight, 1, 0)
        Me.tlpExclusions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpExclusions.Location = New System.Drawing.Point(3, 16)
        Me.tlpExclusions.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpExclusions.Name = "tlpExclusions"
        Me.tlpExclusions.RowCount = 1
        Me.tlpExclusions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpExclusions.Size = New System.Drawing.Size(490, 96)
        Me.tlpExclusions.TabIndex = 0
        '
        'pnlExclusionsLeft
        '
        Me.pnlExclusionsLeft.Controls.Add(Me.txtBypass)
        Me.pnlExclusionsLeft.Controls.Add(Me.txtRamping)
        Me.pnlExclusionsLeft.Controls.Add(Me.txtFuel)
        Me.pnlExclusionsLeft.Controls.Add(Me.lblBypass)
        Me.pnlExclusionsLeft.Controls.Add(Me.lblRamping)
        Me.pnlExclusionsLeft.Controls.Add(Me.lblFuel)
        Me.pnlExclusionsLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlExclusionsLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlExclusionsLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlExclusionsLeft.Name = "pnlExclusionsLeft"
        Me.pnlExclusionsLeft.Size = New System.Drawing.Size(245, 96)
        Me.pnlExclusionsLeft.TabIndex = 0
        '
        'txtBypass
        '
        Me.txtBypass.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBypass.Location = New System.Drawing.Point(78, 50)
        Me.txtBypass.Name = "txtBypass"
        Me.txtBypass.Size = New System.Drawing.Size(159, 20)
        Me.txtBypass.TabIndex = 9
        '
        'txtRamping
        '
        Me.txtRamping.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRamping.Location = New System.Drawing.Point(78, 27)
        Me.txtRamping.Name = "txtRamping"
        Me.txtRamping.Size = New System.Drawing.Size(159, 20)
        Me.txtRamping.TabIndex = 8
        '
        'txtFuel
        '
        Me.txtFuel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFuel.Location = New System.Drawing.Point(78, 4)
        Me.txtFuel.Name = "txtFuel"
        Me.txtFuel.Size = New System.Drawing.Size(159, 20)
        Me.txtFuel.TabIndex = 7
        '
        'lblBypass
        '
        Me.lblBypass.AutoSize = True
        Me.lblBypass.Location = New System.Drawing.Point(3, 53)
        Me.lblBypass.Name = "lblBypass"
        Me.lblBypass.Size = New System.Drawing.Size(69, 13)
        Me.lblBypass.TabIndex = 4
        Me.lblBypass.Text = "SCR Bypass:"
        '
        'lblRamping
        '
        Me.lblRamping.AutoSize = True
        Me.lblRamping.Location = New System.Drawing.Point(3, 30)
        Me.lblRamping.Name = "lblRamping"
        Me.lblRamping.Size = New System.Drawing.Size(52, 13)
        Me.lblRamping.TabIndex = 3
        Me.lblRamping.Text = "Ramping:"
        '
        'lblFuel
        '
        Me.lblFuel.AutoSize = True
        Me.lblFuel.Location = New System.Drawing.Point(3, 7)
        Me.lblFuel.Name = "lblFuel"
        Me.lblFuel.Size = New System.Drawing.Size(73, 13)
        Me.lblFuel.TabIndex = 2
        Me.lblFuel.Text = "Different Fuel:"
        '
        'pnlExclusionsRight
        '
        Me.pnlExclusionsRight.Controls.Add(Me.txtMainBypass)
        Me.pnlExclusionsRight.Controls.Add(Me.txtTest)
        Me.pnlExclusionsRight.Controls.Add(Me.txtPreRATA)
        Me.pnlExclusionsRight.Controls.Add(Me.lblMainBypass)
        Me.pnlExclusionsRight.Controls.Add(Me.lblTest)
        Me.pnlExclusionsRight.Controls.Add(Me.lblPreRATA)
        Me.pnlExclusionsRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlExclusionsRight.Location = New System.Drawing.Point(245, 0)
        Me.pnlExclusionsRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlExclusionsRight.Name = "pnlExclusionsRight"
        Me.pnlExclusionsRight.Size = New System.Drawing.Size(245, 96)
        Me.pnlExclusionsRight.TabIndex = 1
        '
        'txtMainBypass
        '
        Me.txtMainBypass.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMainBypass.Location = New System.Drawing.Point(76, 50)
        Me.txtMainBypass.Name = "txtMainBypass"
        Me.txtMainBypass.Size = New System.Drawing.Size(158, 20)
        Me.txtMainBypass.TabIndex = 10
        '
        'txtTest
        '
        Me.txtTest.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTest.Location = New System.Drawing.Point(76, 27)
        Me.txtTest.Name = "txtTest"
        Me.txtTest.Size = New System.Drawing.Size(158, 20)
        Me.txtTest.TabIndex = 9
        '
        'txtPreRATA
        '
        Me.txtPreRATA.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPreRATA.Location = New System.Drawing.Point(76, 3)
        Me.txtPreRATA.Name = "txtPreRATA"
        Me.txtPreRATA.Size = New System.Drawing.Size(158, 20)
        Me.txtPreRATA.TabIndex = 8
        '
        'lblMainBypass
        '
        Me.lblMainBypass.AutoSize = True
        Me.lblMainBypass.Location = New System.Drawing.Point(3, 53)
        Me.lblMainBypass.Name = "lblMainBypass"
        Me.lblMainBypass.Size = New System.Drawing.Size(72, 13)
        Me.lblMainBypass.TabIndex = 4
        Me.lblMainBypass.Text = "Main/Bypass:"
        '
        'lblTest
        '
        Me.lblTest.AutoSize = True
        Me.lblTest.Location = New System.Drawing.Point(3, 30)
        Me.lblTest.Name = "lblTest"
        Me.lblTest.Size = New System.Drawing.Size(74, 13)
        Me.lblTest.TabIndex = 3
        Me.lblTest.Text = "Maintainence:"
        '
        'lblPreRATA
        '
        Me.lblPreRATA.AutoSize = True
        Me.lblPreRATA.Location = New System.Drawing.Point(3, 7)
        Me.lblPreRATA.Name = "lblPreRATA"
        Me.lblPreRATA.Size = New System.Drawing.Size(58, 13)
        Me.lblPreRATA.TabIndex = 2
        Me.lblPreRATA.Text = "Pre RATA:"
        '
        'SFTLCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.fraSFLT)
        Me.Name = "SFTLCheck"
        Me.Size = New System.Drawing.Size(532, 429)
        Me.fraSFLT.ResumeLayout(False)
        Me.tlpSFTL.ResumeLayout(False)
        Me.fraSummary.ResumeLayout(False)
        Me.tlpSummary.ResumeLayout(False)
        Me.tlpSummaryTop.ResumeLayout(False)
        Me.pnlSummaryLeft.ResumeLayout(False)
        Me.pnlSummaryLeft.PerformLayout()
        Me.pnlSummaryRight.ResumeLayout(False)
        Me.pnlSummaryRight.PerformLayout()
        Me.pnlSummaryBottom.ResumeLayout(False)
        Me.pnlSummaryBottom.PerformLayout()
        Me.fraData.ResumeLayout(False)
        Me.tlpCheck.ResumeLayout(False)
        Me.tlpCheckTop.ResumeLayout(False)
        Me.pnlCheckLeft.ResumeLayout(False)
        Me.pnlCheckLeft.PerformLayout()
        Me.pnlCheckRight.ResumeLayout(False)
        Me.pnlCheckRight.PerformLayout()
        Me.pnlCheckBottom.ResumeLayout(False)
        Me.fraExclusions.ResumeLayout(False)
        Me.tlpExclusions.ResumeLayout(False)
        Me.pnlExclusionsLeft.ResumeLayout(False)
        Me.pnlExclusionsLeft.PerformLayout()
        Me.pnlExclusionsRight.ResumeLayout(False)
        Me.pnlExclusionsRight.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraSFLT As System.Windows.Forms.GroupBox
    Friend WithEvents tlpSFTL As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents fraSummary As System.Windows.Forms.GroupBox
    Friend WithEvents fraData As System.Windows.Forms.GroupBox
    Friend WithEvents tlpSummary As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpSummaryTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlSummaryLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlSummaryRight As System.Windows.Forms.Panel
    Friend WithEvents pnlSummaryBottom As System.Windows.Forms.Panel
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents lblUSP As System.Windows.Forms.Label
    Friend WithEvents lblTestNumber As System.Windows.Forms.Label
    Friend WithEvents lblYear As System.Windows.Forms.Label
    Friend WithEvents lblMID As System.Windows.Forms.Label
    Friend WithEvents lblQuarter As System.Windows.Forms.Label
    Friend WithEvents lblTestResult As System.Windows.Forms.Label
    Friend WithEvents lblTestReason As System.Windows.Forms.Label
    Friend WithEvents txtYear As System.Windows.Forms.TextBox
    Friend WithEvents txtTestNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtUSP As System.Windows.Forms.TextBox
    Friend WithEvents cmbTestResult As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTestReason As System.Windows.Forms.ComboBox
    Friend WithEvents txtQuarter As System.Windows.Forms.TextBox
    Friend WithEvents txtMID As System.Windows.Forms.TextBox
    Friend WithEvents tlpCheck As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpCheckTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlCheckLeft As System.Windows.Forms.Panel
    Friend WithEvents lblTestBasis As System.Windows.Forms.Label
    Friend WithEvents pnlCheckRight As System.Windows.Forms.Panel
    Friend WithEvents lblOperatingLevel As System.Windows.Forms.Label
    Friend WithEvents lblBiasIndicator As System.Windows.Forms.Label
    Friend WithEvents pnlCheckBottom As System.Windows.Forms.Panel
    Friend WithEvents cmbBasis As System.Windows.Forms.ComboBox
    Friend WithEvents chkBiasIndicator As System.Windows.Forms.CheckBox
    Friend WithEvents cmbOpLevel As System.Windows.Forms.ComboBox
    Friend WithEvents txtHoursUsed As System.Windows.Forms.TextBox
    Friend WithEvents lblHoursUsed As System.Windows.Forms.Label
    Friend WithEvents fraExclusions As System.Windows.Forms.GroupBox
    Friend WithEvents tlpExclusions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlExclusionsLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlExclusionsRight As System.Windows.Forms.Panel
    Friend WithEvents txtBypass As System.Windows.Forms.TextBox
    Friend WithEvents txtRamping As System.Windows.Forms.TextBox
    Friend WithEvents txtFuel As System.Windows.Forms.TextBox
    Friend WithEvents lblBypass As System.Windows.Forms.Label
    Friend WithEvents lblRamping As System.Windows.Forms.Label
    Friend WithEvents lblFuel As System.Windows.Forms.Label
    Friend WithEvents txtMainBypass As System.Windows.Forms.TextBox
    Friend WithEvents txtTest As System.Windows.Forms.TextBox
    Friend WithEvents txtPreRATA As System.Windows.Forms.TextBox
    Friend WithEvents lblMainBypass As System.Windows.Forms.Label
    Friend WithEvents lblTest As System.Windows.Forms.Label
    Friend WithEvents lblPreRATA As System.Windows.Forms.Label
    Friend WithEvents txtError As System.Windows.Forms.TextBox
    Friend WithEvents lblError As System.Windows.Forms.Label

End Class
End Namespace
