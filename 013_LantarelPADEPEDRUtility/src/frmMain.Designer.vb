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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.lblUnit = New System.Windows.Forms.Label()
        Me.cmbUnit = New System.Windows.Forms.ComboBox()
        Me.lblQuarter = New System.Windows.Forms.Label()
        Me.lblYear = New System.Windows.Forms.Label()
        Me.cmbQuarter = New System.Windows.Forms.ComboBox()
        Me.cmbYear = New System.Windows.Forms.ComboBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDAHS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMessages = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTechnical = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.cmdPreview = New System.Windows.Forms.Button()
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.fraRecordSettings = New System.Windows.Forms.GroupBox()
        Me.cmdLinearityComments = New System.Windows.Forms.Button()
        Me.cmdEmissionCodeSignatures = New System.Windows.Forms.Button()
        Me.cmdSubmitterInfo = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.fraRecordSettings.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblUnit
        '
        Me.lblUnit.AutoSize = True
        Me.lblUnit.Location = New System.Drawing.Point(12, 31)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.Size = New System.Drawing.Size(29, 13)
        Me.lblUnit.TabIndex = 0
        Me.lblUnit.Text = "Unit:"
        '
        'cmbUnit
        '
        Me.cmbUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUnit.FormattingEnabled = True
        Me.cmbUnit.Location = New System.Drawing.Point(47, 27)
        Me.cmbUnit.Name = "cmbUnit"
        Me.cmbUnit.Size = New System.Drawing.Size(319, 21)
        Me.cmbUnit.TabIndex = 1
        '
        'lblQuarter
        '
        Me.lblQuarter.AutoSize = True
        Me.lblQuarter.Location = New System.Drawing.Point(12, 60)
        Me.lblQuarter.Name = "lblQuarter"
        Me.lblQuarter.Size = New System.Drawing.Size(45, 13)
        Me.lblQuarter.TabIndex = 2
        Me.lblQuarter.Text = "Quarter:"
        '
        'lblYear
        '
        Me.lblYear.AutoSize = True
        Me.lblYear.Location = New System.Drawing.Point(112, 60)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.Size = New System.Drawing.Size(32, 13)
        Me.lblYear.TabIndex = 3
        Me.lblYear.Text = "Year:"
        '
        'cmbQuarter
        '
        Me.cmbQuarter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbQuarter.FormattingEnabled = True
        Me.cmbQuarter.Location = New System.Drawing.Point(62, 57)
        Me.cmbQuarter.Name = "cmbQuarter"
        Me.cmbQuarter.Size = New System.Drawing.Size(44, 21)
        Me.cmbQuarter.TabIndex = 2
        '
        'cmbYear
        '
        Me.cmbYear.FormattingEnabled = True
        Me.cmbYear.Location = New System.Drawing.Point(150, 57)
        Me.cmbYear.Name = "cmbYear"
        Me.cmbYear.Size = New System.Drawing.Size(59, 21)
        Me.cmbYear.TabIndex = 3
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(386, 24)
        Me.MenuStrip1.TabIndex = 6
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDAHS, Me.mnuClose})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuDAHS
        '
        Me.mnuDAHS.Name = "mnuDAHS"
        Me.mnuDAHS.Size = New System.Drawing.Size(148, 22)
        Me.mnuDAHS.Text = "Choose DAHS"
        '
        'mnuClose
        '
        Me.mnuClose.Name = "mnuClose"
        Me.mnuClose.Size = New System.Drawing.Size(148, 22)
        Me.mnuClose.Text = "&Close"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMessages, Me.ToolStripSeparator1, Me.mnuTechnical, Me.mnuAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuMessages
        '
        Me.mnuMessages.Name = "mnuMessages"
        Me.mnuMessages.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.mnuMessages.Size = New System.Drawing.Size(170, 22)
        Me.mnuMessages.Text = "&Message"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(167, 6)
        '
        'mnuTechnical
        '
        Me.mnuTechnical.Name = "mnuTechnical"
        Me.mnuTechnical.Size = New System.Drawing.Size(170, 22)
        Me.mnuTechnical.Text = "Technical &Support"
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(170, 22)
        Me.mnuAbout.Text = "&About"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "txt"
        Me.SaveFileDialog1.Filter = "Text files|*.txt|All files|*.*"
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Location = New System.Drawing.Point(12, 227)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(26, 13)
        Me.lblFile.TabIndex = 7
        Me.lblFile.Text = "File:"
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(38, 224)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(314, 20)
        Me.txtFile.TabIndex = 8
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(353, 223)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(26, 20)
        Me.cmdBrowse.TabIndex = 9
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'cmdPreview
        '
        Me.cmdPreview.Location = New System.Drawing.Point(285, 250)
        Me.cmdPreview.Name = "cmdPreview"
        Me.cmdPreview.Size = New System.Drawing.Size(94, 26)
        Me.cmdPreview.TabIndex = 10
        Me.cmdPreview.Text = "Preview..."
        Me.cmdPreview.UseVisualStyleBackColor = True
        '
        'cmdCreate
        '
        Me.cmdCreate.Image = My.Resources.Resources.media_play_green
        Me.cmdCreate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCreate.Location = New System.Drawing.Point(285, 282)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(94, 26)
        Me.cmdCreate.TabIndex = 11
        Me.cmdCreate.Text = "Create EDR"
        Me.cmdCreate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCreate.UseVisualStyleBackColor = True
        '
        'fraRecordSettings
        '
        Me.fraRecordSettings.Controls.Add(Me.cmdLinearityComments)
        Me.fraRecordSettings.Controls.Add(Me.cmdEmissionCodeSignatures)
        Me.fraRecordSettings.Controls.Add(Me.cmdSubmitterInfo)
        Me.fraRecordSettings.Location = New System.Drawing.Point(62, 84)
        Me.fraRecordSettings.Name = "fraRecordSettings"
        Me.fraRecordSettings.Size = New System.Drawing.Size(252, 122)
        Me.fraRecordSettings.TabIndex = 4
        Me.fraRecordSettings.TabStop = False
        Me.fraRecordSettings.Text = "Record Settings"
        '
        'cmdLinearityComments
        '
        Me.ErrorProvider1.SetError(Me.cmdLinearityComments, "888 Records Linearity comments")
        Me.cmdLinearityComments.Location = New System.Drawing.Point(29, 84)
        Me.cmdLinearityComments.Name = "cmdLinearityComments"
        Me.cmdLinearityComments.Size = New System.Drawing.Size(192, 23)
        Me.cmdLinearityComments.TabIndex = 7
        Me.cmdLinearityComments.Text = "Linearity Comments..."
        Me.cmdLinearityComments.UseVisualStyleBackColor = True
        '
        'cmdEmissionCodeSignatures
        '
        Me.ErrorProvider1.SetError(Me.cmdEmissionCodeSignatures, "880 Records Signature/Cover Letter files")
        Me.cmdEmissionCodeSignatures.Location = New System.Drawing.Point(29, 57)
        Me.cmdEmissionCodeSignatures.Name = "cmdEmissionCodeSignatures"
        Me.cmdEmissionCodeSignatures.Size = New System.Drawing.Size(192, 23)
        Me.cmdEmissionCodeSignatures.TabIndex = 6
        Me.cmdEmissionCodeSignatures.Text = "Emission Result Code Signatures..."
        Me.cmdEmissionCodeSignatures.UseVisualStyleBackColor = True
        '
        'cmdSubmitterInfo
        '
        Me.ErrorProvider1.SetError(Me.cmdSubmitterInfo, "801/802 Records submitter information")
        Me.cmdSubmitterInfo.Location = New System.Drawing.Point(29, 28)
        Me.cmdSubmitterInfo.Name = "cmdSubmitterInfo"
        Me.cmdSubmitterInfo.Size = New System.Drawing.Size(192, 23)
        Me.cmdSubmitterInfo.TabIndex = 5
        Me.cmdSubmitterInfo.Text = "Submitter Information..."
        Me.cmdSubmitterInfo.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.Icon = CType(resources.GetObject("ErrorProvider1.Icon"), System.Drawing.Icon)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(386, 313)
        Me.Controls.Add(Me.fraRecordSettings)
        Me.Controls.Add(Me.cmdCreate)
        Me.Controls.Add(Me.cmdPreview)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.cmbYear)
        Me.Controls.Add(Me.cmbQuarter)
        Me.Controls.Add(Me.lblYear)
        Me.Controls.Add(Me.lblQuarter)
        Me.Controls.Add(Me.cmbUnit)
        Me.Controls.Add(Me.lblUnit)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "PADEP EDR Utility"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.fraRecordSettings.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblUnit As System.Windows.Forms.Label
    Friend WithEvents cmbUnit As System.Windows.Forms.ComboBox
    Friend WithEvents lblQuarter As System.Windows.Forms.Label
    Friend WithEvents lblYear As System.Windows.Forms.Label
    Friend WithEvents cmbQuarter As System.Windows.Forms.ComboBox
    Friend WithEvents cmbYear As System.Windows.Forms.ComboBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDAHS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMessages As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTechnical As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdPreview As System.Windows.Forms.Button
    Friend WithEvents cmdCreate As System.Windows.Forms.Button
    Friend WithEvents fraRecordSettings As System.Windows.Forms.GroupBox
    Friend WithEvents cmdLinearityComments As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents cmdEmissionCodeSignatures As System.Windows.Forms.Button
    Friend WithEvents cmdSubmitterInfo As System.Windows.Forms.Button

End Class
