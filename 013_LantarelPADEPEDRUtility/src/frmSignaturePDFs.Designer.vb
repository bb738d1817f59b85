<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSignaturePDFs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSignaturePDFs))
        Me.btnClose = New System.Windows.Forms.Button
        Me.lblEmissionResult = New System.Windows.Forms.Label
        Me.cboEmissionResults = New System.Windows.Forms.ComboBox
        Me.txtPDFName = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.lblPDFName = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(269, 87)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 17
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblEmissionResult
        '
        Me.lblEmissionResult.AutoSize = True
        Me.lblEmissionResult.Location = New System.Drawing.Point(12, 18)
        Me.lblEmissionResult.Name = "lblEmissionResult"
        Me.lblEmissionResult.Size = New System.Drawing.Size(81, 13)
        Me.lblEmissionResult.TabIndex = 18
        Me.lblEmissionResult.Text = "Emission Result"
        '
        'cboEmissionResults
        '
        Me.cboEmissionResults.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmissionResults.FormattingEnabled = True
        Me.cboEmissionResults.Location = New System.Drawing.Point(109, 15)
        Me.cboEmissionResults.Name = "cboEmissionResults"
        Me.cboEmissionResults.Size = New System.Drawing.Size(235, 21)
        Me.cboEmissionResults.TabIndex = 14
        '
        'txtPDFName
        '
        Me.txtPDFName.AllowDrop = True
        Me.txtPDFName.Location = New System.Drawing.Point(109, 55)
        Me.txtPDFName.Name = "txtPDFName"
        Me.txtPDFName.Size = New System.Drawing.Size(144, 20)
        Me.txtPDFName.TabIndex = 15
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(269, 53)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowse.TabIndex = 16
        Me.btnBrowse.Text = "Browse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Adobe Acrobat Files|*.pdf| All Files|*.*"
        '
        'lblPDFName
        '
        Me.lblPDFName.AutoSize = True
        Me.lblPDFName.Location = New System.Drawing.Point(12, 58)
        Me.lblPDFName.Name = "lblPDFName"
        Me.lblPDFName.Size = New System.Drawing.Size(47, 13)
        Me.lblPDFName.TabIndex = 19
        Me.lblPDFName.Text = "PDF File"
        '
        'frmSignaturePDFs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(355, 119)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblEmissionResult)
        Me.Controls.Add(Me.cboEmissionResults)
        Me.Controls.Add(Me.txtPDFName)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.lblPDFName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSignaturePDFs"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Signature Files"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblEmissionResult As System.Windows.Forms.Label
    Friend WithEvents cboEmissionResults As System.Windows.Forms.ComboBox
    Friend WithEvents txtPDFName As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblPDFName As System.Windows.Forms.Label
End Class
