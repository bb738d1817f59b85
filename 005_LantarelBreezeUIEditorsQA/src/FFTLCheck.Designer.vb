Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FFTLCheck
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
        Me.fraFFTL = New System.Windows.Forms.GroupBox
        Me.tlpFFTL = New System.Windows.Forms.TableLayoutPanel
        Me.fraSummary = New System.Windows.Forms.GroupBox
        Me.tlpSummary = New System.Windows.Forms.TableLayoutPanel
        Me.tlpSummaryTop = New System.Windows.Forms.TableLayoutPanel
        Me.pnlSummaryLeft = New System.Windows.Forms.Panel
        Me.txtYear = New System.Windows.Forms.TextBox
        Me.txtTestNumber = New System.Windows.Forms.TextBox
        Me.txtUSP = New System.Windows.Forms.TextBox
        Me.lblYear = New System.Windows.Forms.Label
        Me.lblTestNumber = New System.Windows.Forms.Label
        Me.lblUSP = New System.Windows.Forms.Label
        Me.pnlSummaryRight = New System.Windows.Forms.Panel
        Me.cmbTestResult = New System.Windows.Forms.ComboBox
        Me.cmbTestReason = New System.Windows.Forms.ComboBox
        Me.txtQuarter = New System.Windows.Forms.TextBox
        Me.txtMID = New System.Windows.Forms.TextBox
        Me.lblQuarter = New System.Windows.Forms.Label
        Me.lblTestResult = New System.Windows.Forms.Label
        Me.lblTestReason = New System.Windows.Forms.Label
        Me.lblMID = New System.Windows.Forms.Label
        Me.pnlSummaryBottom = New System.Windows.Forms.Panel
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.lblComment = New System.Windows.Forms.Label
        Me.fraCheckData = New System.Windows.Forms.GroupBox
        Me.tlpCheckData = New System.Windows.Forms.TableLayoutPanel
        Me.fraExclusions = New System.Windows.Forms.GroupBox
        Me.tlpExclusions = New System.Windows.Forms.TableLayoutPanel
        Me.pnlCoFire = New System.Windows.Forms.Panel
        Me.txtCoFire = New System.Windows.Forms.TextBox
        Me.lblCoFire = New System.Windows.Forms.Label
        Me.pnlRamping = New System.Windows.Forms.Panel
        Me.txtRamping = New System.Windows.Forms.TextBox
        Me.lblRamping = New System.Windows.Forms.Label
        Me.pnlLowLoad = New System.Windows.Forms.Panel
        Me.txtLowLoad = New System.Windows.Forms.TextBox
        Me.lblLowLoad = New System.Windows.Forms.Label
        Me.tlpDataTop = New System.Windows.Forms.TableLayoutPanel
        Me.pnlTestBasis = New System.Windows.Forms.Panel
        Me.cmbBasis = New System.Windows.Forms.ComboBox
        Me.lblTestBasis = New System.Windows.Forms.Label
        Me.pnlAvgDiff = New System.Windows.Forms.Panel
        Me.txtError = New System.Windows.Forms.TextBox
        Me.lblAvgDiff = New System.Windows.Forms.Label
        Me.pnlHoursUsed = New System.Windows.Forms.Panel
        Me.txtHoursUsed = New System.Windows.Forms.TextBox
        Me.lblHoursUsed = New System.Windows.Forms.Label
        Me.fraFFTL.SuspendLayout()
        Me.tlpFFTL.SuspendLayout()
        Me.fraSummary.SuspendLayout()
        Me.tlpSummary.SuspendLayout()
        Me.tlpSummaryTop.SuspendLayout()
        Me.pnlSummaryLeft.SuspendLayout()
        Me.pnlSummaryRight.SuspendLayout()
        Me.pnlSummaryBottom.SuspendLayout()
        Me.fraCheckData.SuspendLayout()
        Me.tlpCheckData.SuspendLayout()
        Me.fraExclusions.SuspendLayout()
        Me.tlpExclusions.SuspendLayout()
        Me.pnlCoFire.SuspendLayout()
        Me.pnlRamping.SuspendLayout()
        Me.pnlLowLoad.SuspendLayout()
        Me.tlpDataTop.SuspendLayout()
        Me.pnlTestBasis.SuspendLayout()
        Me.pnlAvgDiff.SuspendLayout()
        Me.pnlHoursUsed.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraFFTL
        '
        Me.fraFFTL.Controls.Add(Me.tlpFFTL)
        Me.fraFFTL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraFFTL.Location = New System.Drawing.Point(0, 0)
        Me.fraFFTL.Margin = New System.Windows.Forms.Padding(0)
        Me.fraFFTL.Name = "fraFFTL"
        Me.fraFFTL.Padding = New System.Windows.Forms.Padding(2)
        Me.fraFFTL.Size = New System.Drawing.Size(428, 304)
        Me.fraFFTL.TabIndex = 0
        Me.fraFFTL.TabStop = False
        '
        'tlpFFTL
        '
        Me.tlpFFTL.ColumnCount = 1
        Me.tlpFFTL.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpFFTL.Controls.Add(Me.fraSummary, 0, 0)
        Me.tlpFFTL.Controls.Add(Me.fraCheckData, 0, 1)
        Me.tlpFFTL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFFTL.Location = New System.Drawing.Point(2, 15)
        Me.tlpFFTL.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpFFTL.Name = "tlpFFTL"
        Me.tlpFFTL.Padding = New System.Windows.Forms.Padding(3)
        Me.tlpFFTL.RowCount = 2
        Me.tlpFFTL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 57.54717!))
        Me.tlpFFTL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 42.45283!))
        Me.tlpFFTL.Size = New System.Drawing.Size(424, 287)
        Me.tlpFFTL.TabIndex = 0
        '
        'fraSummary
        '
        Me.fraSummary.Controls.Add(Me.tlpSummary)
        Me.fraSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraSummary.Location = New System.Drawing.Point(6, 3)
        Me.fraSummary.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.fraSummary.Name = "fraSummary"
        Me.fraSummary.Padding = New System.Windows.Forms.Padding(2)
        Me.fraSummary.Size = New System.Drawing.Size(412, 161)
        Me.fraSummary.TabIndex = 2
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
        Me.tlpSummary.Size = New System.Drawing.Size(408, 144)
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
        Me.tlpSummaryTop.Size = New System.Drawing.Size(404, 100)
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
        Me.pnlSummaryLeft.Size = New System.Drawing.Size(202, 100)
        Me.pnlSummaryLeft.TabIndex = 0
        '
        'txtYear
        '
        Me.txtYear.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtYear.Location = New System.Drawing.Point(79, 74)
        Me.txtYear.Name = "txtYear"
        Me.txtYear.ReadOnly = True
        Me.txtYear.Size = New System.Drawing.Size(115, 20)
        Me.txtYear.TabIndex = 7
        '
        'txtTestNumber
        '
        Me.txtTestNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestNumber.Location = New System.Drawing.Point(79, 28)
        Me.txtTestNumber.Name = "txtTestNumber"
        Me.txtTestNumber.Size = New System.Drawing.Size(115, 20)
        Me.txtTestNumber.TabIndex = 6
        '
        'txtUSP
        '
        Me.txtUSP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUSP.Location = New System.Drawing.Point(79, 6)
        Me.txtUSP.Name = "txtUSP"
        Me.txtUSP.ReadOnly = True
        Me.txtUSP.Size = New System.Drawing.Size(115, 20)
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
        Me.lblUSP.Size = New System.Drawing.Size(69, 13)
        Me.lblUSP.TabIndex = 1
        Me.lblUSP.Text = "Unit/Pipe ID:"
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
        Me.pnlSummaryRight.Location = New System.Drawing.Point(202, 0)
        Me.pnlSummaryRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummaryRight.Name = "pnlSummaryRight"
        Me.pnlSummaryRight.Size = New System.Drawing.Size(202, 100)
        Me.pnlSummaryRight.TabIndex = 1
        '
        'cmbTestResult
        '
        Me.cmbTestResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTestResult.FormattingEnabled = True
        Me.cmbTestResult.Location = New System.Drawing.Point(74, 51)
        Me.cmbTestResult.Name = "cmbTestResult"
        Me.cmbTestResult.Size = New System.Drawing.Size(120, 21)
        Me.cmbTestResult.TabIndex = 7
        '
        'cmbTestReason
        '
        Me.cmbTestReason.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTestReason.FormattingEnabled = True
        Me.cmbTestReason.Location = New System.Drawing.Point(74, 28)
        Me.cmbTestReason.Name = "cmbTestReason"
        Me.cmbTestReason.Size = New System.Drawing.Size(120, 21)
        Me.cmbTestReason.TabIndex = 6
        '
        'txtQuarter
        '
        Me.txtQuarter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQuarter.Location = New System.Drawing.Point(74, 74)
        Me.txtQuarter.Name = "txtQuarter"
        Me.txtQuarter.ReadOnly = True
        Me.txtQuarter.Size = New System.Drawing.Size(120, 20)
        Me.txtQuarter.TabIndex = 5
        '
        'txtMID
        '
        Me.txtMID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMID.Location = New System.Drawing.Point(74, 6)
        Me.txtMID.Name = "txtMID"
        Me.txtMID.ReadOnly = True
        Me.txtMID.Size = New System.Drawing.Size(120, 20)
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
        Me.pnlSummaryBottom.Size = New System.Drawing.Size(404, 40)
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
        Me.txtComment.Size = New System.Drawing.Size(338, 31)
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
        'fraCheckData
        '
        Me.fraCheckData.Controls.Add(Me.tlpCheckData)
        Me.fraCheckData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraCheckData.Location = New System.Drawing.Point(6, 167)
        Me.fraCheckData.Name = "fraCheckData"
        Me.fraCheckData.Size = New System.Drawing.Size(412, 114)
        Me.fraCheckData.TabIndex = 3
        Me.fraCheckData.TabStop = False
        Me.fraCheckData.Text = "Check"
        '
        'tlpCheckData
        '
        Me.tlpCheckData.ColumnCount = 1
        Me.tlpCheckData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCheckData.Controls.Add(Me.fraExclusions, 0, 1)
        Me.tlpCheckData.Controls.Add(Me.tlpDataTop, 0, 0)
        Me.tlpCheckData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpCheckData.Location = New System.Drawing.Point(3, 16)
        Me.tlpCheckData.Name = "tlpCheckData"
        Me.tlpCheckData.RowCount = 2
        Me.tlpCheckData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tlpCheckData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCheckData.Size = New System.Drawing.Size(406, 95)
        Me.tlpCheckData.TabIndex = 0
        '
        'fraExclusions
        '
        Me.fraExclusions.Controls.Add(Me.tlpExclusions)
        Me.fraExclusions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraExclusions.Location = New System.Drawing.Point(3, 35)
        Me.fraExclusions.Name = "fraExclusions"
        Me.fraExclusions.Size = New System.Drawing.Size(400, 57)
        Me.fraExclusions.TabIndex = 0
        Me.fraExclusions.TabStop = False
        Me.fraExclusions.Text = "Exclusions"
        '
        'tlpExclusions
        '
        Me.tlpExclusions.ColumnCount = 3
        Me.tlpExclusions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpExclusions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpExclusions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpExclusions.Controls.Add(Me.pnlCoFire, 0, 0)
        Me.tlpExclusions.Controls.Add(Me.pnlRamping, 1, 0)
        Me.tlpExclusions.Controls.Add(Me.pnlLowLoad, 2, 0)
        Me.tlpExclusions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpExclusions.Location = New System.Drawing.Point(3, 16)
        Me.tlpExclusions.Name = "tlpExclusions"
        Me.tlpExclusions.RowCount = 1
        Me.tlpExclusions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpExclusions.Size = New System.Drawing.Size(394, 38)
        Me.tlpExclusions.TabIndex = 2
        '
        'pnlCoFire
        '
        Me.pnlCoFire.Controls.Add(Me.txtCoFire)
        Me.pnlCoFire.Controls.Add(Me.lblCoFire)
        Me.pnlCoFire.Location = New System.Drawing.Point(0, 0)
        Me.pnlCoFire.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlCoFire.Name = "pnlCoFire"
        Me.pnlCoFire.Size = New System.Drawing.Size(131, 38)
        Me.pnlCoFire.TabIndex = 0
        '
        'txtCoFire
        '
        Me.txtCoFire.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCoFire.Location = New System.Drawing.Point(65, 5)
        Me.txtCoFire.Name = "txtCoFire"
        Me.txtCoFire.Size = New System.Drawing.Size(63, 20)
        Me.txtCoFire.TabIndex = 2
        '
        'lblCoFire
        '
        Me.lblCoFire.AutoSize = True
        Me.lblCoFire.Location = New System.Drawing.Point(3, 8)
        Me.lblCoFire.Name = "lblCoFire"
        Me.lblCoFire.Size = New System.Drawing.Size(37, 13)
        Me.lblCoFire.TabIndex = 1
        Me.lblCoFire.Text = "Cofire:"
        '
        'pnlRamping
        '
        Me.pnlRamping.Controls.Add(Me.txtRamping)
        Me.pnlRamping.Controls.Add(Me.lblRamping)
        Me.pnlRamping.Location = New System.Drawing.Point(131, 0)
        Me.pnlRamping.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlRamping.Name = "pnlRamping"
        Me.pnlRamping.Size = New System.Drawing.Size(131, 38)
        Me.pnlRamping.TabIndex = 1
        '
        'txtRamping
        '
        Me.txtRamping.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRamping.Location = New System.Drawing.Point(65, 5)
        Me.txtRamping.Name = "txtRamping"
        Me.txtRamping.Size = New System.Drawing.Size(63, 20)
        Me.txtRamping.TabIndex = 2
        '
        'lblRamping
        '
        Me.lblRamping.AutoSize = True
        Me.lblRamping.Location = New System.Drawing.Point(3, 8)
        Me.lblRamping.Name = "lblRamping"
        Me.lblRamping.Size = New System.Drawing.Size(52, 13)
        Me.lblRamping.TabIndex = 1
        Me.lblRamping.Text = "Ramping:"
        '
        'pnlLowLoad
        '
        Me.pnlLowLoad.Controls.Add(Me.txtLowLoad)
        Me.pnlLowLoad.Controls.Add(Me.lblLowLoad)
        Me.pnlLowLoad.Location = New System.Drawing.Point(262, 0)
        Me.pnlLowLoad.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlLowLoad.Name = "pnlLowLoad"
        Me.pnlLowLoad.Size = New System.Drawing.Size(132, 38)
        Me.pnlLowLoad.TabIndex = 2
        '
        'txtLowLoad
        '
        Me.txtLowLoad.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowLoad.Location = New System.Drawing.Point(66, 5)
        Me.txtLowLoad.Name = "txtLowLoad"
        Me.txtLowLoad.Size = New System.Drawing.Size(63, 20)
        Me.txtLowLoad.TabIndex = 2
        '
        'lblLowLoad
        '
        Me.lblLowLoad.AutoSize = True
        Me.lblLowLoad.Location = New System.Drawing.Point(3, 8)
        Me.lblLowLoad.Name = "lblLowLoad"
        Me.lblLowLoad.Size = New System.Drawing.Size(57, 13)
        Me.lblLowLoad.TabIndex = 1
        Me.lblLowLoad.Text = "Low Load:"
        '
        'tlpDataTop
        '
        Me.tlpDataTop.ColumnCount = 3
        Me.tlpDataTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33233!))
        Me.tlpDataTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33233!))
        Me.tlpDataTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33533!))
        Me.tlpDataTop.Controls.Add(Me.pnlTestBasis, 0, 0)
        Me.tlpDataTop.Controls.Add(Me.pnlAvgDiff, 1, 0)
        Me.tlpDataTop.Controls.Add(Me.pnlHoursUsed, 2, 0)
        Me.tlpDataTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpDataTop.Location = New System.Drawing.Point(3, 3)
        Me.tlpDataTop.Name = "tlpDataTop"
        Me.tlpDataTop.RowCount = 1
        Me.tlpDataTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDataTop.Size = New System.Drawing.Size(400, 26)
        Me.tlpDataTop.TabIndex = 1
        '
        'pnlTestBasis
        '
        Me.pnlTestBasis.Controls.Add(Me.cmbBasis)
        Me.pnlTestBasis.Controls.Add(Me.lblTestBasis)
        Me.pnlTestBasis.Location = New System.Drawing.Point(0, 0)
        Me.pnlTestBasis.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTestBasis.Name = "pnlTestBasis"
        Me.pnlTestBasis.Size = New System.Drawing.Size(133, 26)
        Me.pnlTestBasis.TabIndex = 0
        '
        'cmbBasis
        '
        Me.cmbBasis.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbBasis.FormattingEnabled = True
        Me.cmbBasis.Location = New System.Drawing.Point(68, 3)
        Me.cmbBasis.Name = "cmbBasis"
        Me.cmbBasis.Size = New System.Drawing.Size(63, 21)
        Me.cmbBasis.TabIndex = 4
        '
        'lblTestBasis
        '
        Me.lblTestBasis.AutoSize = True
        Me.lblTestBasis.Location = New System.Drawing.Point(3, 7)
        Me.lblTestBasis.Name = "lblTestBasis"
        Me.lblTestBasis.Size = New System.Drawing.Size(59, 13)
        Me.lblTestBasis.TabIndex = 0
        Me.lblTestBasis.Text = "Test Basis:"
        '
        'pnlAvgDiff
        '
        Me.pnlAvgDiff.Controls.Add(Me.txtError)
        Me.pnlAvgDiff.Controls.Add(Me.lblAvgDiff)
        Me.pnlAvgDiff.Location = New System.Drawing.Point(133, 0)
        Me.pnlAvgDiff.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlAvgDiff.Name = "pnlAvgDiff"
        Me.pnlAvgDiff.Size = New System.Drawing.Size(133, 26)
        Me.pnlAvgDiff.TabIndex = 1
        '
        'txtError
        '
        Me.txtError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtError.Location = New System.Drawing.Point(66, 3)
        Me.txtError.Name = "txtError"
        Me.txtError.Size = New System.Drawing.Size(63, 20)
        Me.txtError.TabIndex = 2
        '
        'lblAvgDiff
        '
        Me.lblAvgDiff.AutoSize = True
        Me.lblAvgDiff.Location = New System.Drawing.Point(3, 6)
        Me.lblAvgDiff.Name = "lblAvgDiff"
        Me.lblAvgDiff.Size = New System.Drawing.Size(59, 13)
        Me.lblAvgDiff.TabIndex = 1
        Me.lblAvgDiff.Text = "Difference:"
        '
        'pnlHoursUsed
        '
        Me.pnlHoursUsed.Controls.Add(Me.txtHoursUsed)
        Me.pnlHoursUsed.Controls.Add(Me.lblHoursUsed)
        Me.pnlHoursUsed.Location = New System.Drawing.Point(266, 0)
        Me.pnlHoursUsed.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlHoursUsed.Name = "pnlHoursUsed"
        Me.pnlHoursUsed.Size = New System.Drawing.Size(134, 26)
        Me.pnlHoursUsed.TabIndex = 2
        '
        'txtHoursUsed
        '
        Me.txtHoursUsed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHoursUsed.Location = New System.Drawing.Point(68, 4)
        Me.txtHoursUsed.Name = "txtHoursUsed"
        Me.txtHoursUsed.Size = New System.Drawing.Size(63, 20)
        Me.txtHoursUsed.TabIndex = 2
        '
        'lblHoursUsed
        '
        Me.lblHoursUsed.AutoSize = True
        Me.lblHoursUsed.Location = New System.Drawing.Point(2, 7)
        Me.lblHoursUsed.Name = "lblHoursUsed"
        Me.lblHoursUsed.Size = New System.Drawing.Size(66, 13)
        Me.lblHoursUsed.TabIndex = 1
        Me.lblHoursUsed.Text = "Hours Used:"
        '
        'FFTLCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.fraFFTL)
        Me.Name = "FFTLCheck"
        Me.Size = New System.Drawing.Size(428, 304)
        Me.fraFFTL.ResumeLayout(False)
        Me.tlpFFTL.ResumeLayout(False)
        Me.fraSummary.ResumeLayout(False)
        Me.tlpSummary.ResumeLayout(False)
        Me.tlpSummaryTop.ResumeLayout(False)
        Me.pnlSummaryLeft.ResumeLayout(False)
        Me.pnlSummaryLeft.PerformLayout()
        Me.pnlSummaryRight.ResumeLayout(False)
        Me.pnlSummaryRight.PerformLayout()
        Me.pnlSummaryBottom.ResumeLayout(False)
        Me.pnlSummaryBottom.PerformLayout()
        Me.fraCheckData.ResumeLayout(False)
        Me.tlpCheckData.ResumeLayout(False)
        Me.fraExclusions.ResumeLayout(False)
        Me.tlpExclusions.ResumeLayout(False)
        Me.pnlCoFire.ResumeLayout(False)
        Me.pnlCoFire.PerformLayout()
        Me.pnlRamping.ResumeLayout(False)
        Me.pnlRamping.PerformLayout()
        Me.pnlLowLoad.ResumeLayout(False)
        Me.pnlLowLoad.PerformLayout()
        Me.tlpDataTop.ResumeLayout(False)
        Me.pnlTestBasis.ResumeLayout(False)
        Me.pnlTestBasis.PerformLayout()
        Me.pnlAvgDiff.ResumeLayout(False)
        Me.pnlAvgDiff.PerformLayout()
        Me.pnlHoursUsed.ResumeLayout(False)
        Me.pnlHoursUsed.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraFFTL As System.Windows.Forms.GroupBox
    Friend WithEvents tlpFFTL As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents fraSummary As System.Windows.Forms.GroupBox
    Friend WithEvents tlpSummary As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpSummaryTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlSummaryLeft As System.Windows.Forms.Panel
    Friend WithEvents txtYear As System.Windows.Forms.TextBox
    Friend WithEvents txtTestNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtUSP As System.Windows.Forms.TextBox
    Friend WithEvents lblYear As System.Windows.Forms.Label
    Friend WithEvents lblTestNumber As System.Windows.Forms.Label
    Friend WithEvents lblUSP As System.Windows.Forms.Label
    Friend WithEvents pnlSummaryRight As System.Windows.Forms.Panel
    Friend WithEvents cmbTestResult As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTestReason As System.Windows.Forms.ComboBox
    Friend WithEvents txtQuarter As System.Windows.Forms.TextBox
    Friend WithEvents txtMID As System.Windows.Forms.TextBox
    Friend WithEvents lblQuarter As System.Windows.Forms.Label
    Friend WithEvents lblTestResult As System.Windows.Forms.Label
    Friend WithEvents lblTestReason As System.Windows.Forms.Label
    Friend WithEvents lblMID As System.Windows.Forms.Label
    Friend WithEvents pnlSummaryBottom As System.Windows.Forms.Panel
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents fraCheckData As System.Windows.Forms.GroupBox
    Friend WithEvents tlpCheckData As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents fraExclusions As System.Windows.Forms.GroupBox
    Friend WithEvents tlpExclusions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpDataTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlCoFire As System.Windows.Forms.Panel
    Friend WithEvents pnlRamping As System.Windows.Forms.Panel
    Friend WithEvents pnlLowLoad As System.Windows.Forms.Panel
    Friend WithEvents pnlTestBasis As System.Windows.Forms.Panel
    Friend WithEvents pnlAvgDiff As System.Windows.Forms.Panel
    Friend WithEvents pnlHoursUsed As System.Windows.Forms.Panel
    Friend WithEvents lblCoFire As System.Windows.Forms.Label
    Friend WithEvents lblRamping As System.Windows.Forms.Label
    Friend WithEvents lblLowLoad As System.Windows.Forms.Label
    Friend WithEvents lblTestBasis As System.Windows.Forms.Label
    Friend WithEvents lblAvgDiff As System.Windows.Forms.Label
    Friend WithEvents lblHoursUsed As System.Windows.Forms.Label
    Friend WithEvents txtCoFire As System.Windows.Forms.TextBox
    Friend WithEvents txtRamping As System.Windows.Forms.TextBox
    Friend WithEvents txtLowLoad As System.Windows.Forms.TextBox
    Friend WithEvents txtError As System.Windows.Forms.TextBox
    Friend WithEvents txtHoursUsed As System.Windows.Forms.TextBox
    Friend WithEvents cmbBasis As System.Windows.Forms.ComboBox

End Class
End Namespace
