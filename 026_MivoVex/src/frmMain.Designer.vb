<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ChangeDAHSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MessagesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TechnicalSupportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbQTR = New System.Windows.Forms.ComboBox
        Me.cmbYYYY = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtTemplate = New System.Windows.Forms.TextBox
        Me.txtDestination = New System.Windows.Forms.TextBox
        Me.cmdTemplateBrowse = New System.Windows.Forms.Button
        Me.cmdDestinationBrowse = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdCreate = New System.Windows.Forms.Button
        Me.tbcUnits = New System.Windows.Forms.TabControl
        Me.tbpFacility = New System.Windows.Forms.TabPage
        Me.ctrlImports = New MivoVex.ctrlReportImports
        Me.cmdAddTab = New System.Windows.Forms.Button
        Me.cmdDeleteTab = New System.Windows.Forms.Button
        Me.MenuStrip1.SuspendLayout()
        Me.tbcUnits.SuspendLayout()
        Me.tbpFacility.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(476, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ChangeDAHSToolStripMenuItem, Me.CloseToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ChangeDAHSToolStripMenuItem
        '
        Me.ChangeDAHSToolStripMenuItem.Name = "ChangeDAHSToolStripMenuItem"
        Me.ChangeDAHSToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.ChangeDAHSToolStripMenuItem.Text = "Change DAHS"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MessagesToolStripMenuItem, Me.TechnicalSupportToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'MessagesToolStripMenuItem
        '
        Me.MessagesToolStripMenuItem.Name = "MessagesToolStripMenuItem"
        Me.MessagesToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.MessagesToolStripMenuItem.Text = "Messages"
        '
        'TechnicalSupportToolStripMenuItem
        '
        Me.TechnicalSupportToolStripMenuItem.Name = "TechnicalSupportToolStripMenuItem"
        Me.TechnicalSupportToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.TechnicalSupportToolStripMenuItem.Text = "Technical Support"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Report Period:"
        '
        'cmbQTR
        '
        Me.cmbQTR.FormattingEnabled = True
        Me.cmbQTR.Location = New System.Drawing.Point(149, 32)
        Me.cmbQTR.Name = "cmbQTR"
        Me.cmbQTR.Size = New System.Drawing.Size(66, 21)
        Me.cmbQTR.TabIndex = 2
        Me.cmbQTR.Text = "QTR"
        '
        'cmbYYYY
        '
        Me.cmbYYYY.FormattingEnabled = True
        Me.cmbYYYY.Location = New System.Drawing.Point(221, 32)
        Me.cmbYYYY.Name = "cmbYYYY"
        Me.cmbYYYY.Size = New System.Drawing.Size(89, 21)
        Me.cmbYYYY.TabIndex = 3
        Me.cmbYYYY.Text = "YYYY"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(124, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Report Template (Excel):"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "Excel files|*.xls|All files|*.*"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "Excel files|*.xls|All files|*.*"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Destination File:"
        '
        'txtTemplate
        '
        Me.txtTemplate.Location = New System.Drawing.Point(149, 58)
        Me.txtTemplate.Name = "txtTemplate"
        Me.txtTemplate.Size = New System.Drawing.Size(259, 20)
        Me.txtTemplate.TabIndex = 6
        '
        'txtDestination
        '
        Me.txtDestination.Location = New System.Drawing.Point(149, 85)
        Me.txtDestination.Name = "txtDestination"
        Me.txtDestination.Size = New System.Drawing.Size(258, 20)
        Me.txtDestination.TabIndex = 7
        '
        'cmdTemplateBrowse
        '
        Me.cmdTemplateBrowse.Location = New System.Drawing.Point(414, 57)
        Me.cmdTemplateBrowse.Name = "cmdTemplateBrowse"
        Me.cmdTemplateBrowse.Size = New System.Drawing.Size(25, 20)
        Me.cmdTemplateBrowse.TabIndex = 8
        Me.cmdTemplateBrowse.Text = "..."
        Me.cmdTemplateBrowse.UseVisualStyleBackColor = True
        '
        'cmdDestinationBrowse
        '
        Me.cmdDestinationBrowse.Location = New System.Drawing.Point(414, 85)
        Me.cmdDestinationBrowse.Name = "cmdDestinationBrowse"
        Me.cmdDestinationBrowse.Size = New System.Drawing.Size(25, 20)
        Me.cmdDestinationBrowse.TabIndex = 9
        Me.cmdDestinationBrowse.Text = "..."
        Me.cmdDestinationBrowse.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(358, 392)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(96, 27)
        Me.cmdClose.TabIndex = 10
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdCreate
        '
        Me.cmdCreate.Location = New System.Drawing.Point(255, 392)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(97, 26)
        Me.cmdCreate.TabIndex = 11
        Me.cmdCreate.Text = "Create"
        Me.cmdCreate.UseVisualStyleBackColor = True
        '
        'tbcUnits
        '
        Me.tbcUnits.Controls.Add(Me.tbpFacility)
        Me.tbcUnits.Location = New System.Drawing.Point(48, 120)
        Me.tbcUnits.Name = "tbcUnits"
        Me.tbcUnits.SelectedIndex = 0
        Me.tbcUnits.Size = New System.Drawing.Size(349, 229)
        Me.tbcUnits.TabIndex = 12
        '
        'tbpFacility
        '
        Me.tbpFacility.BackColor = System.Drawing.Color.Transparent
        Me.tbpFacility.Controls.Add(Me.ctrlImports)
        Me.tbpFacility.Location = New System.Drawing.Point(4, 22)
        Me.tbpFacility.Name = "tbpFacility"
        Me.tbpFacility.Size = New System.Drawing.Size(341, 203)
        Me.tbpFacility.TabIndex = 0
        Me.tbpFacility.Tag = "-1"
        Me.tbpFacility.Text = "Facility"
        '
        'ctrlImports
        '
        Me.ctrlImports.AttachmentSheet = ""
        Me.ctrlImports.BackColor = System.Drawing.SystemColors.Control
        Me.ctrlImports.Location = New System.Drawing.Point(0, 0)
        Me.ctrlImports.MaximumSize = New System.Drawing.Size(338, 207)
        Me.ctrlImports.MinimumSize = New System.Drawing.Size(338, 207)
        Me.ctrlImports.Name = "ctrlImports"
        Me.ctrlImports.Size = New System.Drawing.Size(338, 207)
        Me.ctrlImports.TabIndex = 0
        '
        'cmdAddTab
        '
        Me.cmdAddTab.Location = New System.Drawing.Point(48, 355)
        Me.cmdAddTab.Name = "cmdAddTab"
        Me.cmdAddTab.Size = New System.Drawing.Size(99, 26)
        Me.cmdAddTab.TabIndex = 13
        Me.cmdAddTab.Text = "Add Unit..."
        Me.cmdAddTab.UseVisualStyleBackColor = True
        '
        'cmdDeleteTab
        '
        Me.cmdDeleteTab.Location = New System.Drawing.Point(149, 355)
        Me.cmdDeleteTab.Name = "cmdDeleteTab"
        Me.cmdDeleteTab.Size = New System.Drawing.Size(95, 26)
        Me.cmdDeleteTab.TabIndex = 14
        Me.cmdDeleteTab.Text = "Delete Unit"
        Me.cmdDeleteTab.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(476, 426)
        Me.Controls.Add(Me.cmdDeleteTab)
        Me.Controls.Add(Me.cmdAddTab)
        Me.Controls.Add(Me.tbcUnits)
        Me.Controls.Add(Me.cmdCreate)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdDestinationBrowse)
        Me.Controls.Add(Me.cmdTemplateBrowse)
        Me.Controls.Add(Me.txtDestination)
        Me.Controls.Add(Me.txtTemplate)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbYYYY)
        Me.Controls.Add(Me.cmbQTR)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.Text = "MivoVex"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.tbcUnits.ResumeLayout(False)
        Me.tbpFacility.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChangeDAHSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MessagesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TechnicalSupportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbQTR As System.Windows.Forms.ComboBox
    Friend WithEvents cmbYYYY As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTemplate As System.Windows.Forms.TextBox
    Friend WithEvents txtDestination As System.Windows.Forms.TextBox
    Friend WithEvents cmdTemplateBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdDestinationBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdCreate As System.Windows.Forms.Button
    Friend WithEvents tbcUnits As System.Windows.Forms.TabControl
    Friend WithEvents tbpFacility As System.Windows.Forms.TabPage
    Friend WithEvents cmdAddTab As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteTab As System.Windows.Forms.Button
    Friend WithEvents ctrlImports As MivoVex.ctrlReportImports

End Class
