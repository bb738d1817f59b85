Namespace Lantarel.Breeze.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QualificationPercentUpdateUI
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
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.buttonOpenLogFile = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.buttonOpenQualificationFile = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.buttonStart = New System.Windows.Forms.Button
        Me.bgwCreateQualificationXML = New System.ComponentModel.BackgroundWorker
        Me.txtQualificationFile = New System.Windows.Forms.TextBox
        Me.txtLogFile = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(122, 63)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(226, 23)
        Me.ProgressBar1.TabIndex = 15
        Me.ProgressBar1.Visible = False
        '
        'buttonOpenLogFile
        '
        Me.buttonOpenLogFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonOpenLogFile.Location = New System.Drawing.Point(354, 35)
        Me.buttonOpenLogFile.Name = "buttonOpenLogFile"
        Me.buttonOpenLogFile.Size = New System.Drawing.Size(59, 23)
        Me.buttonOpenLogFile.TabIndex = 21
        Me.buttonOpenLogFile.Text = "Open"
        Me.buttonOpenLogFile.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Log File:"
        '
        'buttonOpenQualificationFile
        '
        Me.buttonOpenQualificationFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonOpenQualificationFile.Location = New System.Drawing.Point(354, 6)
        Me.buttonOpenQualificationFile.Name = "buttonOpenQualificationFile"
        Me.buttonOpenQualificationFile.Size = New System.Drawing.Size(59, 23)
        Me.buttonOpenQualificationFile.TabIndex = 18
        Me.buttonOpenQualificationFile.Text = "Open"
        Me.buttonOpenQualificationFile.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Qualification XML File:"
        '
        'buttonStart
        '
        Me.buttonStart.Image = My.Resources.Resources.media_play_green
        Me.buttonStart.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonStart.Location = New System.Drawing.Point(3, 63)
        Me.buttonStart.Name = "buttonStart"
        Me.buttonStart.Size = New System.Drawing.Size(88, 23)
        Me.buttonStart.TabIndex = 13
        Me.buttonStart.Text = "Start"
        Me.buttonStart.UseVisualStyleBackColor = True
        '
        'bgwCreateQualificationXML
        '
        Me.bgwCreateQualificationXML.WorkerReportsProgress = True
        '
        'txtQualificationFile
        '
        Me.txtQualificationFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQualificationFile.Location = New System.Drawing.Point(122, 8)
        Me.txtQualificationFile.Name = "txtQualificationFile"
        Me.txtQualificationFile.ReadOnly = True
        Me.txtQualificationFile.Size = New System.Drawing.Size(226, 20)
        Me.txtQualificationFile.TabIndex = 24
        '
        'txtLogFile
        '
        Me.txtLogFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogFile.Location = New System.Drawing.Point(122, 37)
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.ReadOnly = True
        Me.txtLogFile.Size = New System.Drawing.Size(226, 20)
        Me.txtLogFile.TabIndex = 25
        '
        'QualificationPercentUpdateUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtLogFile)
        Me.Controls.Add(Me.txtQualificationFile)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.buttonOpenLogFile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.buttonOpenQualificationFile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.buttonStart)
        Me.Name = "QualificationPercentUpdateUI"
        Me.Size = New System.Drawing.Size(425, 129)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Private WithEvents buttonOpenLogFile As System.Windows.Forms.Button
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents buttonOpenQualificationFile As System.Windows.Forms.Button
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents buttonStart As System.Windows.Forms.Button
    Friend WithEvents bgwCreateQualificationXML As System.ComponentModel.BackgroundWorker
    Friend WithEvents txtQualificationFile As System.Windows.Forms.TextBox
    Friend WithEvents txtLogFile As System.Windows.Forms.TextBox

End Class
End Namespace
