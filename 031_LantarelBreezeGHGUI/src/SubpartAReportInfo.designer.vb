<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SubpartAReportInfo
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
        Me.Label13 = New System.Windows.Forms.Label
        Me.ReportEndDateTextbox = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.ReportStartDateTextbox = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.MethodologyChangesTextbox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CogenNARadioButton = New System.Windows.Forms.RadioButton
        Me.CogenNoRadioButton = New System.Windows.Forms.RadioButton
        Me.CogenYesRadioButton = New System.Windows.Forms.RadioButton
        Me.SubmittalCommentTextbox = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.LantarelCommentTextBox = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.Label13.Location = New System.Drawing.Point(3, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(263, 20)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Reporting Year General Information"
        '
        'ReportEndDateTextbox
        '
        Me.ReportEndDateTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportEndDateTextbox.Location = New System.Drawing.Point(172, 50)
        Me.ReportEndDateTextbox.Name = "ReportEndDateTextbox"
        Me.ReportEndDateTextbox.Size = New System.Drawing.Size(97, 21)
        Me.ReportEndDateTextbox.TabIndex = 4
        Me.ReportEndDateTextbox.Text = "12/31/2011"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(4, 54)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(98, 15)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Report End Date"
        '
        'ReportStartDateTextbox
        '
        Me.ReportStartDateTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportStartDateTextbox.Location = New System.Drawing.Point(172, 23)
        Me.ReportStartDateTextbox.Name = "ReportStartDateTextbox"
        Me.ReportStartDateTextbox.Size = New System.Drawing.Size(97, 21)
        Me.ReportStartDateTextbox.TabIndex = 2
        Me.ReportStartDateTextbox.Text = "1/1/2011"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(101, 15)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Report Start Date"
        '
        'MethodologyChangesTextbox
        '
        Me.MethodologyChangesTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MethodologyChangesTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MethodologyChangesTextbox.Location = New System.Drawing.Point(172, 248)
        Me.MethodologyChangesTextbox.MaximumSize = New System.Drawing.Size(800, 80)
        Me.MethodologyChangesTextbox.Multiline = True
        Me.MethodologyChangesTextbox.Name = "MethodologyChangesTextbox"
        Me.MethodologyChangesTextbox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.MethodologyChangesTextbox.Size = New System.Drawing.Size(446, 80)
        Me.MethodologyChangesTextbox.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 248)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(162, 80)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Explanation of any GHG calculation methodology changes during the reporting year"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(4, 80)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(162, 58)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Do reported emissions include emissions from a cogeneration unit?"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CogenNARadioButton)
        Me.Panel1.Controls.Add(Me.CogenNoRadioButton)
        Me.Panel1.Controls.Add(Me.CogenYesRadioButton)
        Me.Panel1.Location = New System.Drawing.Point(172, 78)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(447, 78)
        Me.Panel1.TabIndex = 6
        '
        'CogenNARadioButton
        '
        Me.CogenNARadioButton.AutoSize = True
        Me.CogenNARadioButton.Location = New System.Drawing.Point(3, 53)
        Me.CogenNARadioButton.Name = "CogenNARadioButton"
        Me.CogenNARadioButton.Size = New System.Drawing.Size(238, 19)
        Me.CogenNARadioButton.TabIndex = 2
        Me.CogenNARadioButton.Text = "Not applicable because I am a supplier"
        Me.CogenNARadioButton.UseVisualStyleBackColor = True
        '
        'CogenNoRadioButton
        '
        Me.CogenNoRadioButton.AutoSize = True
        Me.CogenNoRadioButton.Checked = True
        Me.CogenNoRadioButton.Location = New System.Drawing.Point(3, 28)
        Me.CogenNoRadioButton.Name = "CogenNoRadioButton"
        Me.CogenNoRadioButton.Size = New System.Drawing.Size(41, 19)
        Me.CogenNoRadioButton.TabIndex = 1
        Me.CogenNoRadioButton.TabStop = True
        Me.CogenNoRadioButton.Text = "No"
        Me.CogenNoRadioButton.UseVisualStyleBackColor = True
        '
        'CogenYesRadioButton
        '
        Me.CogenYesRadioButton.AutoSize = True
        Me.CogenYesRadioButton.Location = New System.Drawing.Point(3, 3)
        Me.CogenYesRadioButton.Name = "CogenYesRadioButton"
        Me.CogenYesRadioButton.Size = New System.Drawing.Size(45, 19)
        Me.CogenYesRadioButton.TabIndex = 0
        Me.CogenYesRadioButton.Text = "Yes"
        Me.CogenYesRadioButton.UseVisualStyleBackColor = True
        '
        'SubmittalCommentTextbox
        '
        Me.SubmittalCommentTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SubmittalCommentTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubmittalCommentTextbox.Location = New System.Drawing.Point(172, 162)
        Me.SubmittalCommentTextbox.MaximumSize = New System.Drawing.Size(800, 80)
        Me.SubmittalCommentTextbox.Multiline = True
        Me.SubmittalCommentTextbox.Name = "SubmittalCommentTextbox"
        Me.SubmittalCommentTextbox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.SubmittalCommentTextbox.Size = New System.Drawing.Size(446, 80)
        Me.SubmittalCommentTextbox.TabIndex = 8
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(4, 159)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(162, 83)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Submittal comment"
        '
        'LantarelCommentTextBox
        '
        Me.LantarelCommentTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LantarelCommentTextBox.BackColor = System.Drawing.Color.Khaki
        Me.LantarelCommentTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LantarelCommentTextBox.Location = New System.Drawing.Point(172, 334)
        Me.LantarelCommentTextBox.MaximumSize = New System.Drawing.Size(800, 120)
        Me.LantarelCommentTextBox.Multiline = True
        Me.LantarelCommentTextBox.Name = "LantarelCommentTextBox"
        Me.LantarelCommentTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.LantarelCommentTextBox.Size = New System.Drawing.Size(446, 120)
        Me.LantarelCommentTextBox.TabIndex = 18
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(4, 331)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(162, 83)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Other comment (ignored by e-GGRT, not included in official submittal)"
        '
        'SubpartAReportInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.LantarelCommentTextBox)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.SubmittalCommentTextbox)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.MethodologyChangesTextbox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.ReportEndDateTextbox)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ReportStartDateTextbox)
        Me.Controls.Add(Me.Label3)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SubpartAReportInfo"
        Me.Size = New System.Drawing.Size(628, 463)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents ReportEndDateTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents ReportStartDateTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents MethodologyChangesTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents CogenNARadioButton As System.Windows.Forms.RadioButton
    Private WithEvents CogenNoRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents CogenYesRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents SubmittalCommentTextbox As System.Windows.Forms.TextBox
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents LantarelCommentTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label8 As System.Windows.Forms.Label
End Class
