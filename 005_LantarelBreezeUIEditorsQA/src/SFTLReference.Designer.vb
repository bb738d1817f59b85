Namespace Lantarel.Breeze.UI.Editors.QA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SFTLReference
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
        Me.fraSFTL = New System.Windows.Forms.GroupBox
        Me.tlpSFTL = New System.Windows.Forms.TableLayoutPanel
        Me.fraSummary = New System.Windows.Forms.GroupBox
        Me.tlpSummary = New System.Windows.Forms.TableLayoutPanel
        Me.pnlSummTop = New System.Windows.Forms.Panel
        Me.tlpSummTop = New System.Windows.Forms.TableLayoutPanel
        Me.pnlSummTopLeft = New System.Windows.Forms.Panel
        Me.txtTestNumber = New System.Windows.Forms.TextBox
        Me.txtUSP = New System.Windows.Forms.TextBox
        Me.lblTestNumber = New System.Windows.Forms.Label
        Me.lblUSP = New System.Windows.Forms.Label
        Me.pnlSummTopRight = New System.Windows.Forms.Panel
        Me.txtTestFinish = New System.Windows.Forms.TextBox
        Me.lblTestFinish = New System.Windows.Forms.Label
        Me.txtMID = New System.Windows.Forms.TextBox
        Me.lblMID = New System.Windows.Forms.Label
        Me.pnlSummBottom = New System.Windows.Forms.Panel
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.lblComment = New System.Windows.Forms.Label
        Me.fraRefData = New System.Windows.Forms.GroupBox
        Me.tlpRefData = New System.Windows.Forms.TableLayoutPanel
        Me.pnlRefDataLeft = New System.Windows.Forms.Panel
        Me.chkMSSeperate = New System.Windows.Forms.CheckBox
        Me.lblMSSeperate = New System.Windows.Forms.Label
        Me.txtRefFTLRatio = New System.Windows.Forms.TextBox
        Me.txtFlow = New System.Windows.Forms.TextBox
        Me.lblRefFTLRatio = New System.Windows.Forms.Label
        Me.lblFlow = New System.Windows.Forms.Label
        Me.txtLoad = New System.Windows.Forms.TextBox
        Me.lblLoad = New System.Windows.Forms.Label
        Me.txtRATAID = New System.Windows.Forms.TextBox
        Me.lblRATAID = New System.Windows.Forms.Label
        Me.pnlRefDataRight = New System.Windows.Forms.Panel
        Me.txtRefGHR = New System.Windows.Forms.TextBox
        Me.txtHeatRate = New System.Windows.Forms.TextBox
        Me.lblRefGHR = New System.Windows.Forms.Label
        Me.lblHeatRate = New System.Windows.Forms.Label
        Me.cmbLoadLevel = New System.Windows.Forms.ComboBox
        Me.lblLoadLevel = New System.Windows.Forms.Label
        Me.fraSFTL.SuspendLayout()
        Me.tlpSFTL.SuspendLayout()
        Me.fraSummary.SuspendLayout()
        Me.tlpSummary.SuspendLayout()
        Me.pnlSummTop.SuspendLayout()
        Me.tlpSummTop.SuspendLayout()
        Me.pnlSummTopLeft.SuspendLayout()
        Me.pnlSummTopRight.SuspendLayout()
        Me.pnlSummBottom.SuspendLayout()
        Me.fraRefData.SuspendLayout()
        Me.tlpRefData.SuspendLayout()
        Me.pnlRefDataLeft.SuspendLayout()
        Me.pnlRefDataRight.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraSFTL
        '
        Me.fraSFTL.Controls.Add(Me.tlpSFTL)
        Me.fraSFTL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraSFTL.Location = New System.Drawing.Point(0, 0)
        Me.fraSFTL.Margin = New System.Windows.Forms.Padding(0)
        Me.fraSFTL.Name = "fraSFTL"
        Me.fraSFTL.Size = New System.Drawing.Size(448, 296)
        Me.fraSFTL.TabIndex = 0
        Me.fraSFTL.TabStop = False
        '
        'tlpSFTL
        '
        Me.tlpSFTL.ColumnCount = 1
        Me.tlpSFTL.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSFTL.Controls.Add(Me.fraSummary, 0, 0)
        Me.tlpSFTL.Controls.Add(Me.fraRefData, 0, 1)
        Me.tlpSFTL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSFTL.Location = New System.Drawing.Point(3, 16)
        Me.tlpSFTL.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpSFTL.Name = "tlpSFTL"
        Me.tlpSFTL.RowCount = 2
        Me.tlpSFTL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 45.93496!))
        Me.tlpSFTL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 54.06504!))
        Me.tlpSFTL.Size = New System.Drawing.Size(442, 277)
        Me.tlpSFTL.TabIndex = 0
        '
        'fraSummary
        '
        Me.fraSummary.Controls.Add(Me.tlpSummary)
        Me.fraSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraSummary.Location = New System.Drawing.Point(3, 3)
        Me.fraSummary.Name = "fraSummary"
        Me.fraSummary.Size = New System.Drawing.Size(436, 121)
        Me.fraSummary.TabIndex = 0
        Me.fraSummary.TabStop = False
        Me.fraSummary.Text = "Summary"
        '
        'tlpSummary
        '
        Me.tlpSummary.ColumnCount = 1
        Me.tlpSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSummary.Controls.Add(Me.pnlSummTop, 0, 0)
        Me.tlpSummary.Controls.Add(Me.pnlSummBottom, 0, 1)
        Me.tlpSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSummary.Location = New System.Drawing.Point(3, 16)
        Me.tlpSummary.Name = "tlpSummary"
        Me.tlpSummary.RowCount = 2
        Me.tlpSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 59.0!))
        Me.tlpSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSummary.Size = New System.Drawing.Size(430, 102)
        Me.tlpSummary.TabIndex = 0
        '
        'pnlSummTop
        '
        Me.pnlSummTop.Controls.Add(Me.tlpSummTop)
        Me.pnlSummTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlSummTop.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummTop.Name = "pnlSummTop"
        Me.pnlSummTop.Size = New System.Drawing.Size(430, 59)
        Me.pnlSummTop.TabIndex = 0
        '
        'tlpSummTop
        '
        Me.tlpSummTop.ColumnCount = 2
        Me.tlpSummTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSummTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSummTop.Controls.Add(Me.pnlSummTopLeft, 0, 0)
        Me.tlpSummTop.Controls.Add(Me.pnlSummTopRight, 1, 0)
        Me.tlpSummTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSummTop.Location = New System.Drawing.Point(0, 0)
        Me.tlpSummTop.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpSummTop.Name = "tlpSummTop"
        Me.tlpSummTop.RowCount = 1
        Me.tlpSummTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSummTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSummTop.Size = New System.Drawing.Size(430, 59)
        Me.tlpSummTop.TabIndex = 0
        '
        'pnlSummTopLeft
        '
        Me.pnlSummTopLeft.Controls.Add(Me.txtTestNumber)
        Me.pnlSummTopLeft.Controls.Add(Me.txtUSP)
        Me.pnlSummTopLeft.Controls.Add(Me.lblTestNumber)
        Me.pnlSummTopLeft.Controls.Add(Me.lblUSP)
        Me.pnlSummTopLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlSummTopLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummTopLeft.Name = "pnlSummTopLeft"
        Me.pnlSummTopLeft.Size = New System.Drawing.Size(215, 59)
        Me.pnlSummTopLeft.TabIndex = 0
        '
        'txtTestNumber
        '
        Me.txtTestNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestNumber.Location = New System.Drawing.Point(78, 32)
        Me.txtTestNumber.Name = "txtTestNumber"
        Me.txtTestNumber.Size = New System.Drawing.Size(134, 20)
        Me.txtTestNumber.TabIndex = 16
        '
        'txtUSP
        '
        Me.txtUSP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUSP.Location = New System.Drawing.Point(78, 10)
        Me.txtUSP.Name = "txtUSP"
        Me.txtUSP.ReadOnly = True
        Me.txtUSP.Size = New System.Drawing.Size(134, 20)
        Me.txtUSP.TabIndex = 15
        '
        'lblTestNumber
        '
        Me.lblTestNumber.AutoSize = True
        Me.lblTestNumber.Location = New System.Drawing.Point(3, 35)
        Me.lblTestNumber.Name = "lblTestNumber"
        Me.lblTestNumber.Size = New System.Drawing.Size(71, 13)
        Me.lblTestNumber.TabIndex = 14
        Me.lblTestNumber.Text = "Test Number:"
        '
        'lblUSP
        '
        Me.lblUSP.AutoSize = True
        Me.lblUSP.Location = New System.Drawing.Point(3, 13)
        Me.lblUSP.Name = "lblUSP"
        Me.lblUSP.Size = New System.Drawing.Size(69, 13)
        Me.lblUSP.TabIndex = 13
        Me.lblUSP.Text = "Unit/Pipe ID:"
        '
        'pnlSummTopRight
        '
        Me.pnlSummTopRight.Controls.Add(Me.txtTestFinish)
        Me.pnlSummTopRight.Controls.Add(Me.lblTestFinish)
        Me.pnlSummTopRight.Controls.Add(Me.txtMID)
        Me.pnlSummTopRight.Controls.Add(Me.lblMID)
        Me.pnlSummTopRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummTopRight.Location = New System.Drawing.Point(215, 0)
        Me.pnlSummTopRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummTopRight.Name = "pnlSummTopRight"
        Me.pnlSummTopRight.Size = New System.Drawing.Size(215, 59)
        Me.pnlSummTopRight.TabIndex = 1
        '
        'txtTestFinish
        '
        Me.txtTestFinish.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTestFinish.Location = New System.Drawing.Point(79, 32)
        Me.txtTestFinish.Name = "txtTestFinish"
        Me.txtTestFinish.Size = New System.Drawing.Size(133, 20)
        Me.txtTestFinish.TabIndex = 20
        '
        'lblTestFinish
        '
        Me.lblTestFinish.AutoSize = True
        Me.lblTestFinish.Location = New System.Drawing.Point(3, 35)
        Me.lblTestFinish.Name = "lblTestFinish"
        Me.lblTestFinish.Size = New System.Drawing.Size(69, 13)
        Me.lblTestFinish.TabIndex = 19
        Me.lblTestFinish.Text = "RATA Finish:"
        '
        'txtMID
        '
        Me.txtMID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMID.Location = New System.Drawing.Point(79, 10)
        Me.txtMID.Name = "txtMID"
        Me.txtMID.ReadOnly = True
        Me.txtMID.Size = New System.Drawing.Size(133, 20)
        Me.txtMID.TabIndex = 8
        '
        'lblMID
        '
        Me.lblMID.AutoSize = True
        Me.lblMID.Location = New System.Drawing.Point(3, 13)
        Me.lblMID.Name = "lblMID"
        Me.lblMID.Size = New System.Drawing.Size(58, 13)
        Me.lblMID.TabIndex = 7
        Me.lblMID.Text = "System ID:"
        '
        'pnlSummBottom
        '
        Me.pnlSummBottom.Controls.Add(Me.txtComment)
        Me.pnlSummBottom.Controls.Add(Me.lblComment)
        Me.pnlSummBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummBottom.Location = New System.Drawing.Point(0, 59)
        Me.pnlSummBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSummBottom.Name = "pnlSummBottom"
        Me.pnlSummBottom.Size = New System.Drawing.Size(430, 43)
        Me.pnlSummBottom.TabIndex = 1
        '
        'txtComment
        '
        Me.txtComment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComment.Location = New System.Drawing.Point(63, 3)
        Me.txtComment.MaxLength = 1000
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(364, 37)
        Me.txtComment.TabIndex = 3
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Location = New System.Drawing.Point(3, 6)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(54, 13)
        Me.lblComment.TabIndex = 2
        Me.lblComment.Text = "Comment:"
        '
        'fraRefData
        '
        Me.fraRefData.Controls.Add(Me.tlpRefData)
        Me.fraRefData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraRefData.Location = New System.Drawing.Point(3, 130)
        Me.fraRefData.Name = "fraRefData"
        Me.fraRefData.Size = New System.Drawing.Size(436, 144)
        Me.fraRefData.TabIndex = 1
        Me.fraRefData.TabStop = False
        Me.fraRefData.Text = "Reference"
        '
        'tlpRefData
        '
        Me.tlpRefData.ColumnCount = 2
        Me.tlpRefData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRefData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRefData.Controls.Add(Me.pnlRefDataLeft, 0, 0)
        Me.tlpRefData.Controls.Add(Me.pnlRefDataRight, 1, 0)
        Me.tlpRefData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpRefData.Location = New System.Drawing.Point(3, 16)
        Me.tlpRefData.Name = "tlpRefData"
        Me.tlpRefData.RowCount = 1
        Me.tlpRefData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRefData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpRefData.Size = New System.Drawing.Size(430, 125)
        Me.tlpRefData.TabIndex = 0
        '
        'pnlRefDataLeft
        '
        Me.pnlRefDataLeft.Controls.Add(Me.chkMSSeperate)
        Me.pnlRefDataLeft.Controls.Add(Me.lblMSSeperate)
        Me.pnlRefDataLeft.Controls.Add(Me.txtRefFTLRatio)
        Me.pnlRefDataLeft.Controls.Add(Me.txtFlow)
        Me.pnlRefDataLeft.Controls.Add(Me.lblRefFTLRatio)
        Me.pnlRefDataLeft.Controls.Add(Me.lblFlow)
        Me.pnlRefDataLeft.Controls.Add(Me.txtLoad)
        Me.pnlRefDataLeft.Controls.Add(Me.lblLoad)
        Me.pnlRefDataLeft.Controls.Add(Me.txtRATAID)
        Me.pnlRefDataLeft.Controls.Add(Me.lblRATAID)
        Me.pnlRefDataLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRefDataLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlRefDataLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlRefDataLeft.Name = "pnlRefDataLeft"
        Me.pnlRefDataLeft.Size = New System.Drawing.Size(215, 125)
        Me.pnlRefDataLeft.TabIndex = 0
        '
        'chkMSSeperate
        '
        Me.chkMSSeperate.AutoSize = True
        Me.chkMSSeperate.Location = New System.Drawing.Point(110, 100)
        Me.chkMSSeperate.Name = "chkMSSeperate"
        Me.chkMSSeperate.Size = New System.Drawing.Size(15, 14)
        Me.chkMSSeperate.TabIndex = 16
        Me.chkMSSeperate.ThreeState = True
        Me.chkMSSeperate.UseVisualStyleBackColor = True
        '
        'lblMSSeperate
        '
        Me.lblMSSeperate.AutoSize = True
        Me.lblMSSeperate.Location = New System.Drawing.Point(3, 100)
        Me.lblMSSeperate.Name = "lblMSSeperate"
        Me.lblMSSeperate.Size = New System.Drawing.Size(106, 13)
        Me.lblMSSeperate.TabIndex = 15
        Me.lblMSSeperate.Text = "Seperate Reference:"
        '
        'txtRefFTLRatio
        '
        Me.txtRefFTLRatio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRefFTLRatio.Location = New System.Drawing.Point(110, 72)
        Me.txtRefFTLRatio.Name = "txtRefFTLRatio"
        Me.txtRefFTLRatio.Size = New System.Drawing.Size(100, 20)
        Me.txtRefFTLRatio.TabIndex = 14
        '
        'txtFlow
        '
        Me.txtFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFlow.Location = New System.Drawing.Point(110, 49)
        Me.txtFlow.Name = "txtFlow"
        Me.txtFlow.Size = New System.Drawing.Size(100, 20)
        Me.txtFlow.TabIndex = 13
        '
        'lblRefFTLRatio
        '
        Me.lblRefFTLRatio.AutoSize = True
        Me.lblRefFTLRatio.Location = New System.Drawing.Point(3, 75)
        Me.lblRefFTLRatio.Name = "lblRefFTLRatio"
        Me.lblRefFTLRatio.Size = New System.Drawing.Size(110, 13)
        Me.lblRefFTLRatio.TabIndex = 12
        Me.lblRefFTLRatio.Text = "Reference FTL Ratio:"
        '
        'lblFlow
        '
        Me.lblFlow.AutoSize = True
        Me.lblFlow.Location = New System.Drawing.Point(3, 52)
        Me.lblFlow.Name = "lblFlow"
        Me.lblFlow.Size = New System.Drawing.Size(54, 13)
        Me.lblFlow.TabIndex = 11
        Me.lblFlow.Text = "Flow Avg:"
        '
        'txtLoad
        '
        Me.txtLoad.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoad.Location = New System.Drawing.Point(110, 26)
        Me.txtLoad.Name = "txtLoad"
        Me.txtLoad.Size = New System.Drawing.Size(100, 20)
        Me.txtLoad.TabIndex = 10
        '
        'lblLoad
        '
        Me.lblLoad.AutoSize = True
        Me.lblLoad.Location = New System.Drawing.Point(3, 29)
        Me.lblLoad.Name = "lblLoad"
        Me.lblLoad.Size = New System.Drawing.Size(56, 13)
        Me.lblLoad.TabIndex = 9
        Me.lblLoad.Text = "Load Avg:"
        '
        'txtRATAID
        '
        Me.txtRATAID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRATAID.Location = New System.Drawing.Point(110, 4)
        Me.txtRATAID.Name = "txtRATAID"
        Me.txtRATAID.Size = New System.Drawing.Size(100, 20)
        Me.txtRATAID.TabIndex = 8
        '
        'lblRATAID
        '
        Me.lblRATAID.AutoSize = True
        Me.lblRATAID.Location = New System.Drawing.Point(3, 7)
        Me.lblRATAID.Name = "lblRATAID"
        Me.lblRATAID.Size = New System.Drawing.Size(77, 13)
        Me.lblRATAID.TabIndex = 7
        Me.lblRATAID.Text = "RATA Test ID:"
        '
        'pnlRefDataRight
        '
        Me.pnlRefDataRight.Controls.Add(Me.txtRefGHR)
        Me.pnlRefDataRight.Controls.Add(Me.txtHeatRate)
        Me.pnlRefDataRight.Controls.Add(Me.lblRefGHR)
        Me.pnlRefDataRight.Controls.Add(Me.lblHeatRate)
        Me.pnlRefDataRight.Controls.Add(Me.cmbLoadLevel)
        Me.pnlRefDataRight.Controls.Add(Me.lblLoadLevel)
        Me.pnlRefDataRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRefDataRight.Location = New System.Drawing.Point(215, 0)
        Me.pnlRefDataRight.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlRefDataRight.Name = "pnlRefDataRight"
        Me.pnlRefDataRight.Size = New System.Drawing.Size(215, 125)
        Me.pnlRefDataRight.TabIndex = 1
        '
        'txtRefGHR
        '
        Me.txtRefGHR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRefGHR.Location = New System.Drawing.Point(88, 72)
        Me.txtRefGHR.Name = "txtRefGHR"
        Me.txtRefGHR.Size = New System.Drawing.Size(124, 20)
        Me.txtRefGHR.TabIndex = 14
        '
        'txtHeatRate
        '
        Me.txtHeatRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHeatRate.Location = New System.Drawing.Point(88, 49)
        Me.txtHeatRate.Name = "txtHeatRate"
        Me.txtHeatRate.Size = New System.Drawing.Size(124, 20)
        Me.txtHeatRate.TabIndex = 13
        '
        'lblRefGHR
        '
        Me.lblRefGHR.AutoSize = True
        Me.lblRefGHR.Location = New System.Drawing.Point(1, 75)
        Me.lblRefGHR.Name = "lblRefGHR"
        Me.lblRefGHR.Size = New System.Drawing.Size(87, 13)
        Me.lblRefGHR.TabIndex = 12
        Me.lblRefGHR.Text = "Reference GHR:"
        '
        'lblHeatRate
        '
        Me.lblHeatRate.AutoSize = True
        Me.lblHeatRate.Location = New System.Drawing.Point(1, 52)
        Me.lblHeatRate.Name = "lblHeatRate"
        Me.lblHeatRate.Size = New System.Drawing.Size(81, 13)
        Me.lblHeatRate.TabIndex = 11
        Me.lblHeatRate.Text = "Heat Rate Avg:"
        '
        'cmbLoadLevel
        '
        Me.cmbLoadLevel.FormattingEnabled = True
        Me.cmbLoadLevel.Location = New System.Drawing.Point(88, 26)
        Me.cmbLoadLevel.Name = "cmbLoadLevel"
        Me.cmbLoadLevel.Size = New System.Drawing.Size(64, 21)
        Me.cmbLoadLevel.TabIndex = 7
        '
        'lblLoadLevel
        '
        Me.lblLoadLevel.AutoSize = True
        Me.lblLoadLevel.Location = New System.Drawing.Point(3, 29)
        Me.lblLoadLevel.Name = "lblLoadLevel"
        Me.lblLoadLevel.Size = New System.Drawing.Size(63, 13)
        Me.lblLoadLevel.TabIndex = 6
        Me.lblLoadLevel.Text = "Load Level:"
        '
        'SFTLReference
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.fraSFTL)
        Me.Name = "SFTLReference"
        Me.Size = New System.Drawing.Size(448, 296)
        Me.fraSFTL.ResumeLayout(False)
        Me.tlpSFTL.ResumeLayout(False)
        Me.fraSummary.ResumeLayout(False)
        Me.tlpSummary.ResumeLayout(False)
        Me.pnlSummTop.ResumeLayout(False)
        Me.tlpSummTop.ResumeLayout(False)
        Me.pnlSummTopLeft.ResumeLayout(False)
        Me.pnlSummTopLeft.PerformLayout()
        Me.pnlSummTopRight.ResumeLayout(False)
        Me.pnlSummTopRight.PerformLayout()
        Me.pnlSummBottom.ResumeLayout(False)
        Me.pnlSummBottom.PerformLayout()
        Me.fraRefData.ResumeLayout(False)
        Me.tlpRefData.ResumeLayout(False)
        Me.pnlRefDataLeft.ResumeLayout(False)
        Me.pnlRefDataLeft.PerformLayout()
        Me.pnlRefDataRight.ResumeLayout(False)
        Me.pnlRefDataRight.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraSFTL As System.Windows.Forms.GroupBox
    Friend WithEvents tlpSFTL As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents fraSummary As System.Windows.Forms.GroupBox
    Friend WithEvents fraRefData As System.Windows.Forms.GroupBox
    Friend WithEvents tlpSummary As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlSummTop As System.Windows.Forms.Panel
    Friend WithEvents pnlSummBottom As System.Windows.Forms.Panel
    Friend WithEvents tlpRefData As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlRefDataLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlRefDataRight As System.Windows.Forms.Panel
    Friend WithEvents tlpSummTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlSummTopLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlSummTopRight As System.Windows.Forms.Panel
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents txtTestNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtUSP As System.Windows.Forms.TextBox
    Friend WithEvents lblTestNumber As System.Windows.Forms.Label
    Friend WithEvents lblUSP As System.Windows.Forms.Label
    Friend WithEvents txtMID As System.Windows.Forms.TextBox
    Friend WithEvents lblMID As System.Windows.Forms.Label
    Friend WithEvents txtTestFinish As System.Windows.Forms.TextBox
    Friend WithEvents lblTestFinish As System.Windows.Forms.Label
    Friend WithEvents txtRATAID As System.Windows.Forms.TextBox
    Friend WithEvents lblRATAID As System.Windows.Forms.Label
    Friend WithEvents txtLoad As System.Windows.Forms.TextBox
    Friend WithEvents lblLoad As System.Windows.Forms.Label
    Friend WithEvents cmbLoadLevel As System.Windows.Forms.ComboBox
    Friend WithEvents lblLoadLevel As System.Windows.Forms.Label
    Friend WithEvents txtRefFTLRatio As System.Windows.Forms.TextBox
    Friend WithEvents txtFlow As System.Windows.Forms.TextBox
    Friend WithEvents lblRefFTLRatio As System.Windows.Forms.Label
    Friend WithEvents lblFlow As System.Windows.Forms.Label
    Friend WithEvents txtRefGHR As System.Windows.Forms.TextBox
    Friend WithEvents txtHeatRate As System.Windows.Forms.TextBox
    Friend WithEvents lblRefGHR As System.Windows.Forms.Label
    Friend WithEvents lblHeatRate As System.Windows.Forms.Label
    Friend WithEvents lblMSSeperate As System.Windows.Forms.Label
    Friend WithEvents chkMSSeperate As System.Windows.Forms.CheckBox

End Class
End Namespace
