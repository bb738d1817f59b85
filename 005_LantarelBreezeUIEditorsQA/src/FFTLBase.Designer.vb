Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FFTLBase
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FFTLBase))
        Me.fraFFTL = New System.Windows.Forms.GroupBox
        Me.tlpFFTL = New System.Windows.Forms.TableLayoutPanel
        Me.fraSummary = New System.Windows.Forms.GroupBox
        Me.tlpSummary = New System.Windows.Forms.TableLayoutPanel
        Me.pnlSummaryBottom = New System.Windows.Forms.Panel
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.lblComment = New System.Windows.Forms.Label
        Me.tlpSummaryTop = New System.Windows.Forms.TableLayoutPanel
        Me.pnlSummaryLeft = New System.Windows.Forms.Panel
        Me.txtTestStart = New System.Windows.Forms.TextBox
        Me.lblTestStart = New System.Windows.Forms.Label
        Me.txtTestNumber = New System.Windows.Forms.TextBox
        Me.txtUSP = New System.Windows.Forms.TextBox
        Me.lblTestNumber = New System.Windows.Forms.Label
        Me.lblUSP = New System.Windows.Forms.Label
        Me.pnlSummaryRight = New System.Windows.Forms.Panel
        Me.txtTestEnd = New System.Windows.Forms.TextBox
        Me.lblTestEnd = New System.Windows.Forms.Label
        Me.txtMID = New System.Windows.Forms.TextBox
        Me.lblMID = New System.Windows.Forms.Label
        Me.fraBaseData = New System.Windows.Forms.GroupBox
        Me.tlpBaseData = New System.Windows.Forms.TableLayoutPanel
        Me.fraExlusions = New System.Windows.Forms.GroupBox
        Me.tlpExclusions = New System.Windows.Forms.TableLayoutPanel
        Me.pnlLowLoad = New System.Windows.Forms.Panel
        Me.txtLowLoad = New System.Windows.Forms.TextBox
        Me.lblLowLoad = New System.Windows.Forms.Label
        Me.pnlRamping = New System.Windows.Forms.Panel
        Me.txtRamping = New System.Windows.Forms.TextBox
        Me.lblRamping = New System.Windows.Forms.Label
        Me.pnlCoFire = New System.Windows.Forms.Panel
        Me.txtCoFire = New System.Windows.Forms.TextBox
        Me.lblCoFire = New System.Windows.Forms.Label
        Me.tlpDataTop = New System.Windows.Forms.TableLayoutPanel
        Me.pnlDataTopLeft = New System.Windows.Forms.Panel
        Me.txtBaselineFTLRatio = New System.Windows.Forms.TextBox
        Me.txtFuel = New System.Windows.Forms.TextBox
        Me.txtLoad = New System.Windows.Forms.TextBox
        Me.txtAccuracyID = New System.Windows.Forms.TextBox
        Me.cmbFuelUOM = New System.Windows.Forms.ComboBox
        Me.lblBaselineFTLRatio = New System.Windows.Forms.Label
        Me.lblFuelUOM = New System.Windows.Forms.Label
        Me.lblFuel = New System.Windows.Forms.Label
        Me.lblLoad = New System.Windows.Forms.Label
        Me.lblAccuracyID = New System.Windows.Forms.Label
        Me.pnlDataTopRight = New System.Windows.Forms.Panel
        Me.txtBaselineGHR = New System.Windows.Forms.TextBox
        Me.txtHeatRate = New System.Windows.Forms.TextBox
        Me.txtPEIID = New System.Windows.Forms.TextBox
        Me.cmbHeatRateUOM = New System.Windows.Forms.ComboBox
        Me.lblBaselineGHR = New System.Windows.Forms.Label
        Me.lblHeatRateUOM = New System.Windows.Forms.Label
        Me.lblHeatRate = New System.Windows.Forms.Label
        Me.lblPEIID = New System.Windows.Forms.Label
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.fraFFTL.SuspendLayout()
        Me.tlpFFTL.SuspendLayout()
        Me.fraSummary.SuspendLayout()
        Me.tlpSummary.SuspendLayout()
        Me.pnlSummaryBottom.SuspendLayout()
        Me.tlpSummaryTop.SuspendLayout()
        Me.pnlSummaryLeft.SuspendLayout()
        Me.pnlSummaryRight.SuspendLayout()
        Me.fraBaseData.SuspendLayout()
        Me.tlpBaseData.SuspendLayout()
        Me.fraExlusions.SuspendLayout()
        Me.tlpExclusions.SuspendLayout()
        Me.pnlLowLoad.SuspendLayout()
        Me.pnlRamping.SuspendLayout()
        Me.pnlCoFire.SuspendLayout()
        Me.tlpDataTop.SuspendLayout()
        Me.pnlDataTopLeft.SuspendLayout()
        Me.pnlDataTopRight.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.fraFFTL.Size = New System.Drawing.Size(510, 401)
        Me.fraFFTL.TabIndex = 0
        Me.fraFFTL.TabStop = False
        '
        'tlpFFTL
        '
        Me.tlpFFTL.ColumnCount = 1
        Me.tlpFFTL.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFFTL.Controls.Add(Me.fraSummary, 0, 0)
        Me.tlpFFTL.Controls.Add(Me.fraBaseData, 0, 1)
        Me.tlpFFTL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFFTL.Location = New System.Drawing.Point(2, 15)
        Me.tlpFFTL.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpFFTL.Name = "tlpFFTL"
        Me.tlpFFTL.Padding = New System.Windows.Forms.Padding(3)
        Me.tlpFFTL.RowCount = 2
        Me.tlpFFTL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 37.73585!))
        Me.tlpFFTL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 62.26415!))
        Me.tlpFFTL.Size = New System.Drawing.Size(506, 384)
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
        Me.fraSummary.Size = New System.Drawing.Size(494, 142)
        Me.fraSummary.TabIndex = 0
        Me.fraSummary.TabStop = False
        Me.fraSummary.Text = "Summary"
        '
        'tlpSummary
        '
        Me.tlpSummary.ColumnCount = 1
        Me.tlpSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSummary.Controls.Add(Me.pnlSummaryBottom, 0, 1)
        Me.tlpSummary.Controls.Add(Me.tlpSummaryTop, 0, 0)
        Me.tlpSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSummary.Location = New System.Drawing.Point(2, 15)
        Me.tlpSummary.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpSummary.Name = "tlpSummary"
        Me.tlpSummary.Padding = New System.Windows.Forms.Padding(2)
        Me.tlpSummary.RowCount = 2
        Me.tlpSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 78.0!))
        Me.tlpSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSummary.Size = New System.Drawing.Size(490, 125)
        Me.tlpSummary.TabIndex = 0
        '
        'pnlSummaryBottom
        '
        Me.pnlSummaryBottom.Controls.Add(Me.txtComment)
        Me.pnlSummaryBottom.Controls.Add(Me.lblComment)
        Me.pnlSummaryBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummaryBottom.Location = New System.Drawing.Point(2, 80)
        Me.pnlSummaryBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummaryBottom.Name = "pnlSummaryBottom"
        Me.pnlSummaryBottom.Size = New System.Drawing.Size(486, 43)
        Me.pnlSummaryBottom.TabIndex = 2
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
        Me.txtComment.Size = New System.Drawing.Size(420, 34)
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
        Me.tlpSummaryTop.Size = New System.Drawing.Size(486, 78)
        Me.tlpSummaryTop.TabIndex = 0
        '
        'pnlSummaryLeft
        '
        Me.pnlSummaryLeft.Controls.Add(Me.txtTestStart)
        Me.pnlSummaryLeft.Controls.Add(Me.lblTestStart)
        Me.pnlSummaryLeft.Controls.Add(Me.txtTestNumber)
        Me.pnlSummaryLeft.Controls.Add(Me.txtUSP)
        Me.pnlSummaryLeft.Controls.Add(Me.lblTestNumber)
        Me.pnlSummaryLeft.Controls.Add(Me.lblUSP)
        Me.pnlSummaryLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummaryLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlSummaryLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummaryLeft.Name = "pnlSummaryLeft"
        Me.pnlSummaryLeft.Size = New System.Drawing.Size(243, 78)
        Me.pnlSummaryLeft.TabIndex = 0
        '
        'txtTestStart
        '
        Me.txtTestStart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestStart.Location = New System.Drawing.Point(84, 51)
        Me.txtTestStart.Name = "txtTestStart"
        Me.txtTestStart.Size = New System.Drawing.Size(150, 20)
        Me.txtTestStart.TabIndex = 12
        '
        'lblTestStart
        '
        Me.lblTestStart.AutoSize = True
        Me.lblTestStart.Location = New System.Drawing.Point(3, 54)
        Me.lblTestStart.Name = "lblTestStart"
        Me.lblTestStart.Size = New System.Drawing.Size(75, 13)
        Me.lblTestStart.TabIndex = 11
        Me.lblTestStart.Text = "Baseline Start:"
        '
        'txtTestNumber
        '
        Me.txtTestNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestNumber.Location = New System.Drawing.Point(84, 28)
        Me.txtTestNumber.Name = "txtTestNumber"
        Me.txtTestNumber.Size = New System.Drawing.Size(150, 20)
        Me.txtTestNumber.TabIndex = 10
        '
        'txtUSP
        '
        Me.txtUSP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUSP.Location = New System.Drawing.Point(84, 6)
        Me.txtUSP.Name = "txtUSP"
        Me.txtUSP.ReadOnly = True
        Me.txtUSP.Size = New System.Drawing.Size(150, 20)
        Me.txtUSP.TabIndex = 9
        '
        'lblTestNumber
        '
        Me.lblTestNumber.AutoSize = True
        Me.lblTestNumber.Location = New System.Drawing.Point(3, 31)
        Me.lblTestNumber.Name = "lblTestNumber"
        Me.lblTestNumber.Size = New System.Drawing.Size(71, 13)
        Me.lblTestNumber.TabIndex = 8
        Me.lblTestNumber.Text = "Test Number:"
        '
        'lblUSP
        '
        Me.lblUSP.AutoSize = True
        Me.lblUSP.Location = New System.Drawing.Point(3, 9)
        Me.lblUSP.Name = "lblUSP"
        Me.lblUSP.Size = New System.Drawing.Size(69, 13)
        Me.lblUSP.TabIndex = 7
        Me.lblUSP.Text = "Unit/Pipe ID:"
        '
        'pnlSummaryRight
        '
        Me.pnlSummaryRight.Controls.Add(Me.txtTestEnd)
        Me.pnlSummaryRight.Controls.Add(Me.lblTestEnd)
        Me.pnlSummaryRight.Controls.Add(Me.txtMID)
        Me.pnlSummaryRight.Controls.Add(Me.lblMID)
        Me.pnlSummaryRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummaryRight.Location = New System.Drawing.Point(243, 0)
        Me.pnlSummaryRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummaryRight.Name = "pnlSummaryRight"
        Me.pnlSummaryRight.Size = New System.Drawing.Size(243, 78)
        Me.pnlSummaryRight.TabIndex = 1
        '
        'txtTestEnd
        '
        Me.txtTestEnd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestEnd.Location = New System.Drawing.Point(82, 51)
        Me.txtTestEnd.Name = "txtTestEnd"
        Me.txtTestEnd.Size = New System.Drawing.Size(152, 20)
        Me.txtTestEnd.TabIndex = 8
        '
        'lblTestEnd
        '
        Me.lblTestEnd.AutoSize = True
        Me.lblTestEnd.Location = New System.Drawing.Point(3, 54)
        Me.lblTestEnd.Name = "lblTestEnd"
        Me.lblTestEnd.Size = New System.Drawing.Size(80, 13)
        Me.lblTestEnd.TabIndex = 7
        Me.lblTestEnd.Text = "Baseline Finish:"
        '
        'txtMID
        '
        Me.txtMID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMID.Location = New System.Drawing.Point(82, 6)
        Me.txtMID.Name = "txtMID"
        Me.txtMID.ReadOnly = True
        Me.txtMID.Size = New System.Drawing.Size(152, 20)
        Me.txtMID.TabIndex = 6
        '
        'lblMID
        '
        Me.lblMID.AutoSize = True
        Me.lblMID.Location = New System.Drawing.Point(3, 9)
        Me.lblMID.Name = "lblMID"
        Me.lblMID.Size = New System.Drawing.Size(58, 13)
        Me.lblMID.TabIndex = 5
        Me.lblMID.Text = "System ID:"
        '
        'fraBaseData
        '
        Me.fraBaseData.Controls.Add(Me.tlpBaseData)
        Me.fraBaseData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraBaseData.Location = New System.Drawing.Point(6, 148)
        Me.fraBaseData.Name = "fraBaseData"
        Me.fraBaseData.Size = New System.Drawing.Size(494, 230)
        Me.fraBaseData.TabIndex = 1
        Me.fraBaseData.TabStop = False
        Me.fraBaseData.Text = "Baseline"
        '
        'tlpBaseData
        '
        Me.tlpBaseData.ColumnCount = 1
        Me.tlpBaseData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBaseData.Controls.Add(Me.fraExlusions, 0, 1)
        Me.tlpBaseData.Controls.Add(Me.tlpDataTop, 0, 0)
        Me.tlpBaseData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBaseData.Location = New System.Drawing.Point(3, 16)
        Me.tlpBaseData.Name = "tlpBaseData"
        Me.tlpBaseData.RowCount = 2
        Me.tlpBaseData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 127.0!))
        Me.tlpBaseData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBaseData.Size = New System.Drawing.Size(488, 211)
        Me.tlpBaseData.TabIndex = 1
        '
        'fraExlusions
        '
        Me.fraExlusions.Controls.Add(Me.tlpExclusions)
        Me.fraExlusions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraExlusions.Location = New System.Drawing.Point(3, 130)
        Me.fraExlusions.Name = "fraExlusions"
        Me.fraExlusions.Size = New System.Drawing.Size(482, 78)
        Me.fraExlusions.TabIndex = 0
        Me.fraExlusions.TabStop = False
        Me.fraExlusions.Text = "Exclusions"
        '
        'tlpExclusions
        '
        Me.tlpExclusions.ColumnCount = 3
        Me.tlpExclusions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpExclusions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpExclusions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpExclusions.Controls.Add(Me.pnlLowLoad, 2, 0)
        Me.tlpExclusions.Controls.Add(Me.pnlRamping, 1, 0)
        Me.tlpExclusions.Controls.Add(Me.pnlCoFire, 0, 0)
        Me.tlpExclusions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpExclusions.Location = New System.Drawing.Point(3, 16)
        Me.tlpExclusions.Name = "tlpExclusions"
        Me.tlpExclusions.RowCount = 1
        Me.tlpExclusions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpExclusions.Size = New System.Drawing.Size(476, 59)
        Me.tlpExclusions.TabIndex = 0
        '
        'pnlLowLoad
        '
        Me.pnlLowLoad.Controls.Add(Me.txtLowLoad)
        Me.pnlLowLoad.Controls.Add(Me.lblLowLoad)
        Me.pnlLowLoad.Location = New System.Drawing.Point(316, 0)
        Me.pnlLowLoad.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlLowLoad.Name = "pnlLowLoad"
        Me.pnlLowLoad.Size = New System.Drawing.Size(132, 38)
        Me.pnlLowLoad.TabIndex = 3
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
        'pnlRamping
        '
        Me.pnlRamping.Controls.Add(Me.txtRamping)
        Me.pnlRamping.Controls.Add(Me.lblRamping)
        Me.pnlRamping.Location = New System.Drawing.Point(158, 0)
        Me.pnlRamping.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlRamping.Name = "pnlRamping"
        Me.pnlRamping.Size = New System.Drawing.Size(131, 38)
        Me.pnlRamping.TabIndex = 2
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
        'pnlCoFire
        '
        Me.pnlCoFire.Controls.Add(Me.txtCoFire)
        Me.pnlCoFire.Controls.Add(Me.lblCoFire)
        Me.pnlCoFire.Location = New System.Drawing.Point(0, 0)
        Me.pnlCoFire.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlCoFire.Name = "pnlCoFire"
        Me.pnlCoFire.Size = New System.Drawing.Size(131, 38)
        Me.pnlCoFire.TabIndex = 1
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
        'tlpDataTop
        '
        Me.tlpDataTop.ColumnCount = 2
        Me.tlpDataTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpDataTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpDataTop.Controls.Add(Me.pnlDataTopLeft, 0, 0)
        Me.tlpDataTop.Controls.Add(Me.pnlDataTopRight, 1, 0)
        Me.tlpDataTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpDataTop.Location = New System.Drawing.Point(3, 3)
        Me.tlpDataTop.Name = "tlpDataTop"
        Me.tlpDataTop.RowCount = 1
        Me.tlpDataTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpDataTop.Size = New System.Drawing.Size(482, 121)
        Me.tlpDataTop.TabIndex = 1
        '
        'pnlDataTopLeft
        '
        Me.pnlDataTopLeft.Controls.Add(Me.txtBaselineFTLRatio)
        Me.pnlDataTopLeft.Controls.Add(Me.txtFuel)
        Me.pnlDataTopLeft.Controls.Add(Me.txtLoad)
        Me.pnlDataTopLeft.Controls.Add(Me.txtAccuracyID)
        Me.pnlDataTopLeft.Controls.Add(Me.cmbFuelUOM)
        Me.pnlDataTopLeft.Controls.Add(Me.lblBaselineFTLRatio)
        Me.pnlDataTopLeft.Controls.Add(Me.lblFuelUOM)
        Me.pnlDataTopLeft.Controls.Add(Me.lblFuel)
        Me.pnlDataTopLeft.Controls.Add(Me.lblLoad)
        Me.pnlDataTopLeft.Controls.Add(Me.lblAccuracyID)
        Me.pnlDataTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlDataTopLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlDataTopLeft.Name = "pnlDataTopLeft"
        Me.pnlDataTopLeft.Size = New System.Drawing.Size(241, 121)
        Me.pnlDataTopLeft.TabIndex = 0
        '
        'txtBaselineFTLRatio
        '
        Me.txtBaselineFTLRatio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBaselineFTLRatio.Location = New System.Drawing.Point(108, 70)
        Me.txtBaselineFTLRatio.Name = "txtBaselineFTLRatio"
        Me.txtBaselineFTLRatio.Size = New System.Drawing.Size(130, 20)
        Me.txtBaselineFTLRatio.TabIndex = 9
        '
        'txtFuel
        '
        Me.txtFuel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFuel.Location = New System.Drawing.Point(108, 48)
        Me.txtFuel.Name = "txtFuel"
        Me.txtFuel.Size = New System.Drawing.Size(130, 20)
        Me.txtFuel.TabIndex = 8
        '
        'txtLoad
        '
        Me.txtLoad.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoad.Location = New System.Drawing.Point(108, 26)
        Me.txtLoad.Name = "txtLoad"
        Me.txtLoad.Size = New System.Drawing.Size(130, 20)
        Me.txtLoad.TabIndex = 7
        '
        'txtAccuracyID
        '
        Me.txtAccuracyID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAccuracyID.Location = New System.Drawing.Point(108, 3)
        Me.txtAccuracyID.Name = "txtAccuracyID"
        Me.txtAccuracyID.Size = New System.Drawing.Size(130, 20)
        Me.txtAccuracyID.TabIndex = 6
        '
        'cmbFuelUOM
        '
        Me.cmbFuelUOM.FormattingEnabled = True
        Me.cmbFuelUOM.Location = New System.Drawing.Point(108, 96)
        Me.cmbFuelUOM.Name = "cmbFuelUOM"
        Me.cmbFuelUOM.Size = New System.Drawing.Size(64, 21)
        Me.cmbFuelUOM.TabIndex = 5
        '
        'lblBaselineFTLRatio
        '
        Me.lblBaselineFTLRatio.AutoSize = True
        Me.lblBaselineFTLRatio.Location = New System.Drawing.Point(1, 73)
        Me.lblBaselineFTLRatio.Name = "lblBaselineFTLRatio"
        Me.lblBaselineFTLRatio.Size = New System.Drawing.Size(106, 13)
        Me.lblBaselineFTLRatio.TabIndex = 4
        Me.lblBaselineFTLRatio.Text = "Baseline FFTL Ratio:"
        '
        'lblFuelUOM
        '
        Me.lblFuelUOM.AutoSize = True
        Me.lblFuelUOM.Location = New System.Drawing.Point(1, 99)
        Me.lblFuelUOM.Name = "lblFuelUOM"
        Me.lblFuelUOM.Size = New System.Drawing.Size(106, 13)
        Me.lblFuelUOM.TabIndex = 3
        Me.lblFuelUOM.Text = "Baseline FFTL UOM:"
        '
        'lblFuel
        '
        Me.lblFuel.AutoSize = True
        Me.lblFuel.Location = New System.Drawing.Point(1, 51)
        Me.lblFuel.Name = "lblFuel"
        Me.lblFuel.Size = New System.Drawing.Size(52, 13)
        Me.lblFuel.TabIndex = 2
        Me.lblFuel.Text = "Fuel Avg:"
        '
        'lblLoad
        '
        Me.lblLoad.AutoSize = True
        Me.lblLoad.Location = New System.Drawing.Point(1, 29)
        Me.lblLoad.Name = "lblLoad"
        Me.lblLoad.Size = New System.Drawing.Size(56, 13)
        Me.lblLoad.TabIndex = 1
        Me.lblLoad.Text = "Load Avg:"
        '
        'lblAccuracyID
        '
        Me.lblAccuracyID.AutoSize = True
        Me.lblAccuracyID.Location = New System.Drawing.Point(1, 6)
        Me.lblAccuracyID.Name = "lblAccuracyID"
        Me.lblAccuracyID.Size = New System.Drawing.Size(93, 13)
        Me.lblAccuracyID.TabIndex = 0
        Me.lblAccuracyID.Text = "Accuracy Test ID:"
        '
        'pnlDataTopRight
        '
        Me.pnlDataTopRight.Controls.Add(Me.txtBaselineGHR)
        Me.pnlDataTopRight.Controls.Add(Me.txtHeatRate)
        Me.pnlDataTopRight.Controls.Add(Me.txtPEIID)
        Me.pnlDataTopRight.Controls.Add(Me.cmbHeatRateUOM)
        Me.pnlDataTopRight.Controls.Add(Me.lblBaselineGHR)
        Me.pnlDataTopRight.Controls.Add(Me.lblHeatRateUOM)
        Me.pnlDataTopRight.Controls.Add(Me.lblHeatRate)
        Me.pnlDataTopRight.Controls.Add(Me.lblPEIID)
        Me.pnlDataTopRight.Location = New System.Drawing.Point(241, 0)
        Me.pnlDataTopRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlDataTopRight.Name = "pnlDataTopRight"
        Me.pnlDataTopRight.Size = New System.Drawing.Size(241, 121)
        Me.pnlDataTopRight.TabIndex = 1
        '
        'txtBaselineGHR
        '
        Me.txtBaselineGHR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBaselineGHR.Location = New System.Drawing.Point(112, 70)
        Me.txtBaselineGHR.Name = "txtBaselineGHR"
        Me.txtBaselineGHR.Size = New System.Drawing.Size(126, 20)
        Me.txtBaselineGHR.TabIndex = 10
        '
        'txtHeatRate
        '
        Me.txtHeatRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHeatRate.Location = New System.Drawing.Point(112, 48)
        Me.txtHeatRate.Name = "txtHeatRate"
        Me.txtHeatRate.Size = New System.Drawing.Size(126, 20)
        Me.txtHeatRate.TabIndex = 9
        '
        'txtPEIID
        '
        Me.txtPEIID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPEIID.Location = New System.Drawing.Point(112, 3)
        Me.txtPEIID.Name = "txtPEIID"
        Me.txtPEIID.Size = New System.Drawing.Size(126, 20)
        Me.txtPEIID.TabIndex = 8
        '
        'cmbHeatRateUOM
        '
        Me.cmbHeatRateUOM.FormattingEnabled = True
        Me.cmbHeatRateUOM.Location = New System.Drawing.Point(112, 96)
        Me.cmbHeatRateUOM.Name = "cmbHeatRateUOM"
        Me.cmbHeatRateUOM.Size = New System.Drawing.Size(64, 21)
        Me.cmbHeatRateUOM.TabIndex = 7
        '
        'lblBaselineGHR
        '
        Me.lblBaselineGHR.AutoSize = True
        Me.lblBaselineGHR.Location = New System.Drawing.Point(3, 73)
        Me.lblBaselineGHR.Name = "lblBaselineGHR"
        Me.lblBaselineGHR.Size = New System.Drawing.Size(77, 13)
        Me.lblBaselineGHR.TabIndex = 6
        Me.lblBaselineGHR.Text = "Baseline GHR:"
        '
        'lblHeatRateUOM
        '
        Me.lblHeatRateUOM.AutoSize = True
        Me.lblHeatRateUOM.Location = New System.Drawing.Point(3, 99)
        Me.lblHeatRateUOM.Name = "lblHeatRateUOM"
        Me.lblHeatRateUOM.Size = New System.Drawing.Size(105, 13)
        Me.lblHeatRateUOM.TabIndex = 5
        Me.lblHeatRateUOM.Text = "Baseline GHR UOM:"
        '
        'lblHeatRate
        '
        Me.lblHeatRate.AutoSize = True
        Me.lblHeatRate.Location = New System.Drawing.Point(3, 54)
        Me.lblHeatRate.Name = "lblHeatRate"
        Me.lblHeatRate.Size = New System.Drawing.Size(81, 13)
        Me.lblHeatRate.TabIndex = 4
        Me.lblHeatRate.Text = "Heat Rate Avg:"
        '
        'lblPEIID
        '
        Me.lblPEIID.AutoSize = True
        Me.lblPEIID.Location = New System.Drawing.Point(3, 6)
        Me.lblPEIID.Name = "lblPEIID"
        Me.lblPEIID.Size = New System.Drawing.Size(65, 13)
        Me.lblPEIID.TabIndex = 0
        Me.lblPEIID.Text = "PEI Test ID:"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.Icon = CType(resources.GetObject("ErrorProvider1.Icon"), System.Drawing.Icon)
        '
        'FFTLBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.fraFFTL)
        Me.Name = "FFTLBase"
        Me.Size = New System.Drawing.Size(510, 401)
        Me.fraFFTL.ResumeLayout(False)
        Me.tlpFFTL.ResumeLayout(False)
        Me.fraSummary.ResumeLayout(False)
        Me.tlpSummary.ResumeLayout(False)
        Me.pnlSummaryBottom.ResumeLayout(False)
        Me.pnlSummaryBottom.PerformLayout()
        Me.tlpSummaryTop.ResumeLayout(False)
        Me.pnlSummaryLeft.ResumeLayout(False)
        Me.pnlSummaryLeft.PerformLayout()
        Me.pnlSummaryRight.ResumeLayout(False)
        Me.pnlSummaryRight.PerformLayout()
        Me.fraBaseData.ResumeLayout(False)
        Me.tlpBaseData.ResumeLayout(False)
        Me.fraExlusions.ResumeLayout(False)
        Me.tlpExclusions.ResumeLayout(False)
        Me.pnlLowLoad.ResumeLayout(False)
        Me.pnlLowLoad.PerformLayout()
        Me.pnlRamping.ResumeLayout(False)
        Me.pnlRamping.PerformLayout()
        Me.pnlCoFire.ResumeLayout(False)
        Me.pnlCoFire.PerformLayout()
        Me.tlpDataTop.ResumeLayout(False)
        Me.pnlDataTopLeft.ResumeLayout(False)
        Me.pnlDataTopLeft.PerformLayout()
        Me.pnlDataTopRight.ResumeLayout(False)
        Me.pnlDataTopRight.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraFFTL As System.Windows.Forms.GroupBox
    Friend WithEvents tlpFFTL As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents fraSummary As System.Windows.Forms.GroupBox
    Friend WithEvents fraBaseData As System.Windows.Forms.GroupBox
    Friend WithEvents tlpSummary As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpSummaryTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlSummaryLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlSummaryRight As System.Windows.Forms.Panel
    Friend WithEvents tlpBaseData As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents fraExlusions As System.Windows.Forms.GroupBox
    Friend WithEvents tlpExclusions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlCoFire As System.Windows.Forms.Panel
    Friend WithEvents txtCoFire As System.Windows.Forms.TextBox
    Friend WithEvents lblCoFire As System.Windows.Forms.Label
    Friend WithEvents pnlRamping As System.Windows.Forms.Panel
    Friend WithEvents txtRamping As System.Windows.Forms.TextBox
    Friend WithEvents lblRamping As System.Windows.Forms.Label
    Friend WithEvents pnlLowLoad As System.Windows.Forms.Panel
    Friend WithEvents txtLowLoad As System.Windows.Forms.TextBox
    Friend WithEvents lblLowLoad As System.Windows.Forms.Label
    Friend WithEvents pnlSummaryBottom As System.Windows.Forms.Panel
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents tlpDataTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtTestNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtUSP As System.Windows.Forms.TextBox
    Friend WithEvents lblTestNumber As System.Windows.Forms.Label
    Friend WithEvents lblUSP As System.Windows.Forms.Label
    Friend WithEvents txtMID As System.Windows.Forms.TextBox
    Friend WithEvents lblMID As System.Windows.Forms.Label
    Friend WithEvents txtTestStart As System.Windows.Forms.TextBox
    Friend WithEvents lblTestStart As System.Windows.Forms.Label
    Friend WithEvents txtTestEnd As System.Windows.Forms.TextBox
    Friend WithEvents lblTestEnd As System.Windows.Forms.Label
    Friend WithEvents pnlDataTopLeft As System.Windows.Forms.Panel
    Friend WithEvents lblAccuracyID As System.Windows.Forms.Label
    Friend WithEvents pnlDataTopRight As System.Windows.Forms.Panel
    Friend WithEvents lblBaselineFTLRatio As System.Windows.Forms.Label
    Friend WithEvents lblFuelUOM As System.Windows.Forms.Label
    Friend WithEvents lblFuel As System.Windows.Forms.Label
    Friend WithEvents lblLoad As System.Windows.Forms.Label
    Friend WithEvents lblBaselineGHR As System.Windows.Forms.Label
    Friend WithEvents lblHeatRateUOM As System.Windows.Forms.Label
    Friend WithEvents lblHeatRate As System.Windows.Forms.Label
    Friend WithEvents lblPEIID As System.Windows.Forms.Label
    Friend WithEvents txtBaselineFTLRatio As System.Windows.Forms.TextBox
    Friend WithEvents txtFuel As System.Windows.Forms.TextBox
    Friend WithEvents txtLoad As System.Windows.Forms.TextBox
    Friend WithEvents txtAccuracyID As System.Windows.Forms.TextBox
    Friend WithEvents cmbFuelUOM As System.Windows.Forms.ComboBox
    Friend WithEvents txtBaselineGHR As System.Windows.Forms.TextBox
    Friend WithEvents txtHeatRate As System.Windows.Forms.TextBox
    Friend WithEvents txtPEIID As System.Windows.Forms.TextBox
    Friend WithEvents cmbHeatRateUOM As System.Windows.Forms.ComboBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider

End Class
End Namespace
