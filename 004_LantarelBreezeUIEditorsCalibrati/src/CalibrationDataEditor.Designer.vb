Partial Public Class CalibrationDataEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents EditorData1 As EditorData
    Friend WithEvents ProgressView1 As ProgressView

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ProgressView1 = New ProgressView()
        Me.EditorData1 = New EditorData()
        Me.SuspendLayout()
        '
        'ProgressView1
        '
        Me.ProgressView1.Location = New System.Drawing.Point(28, 24)
        Me.ProgressView1.Name = "ProgressView1"
        Me.ProgressView1.Size = New System.Drawing.Size(236, 72)
        Me.ProgressView1.TabIndex = 0
        '
        'EditorData1
        '
        Me.EditorData1.Location = New System.Drawing.Point(85, 131)
        Me.EditorData1.Name = "EditorData1"
        Me.EditorData1.Size = New System.Drawing.Size(492, 249)
        Me.EditorData1.TabIndex = 1
        Me.EditorData1.Visible = False
        '
        'CalibrationDataEditor
        '
        Me.Controls.Add(Me.EditorData1)
        Me.Controls.Add(Me.ProgressView1)
        Me.Name = "CalibrationDataEditor"
        Me.Size = New System.Drawing.Size(616, 400)
        Me.ResumeLayout(False)

    End Sub

End Class
