<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer
        Me.MainTaskPanel1 = New Lantarel.BreezeGHG.UI.MainTaskPanel
        Me.WorkspacePanel = New System.Windows.Forms.Panel
        Me.ReportYear2012Notice1 = New Lantarel.BreezeGHG.UI.ReportYear2012Notice
        Me.SubpartDD1 = New Lantarel.BreezeGHG.UI.SubpartDD
        Me.SubpartCType6Info = New Lantarel.BreezeGHG.UI.SubpartCType6
        Me.EmissionsRollup1 = New Lantarel.BreezeGHG.UI.EmissionsRollup
        Me.SubpartDInfo = New Lantarel.BreezeGHG.UI.SubpartD
        Me.SubpartAReportInfo1 = New Lantarel.BreezeGHG.UI.SubpartAReportInfo
        Me.SubpartAFacilityInfo1 = New Lantarel.BreezeGHG.UI.SubpartAFacilityInfo
        Me.TextViewer1 = New Lantarel.BreezeGHG.UI.TextViewer
        Me.TitlePanel1 = New Lantarel.Breeze.UI.TitlePanel
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ReportYear2013Notice1 = New Lantarel.BreezeGHG.UI.ReportYear2013Notice
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.WorkspacePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitContainer.Name = "MainSplitContainer"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.MainTaskPanel1)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.MainSplitContainer.Panel2.Controls.Add(Me.WorkspacePanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.TitlePanel1)
        Me.MainSplitContainer.Size = New System.Drawing.Size(575, 463)
        Me.MainSplitContainer.SplitterDistance = 210
        Me.MainSplitContainer.TabIndex = 0
        Me.MainSplitContainer.TabStop = False
        '
        'MainTaskPanel1
        '
        Me.MainTaskPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainTaskPanel1.Location = New System.Drawing.Point(0, 0)
        Me.MainTaskPanel1.Name = "MainTaskPanel1"
        Me.MainTaskPanel1.Size = New System.Drawing.Size(210, 463)
        Me.MainTaskPanel1.TabIndex = 0
        '
        'WorkspacePanel
        '
        Me.WorkspacePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WorkspacePanel.Controls.Add(Me.ReportYear2013Notice1)
        Me.WorkspacePanel.Controls.Add(Me.ReportYear2012Notice1)
        Me.WorkspacePanel.Controls.Add(Me.SubpartDD1)
        Me.WorkspacePanel.Controls.Add(Me.SubpartCType6Info)
        Me.WorkspacePanel.Controls.Add(Me.EmissionsRollup1)
        Me.WorkspacePanel.Controls.Add(Me.SubpartDInfo)
        Me.WorkspacePanel.Controls.Add(Me.SubpartAReportInfo1)
        Me.WorkspacePanel.Controls.Add(Me.SubpartAFacilityInfo1)
        Me.WorkspacePanel.Controls.Add(Me.TextViewer1)
        Me.WorkspacePanel.Location = New System.Drawing.Point(0, 32)
        Me.WorkspacePanel.Name = "WorkspacePanel"
        Me.WorkspacePanel.Size = New System.Drawing.Size(358, 428)
        Me.WorkspacePanel.TabIndex = 1
        '
        'ReportYear2012Notice1
        '
        Me.ReportYear2012Notice1.Location = New System.Drawing.Point(216, 343)
        Me.ReportYear2012Notice1.Name = "ReportYear2012Notice1"
        Me.ReportYear2012Notice1.Size = New System.Drawing.Size(175, 76)
        Me.ReportYear2012Notice1.TabIndex = 9
        '
        'SubpartDD1
        '
        Me.SubpartDD1.Location = New System.Drawing.Point(23, 343)
        Me.SubpartDD1.Name = "SubpartDD1"
        Me.SubpartDD1.Size = New System.Drawing.Size(175, 76)
        Me.SubpartDD1.TabIndex = 8
        '
        'SubpartCType6Info
        '
        Me.SubpartCType6Info.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubpartCType6Info.Location = New System.Drawing.Point(272, 146)
        Me.SubpartCType6Info.Name = "SubpartCType6Info"
        Me.SubpartCType6Info.Size = New System.Drawing.Size(199, 98)
        Me.SubpartCType6Info.TabIndex = 7
        '
        'EmissionsRollup1
        '
        Me.EmissionsRollup1.Location = New System.Drawing.Point(0, 254)
        Me.EmissionsRollup1.Name = "EmissionsRollup1"
        Me.EmissionsRollup1.Size = New System.Drawing.Size(259, 66)
        Me.EmissionsRollup1.TabIndex = 6
        '
        'SubpartDInfo
        '
        Me.SubpartDInfo.AutoScroll = True
        Me.SubpartDInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubpartDInfo.Location = New System.Drawing.Point(230, 93)
        Me.SubpartDInfo.Name = "SubpartDInfo"
        Me.SubpartDInfo.Size = New System.Drawing.Size(184, 47)
        Me.SubpartDInfo.TabIndex = 5
        '
        'SubpartAReportInfo1
        '
        Me.SubpartAReportInfo1.AutoScroll = True
        Me.SubpartAReportInfo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubpartAReportInfo1.Location = New System.Drawing.Point(3, 157)
        Me.SubpartAReportInfo1.Name = "SubpartAReportInfo1"
        Me.SubpartAReportInfo1.Size = New System.Drawing.Size(213, 57)
        Me.SubpartAReportInfo1.TabIndex = 4
        Me.SubpartAReportInfo1.Visible = False
        '
        'SubpartAFacilityInfo1
        '
        Me.SubpartAFacilityInfo1.AutoScroll = True
        Me.SubpartAFacilityInfo1.BackColor = System.Drawing.SystemColors.Control
        Me.SubpartAFacilityInfo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubpartAFacilityInfo1.Location = New System.Drawing.Point(3, 79)
        Me.SubpartAFacilityInfo1.Name = "SubpartAFacilityInfo1"
        Me.SubpartAFacilityInfo1.Size = New System.Drawing.Size(210, 72)
        Me.SubpartAFacilityInfo1.TabIndex = 3
        Me.SubpartAFacilityInfo1.Visible = False
        '
        'TextViewer1
        '
        Me.TextViewer1.Location = New System.Drawing.Point(190, 17)
        Me.TextViewer1.Name = "TextViewer1"
        Me.TextViewer1.ReadOnly = True
        Me.TextViewer1.Size = New System.Drawing.Size(150, 56)
        Me.TextViewer1.TabIndex = 2
        Me.TextViewer1.Visible = False
        '
        'TitlePanel1
        '
        Me.TitlePanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TitlePanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.TitlePanel1.ForeColor = System.Drawing.Color.White
        Me.TitlePanel1.Location = New System.Drawing.Point(0, 3)
        Me.TitlePanel1.Name = "TitlePanel1"
        Me.TitlePanel1.Size = New System.Drawing.Size(358, 23)
        Me.TitlePanel1.TabIndex = 0
        Me.TitlePanel1.Text1 = "(title)"
        Me.TitlePanel1.Text2 = "---"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "xml"
        Me.OpenFileDialog1.Filter = "XML files|*.xml|All files|*.*"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "xml"
        Me.SaveFileDialog1.Filter = "XML files|*.xml|All files|*.*"
        '
        'ReportYear2013Notice1
        '
        Me.ReportYear2013Notice1.Location = New System.Drawing.Point(302, 292)
        Me.ReportYear2013Notice1.Name = "ReportYear2013Notice1"
        Me.ReportYear2013Notice1.Size = New System.Drawing.Size(102, 45)
        Me.ReportYear2013Notice1.TabIndex = 10
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(575, 463)
        Me.Controls.Add(Me.MainSplitContainer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "MainForm"
        Me.Text = "Breeze GHG"
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.ResumeLayout(False)
        Me.WorkspacePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Private WithEvents MainTaskPanel1 As Lantarel.BreezeGHG.UI.MainTaskPanel
    Private WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Private WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Private WithEvents WorkspacePanel As System.Windows.Forms.Panel
    Private WithEvents TitlePanel1 As Lantarel.Breeze.UI.TitlePanel
    Private WithEvents TextViewer1 As Lantarel.BreezeGHG.UI.TextViewer
    Private WithEvents SubpartAFacilityInfo1 As Lantarel.BreezeGHG.UI.SubpartAFacilityInfo
    Private WithEvents SubpartAReportInfo1 As Lantarel.BreezeGHG.UI.SubpartAReportInfo
    Friend WithEvents SubpartDInfo As Lantarel.BreezeGHG.UI.SubpartD
    Friend WithEvents EmissionsRollup1 As Lantarel.BreezeGHG.UI.EmissionsRollup
    Private WithEvents SubpartCType6Info As Lantarel.BreezeGHG.UI.SubpartCType6
    Friend WithEvents SubpartDD1 As Lantarel.BreezeGHG.UI.SubpartDD
    Friend WithEvents ReportYear2012Notice1 As Lantarel.BreezeGHG.UI.ReportYear2012Notice
    Friend WithEvents ReportYear2013Notice1 As ReportYear2013Notice

End Class
