<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ReportCreate
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSubmissionFolder = New System.Windows.Forms.TextBox()
        Me.cmdFolderBrowse = New System.Windows.Forms.Button()
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.cmdSubmit = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbRevision = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.chkReportInvalidValues = New System.Windows.Forms.CheckBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.txtComments = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdPreview = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 12)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Folder:"
        '
        'txtSubmissionFolder
        '
        Me.txtSubmissionFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubmissionFolder.Location = New System.Drawing.Point(100, 9)
        Me.txtSubmissionFolder.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtSubmissionFolder.Name = "txtSubmissionFolder"
        Me.txtSubmissionFolder.Size = New System.Drawing.Size(427, 22)
        Me.txtSubmissionFolder.TabIndex = 1
        '
        'cmdFolderBrowse
        '
        Me.cmdFolderBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFolderBrowse.Location = New System.Drawing.Point(536, 9)
        Me.cmdFolderBrowse.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdFolderBrowse.Name = "cmdFolderBrowse"
        Me.cmdFolderBrowse.Size = New System.Drawing.Size(37, 25)
        Me.cmdFolderBrowse.TabIndex = 2
        Me.cmdFolderBrowse.Text = "..."
        Me.cmdFolderBrowse.UseVisualStyleBackColor = True
        '
        'cmdCreate
        '
        Me.cmdCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCreate.Image = My.Resources.Resources.media_play_green
        Me.cmdCreate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCreate.Location = New System.Drawing.Point(331, 386)
        Me.cmdCreate.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(117, 37)
        Me.cmdCreate.TabIndex = 15
        Me.cmdCreate.Text = "   Create"
        Me.cmdCreate.UseVisualStyleBackColor = True
        '
        'cmdSubmit
        '
        Me.cmdSubmit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSubmit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdSubmit.Location = New System.Drawing.Point(456, 386)
        Me.cmdSubmit.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdSubmit.Name = "cmdSubmit"
        Me.cmdSubmit.Size = New System.Drawing.Size(117, 37)
        Me.cmdSubmit.TabIndex = 16
        Me.cmdSubmit.Text = "Submit"
        Me.cmdSubmit.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 41)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(92, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "File Revision:"
        '
        'cmbRevision
        '
        Me.cmbRevision.FormattingEnabled = True
        Me.cmbRevision.Location = New System.Drawing.Point(100, 37)
        Me.cmbRevision.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbRevision.Name = "cmbRevision"
        Me.cmbRevision.Size = New System.Drawing.Size(68, 24)
        Me.cmbRevision.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(4, 70)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 17)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "File:"
        '
        'txtFileName
        '
        Me.txtFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFileName.Location = New System.Drawing.Point(100, 70)
        Me.txtFileName.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.ReadOnly = True
        Me.txtFileName.Size = New System.Drawing.Size(376, 22)
        Me.txtFileName.TabIndex = 6
        '
        'chkReportInvalidValues
        '
        Me.chkReportInvalidValues.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.chkReportInvalidValues.AutoSize = True
        Me.chkReportInvalidValues.Location = New System.Drawing.Point(8, 302)
        Me.chkReportInvalidValues.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkReportInvalidValues.Name = "chkReportInvalidValues"
        Me.chkReportInvalidValues.Size = New System.Drawing.Size(210, 21)
        Me.chkReportInvalidValues.TabIndex = 12
        Me.chkReportInvalidValues.Text = "Report values of invalid data"
        Me.chkReportInvalidValues.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor =CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(45, 351)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(504, 28)
        Me.ProgressBar1.TabIndex = 14
        '
        'txtComments
        '
        Me.txtComments.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)),System.Windows.Forms.AnchorStyles)
        Me.txtComments.Location = New System.Drawing.Point(8, 171)
        Me.txtComments.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtComments.MaxLength = 2000
        Me.txtComments.Multiline = True
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(564, 115)
        Me.txtComments.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(4, 151)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(180, 17)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Monthly Review Comments:"
        '
        'cmdPreview
        '
        Me.cmdPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdPreview.Location = New System.Drawing.Point(479, 70)
        Me.cmdPreview.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdPreview.Name = "cmdPreview"
        Me.cmdPreview.Size = New System.Drawing.Size(95, 26)
        Me.cmdPreview.TabIndex = 7
        Me.cmdPreview.Text = "Preview..."
        Me.cmdPreview.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.Label5.Location = New System.Drawing.Point(45, 326)
        Me.Label5.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(403, 21)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Progress..."
        '
        'Label6
        '
        Me.Label6.AutoSize = true
        Me.Label6.Location = New System.Drawing.Point(4, 117)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = new System.Drawing.Size(46, 17)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Email:"
        '
        'txtEmail
        '
        Me.txtEmail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.txtEmail.Location = new System.Drawing.Point(100, 113)
        Me.txtEmail.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = new System.Drawing.Size(472, 22)
        Me.txtEmail.TabIndex = 9
        '
        'ReportCreate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtEmail)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmdPreview)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtComments)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.chkReportInvalidValues)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmbRevision)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdSubmit)
        Me.Controls.Add(Me.cmdCreate)
        Me.Controls.Add(Me.cmdFolderBrowse)
        Me.Controls.Add(Me.txtSubmissionFolder)
        Me.Controls.Add(Me.Label1)
        Me.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "ReportCreate"
        Me.Size = new System.Drawing.Size(585, 433)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSubmissionFolder As System.Windows.Forms.TextBox
    Friend WithEvents cmdFolderBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdCreate As System.Windows.Forms.Button
    Friend WithEvents cmdSubmit As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbRevision As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents chkReportInvalidValues As System.Windows.Forms.CheckBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents txtComments As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdPreview As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox

End Class
