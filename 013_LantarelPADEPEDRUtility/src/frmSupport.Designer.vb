<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSupport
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblSupportFile = New System.Windows.Forms.Label()
        Me.lblCedarFile = New System.Windows.Forms.Label()
        Me.lblPublisher = New System.Windows.Forms.Label()
        Me.lblPhone = New System.Windows.Forms.Label()
        Me.llblWWW = New System.Windows.Forms.LinkLabel()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lblSupportInstall = New System.Windows.Forms.Label()
        Me.lblCedarInstall = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = My.Resources.splashscreen_310x140_256color
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(348, 148)
        Me.Panel1.TabIndex = 0
        '
        'lblSupportFile
        '
        Me.lblSupportFile.AutoSize = True
        Me.lblSupportFile.Location = New System.Drawing.Point(12, 173)
        Me.lblSupportFile.Name = "lblSupportFile"
        Me.lblSupportFile.Size = New System.Drawing.Size(72, 13)
        Me.lblSupportFile.TabIndex = 1
        Me.lblSupportFile.Text = "Common Files"
        '
        'lblCedarFile
        '
        Me.lblCedarFile.AutoSize = True
        Me.lblCedarFile.Location = New System.Drawing.Point(12, 196)
        Me.lblCedarFile.Name = "lblCedarFile"
        Me.lblCedarFile.Size = New System.Drawing.Size(35, 13)
        Me.lblCedarFile.TabIndex = 2
        Me.lblCedarFile.Text = "Cedar"
        '
        'lblPublisher
        '
        Me.lblPublisher.AutoSize = True
        Me.lblPublisher.Location = New System.Drawing.Point(25, 221)
        Me.lblPublisher.Name = "lblPublisher"
        Me.lblPublisher.Size = New System.Drawing.Size(50, 13)
        Me.lblPublisher.TabIndex = 3
        Me.lblPublisher.Text = "Publisher"
        '
        'lblPhone
        '
        Me.lblPhone.AutoSize = True
        Me.lblPhone.Location = New System.Drawing.Point(25, 237)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(73, 13)
        Me.lblPhone.TabIndex = 4
        Me.lblPhone.Text = "555-010-0100"
        '
        'llblWWW
        '
        Me.llblWWW.AutoSize = True
        Me.llblWWW.Location = New System.Drawing.Point(25, 251)
        Me.llblWWW.Name = "llblWWW"
        Me.llblWWW.Size = New System.Drawing.Size(107, 13)
        Me.llblWWW.TabIndex = 5
        Me.llblWWW.TabStop = True
        Me.llblWWW.Text = "www.vendor.example"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(277, 244)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(82, 26)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'lblSupportInstall
        '
        Me.lblSupportInstall.Location = New System.Drawing.Point(228, 173)
        Me.lblSupportInstall.Name = "lblSupportInstall"
        Me.lblSupportInstall.Size = New System.Drawing.Size(119, 13)
        Me.lblSupportInstall.TabIndex = 7
        Me.lblSupportInstall.Text = "lblSupportInstall"
        '
        'lblCedarInstall
        '
        Me.lblCedarInstall.Location = New System.Drawing.Point(228, 196)
        Me.lblCedarInstall.Name = "lblCedarInstall"
        Me.lblCedarInstall.Size = New System.Drawing.Size(119, 13)
        Me.lblCedarInstall.TabIndex = 8
        Me.lblCedarInstall.Text = "lblCedarInstall"
        '
        'frmSupport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(371, 279)
        Me.Controls.Add(Me.lblCedarInstall)
        Me.Controls.Add(Me.lblSupportInstall)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.llblWWW)
        Me.Controls.Add(Me.lblPhone)
        Me.Controls.Add(Me.lblPublisher)
        Me.Controls.Add(Me.lblCedarFile)
        Me.Controls.Add(Me.lblSupportFile)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSupport"
        Me.Text = "Technical Support"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblSupportFile As System.Windows.Forms.Label
    Friend WithEvents lblCedarFile As System.Windows.Forms.Label
    Friend WithEvents lblPublisher As System.Windows.Forms.Label
    Friend WithEvents lblPhone As System.Windows.Forms.Label
    Friend WithEvents llblWWW As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lblSupportInstall As System.Windows.Forms.Label
    Friend WithEvents lblCedarInstall As System.Windows.Forms.Label
End Class
