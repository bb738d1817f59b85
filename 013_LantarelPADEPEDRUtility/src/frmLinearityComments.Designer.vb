<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLinearityComments
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLinearityComments))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.btnClose = New System.Windows.Forms.Button
        Me.lblLinearities = New System.Windows.Forms.Label
        Me.cboLinearities = New System.Windows.Forms.ComboBox
        Me.txtComments = New System.Windows.Forms.TextBox
        Me.lblComments = New System.Windows.Forms.Label
        Me.InfoProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.InfoProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(259, 91)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 22
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblLinearities
        '
        Me.lblLinearities.AutoSize = True
        Me.lblLinearities.Location = New System.Drawing.Point(16, 20)
        Me.lblLinearities.Name = "lblLinearities"
        Me.lblLinearities.Size = New System.Drawing.Size(46, 13)
        Me.lblLinearities.TabIndex = 23
        Me.lblLinearities.Text = "Linearity"
        '
        'cboLinearities
        '
        Me.cboLinearities.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLinearities.FormattingEnabled = True
        Me.cboLinearities.Location = New System.Drawing.Point(99, 17)
        Me.cboLinearities.Name = "cboLinearities"
        Me.cboLinearities.Size = New System.Drawing.Size(235, 21)
        Me.cboLinearities.TabIndex = 20
        '
        'txtComments
        '
        Me.txtComments.Location = New System.Drawing.Point(99, 57)
        Me.txtComments.MaxLength = 50
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(235, 20)
        Me.txtComments.TabIndex = 21
        '
        'lblComments
        '
        Me.lblComments.AutoSize = True
        Me.lblComments.Location = New System.Drawing.Point(16, 60)
        Me.lblComments.Name = "lblComments"
        Me.lblComments.Size = New System.Drawing.Size(56, 13)
        Me.lblComments.TabIndex = 24
        Me.lblComments.Text = "Comments"
        '
        'InfoProvider
        '
        Me.InfoProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.InfoProvider.ContainerControl = Me
        Me.InfoProvider.Icon = CType(resources.GetObject("InfoProvider.Icon"), System.Drawing.Icon)
        '
        'frmLinearityComments
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(363, 126)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblLinearities)
        Me.Controls.Add(Me.cboLinearities)
        Me.Controls.Add(Me.txtComments)
        Me.Controls.Add(Me.lblComments)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLinearityComments"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Comments"
        CType(Me.InfoProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblLinearities As System.Windows.Forms.Label
    Friend WithEvents cboLinearities As System.Windows.Forms.ComboBox
    Friend WithEvents txtComments As System.Windows.Forms.TextBox
    Friend WithEvents lblComments As System.Windows.Forms.Label
    Friend WithEvents InfoProvider As System.Windows.Forms.ErrorProvider
End Class
