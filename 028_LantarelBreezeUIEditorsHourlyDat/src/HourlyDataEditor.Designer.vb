Namespace Lantarel.Breeze.UI.Editors.HourlyData
Partial Class HourlyDataEditor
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

    Friend WithEvents EditorData1 As Lantarel.Breeze.UI.Editors.HourlyData.EditorData
    Friend WithEvents ProgressView1 As Lantarel.Breeze.UI.Editors.HourlyData.ProgressView

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ProgressView1 = New Lantarel.Breeze.UI.Editors.HourlyData.ProgressView()
        Me.EditorData1 = New Lantarel.Breeze.UI.Editors.HourlyData.EditorData()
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
        Me.EditorData1.ShowOnlineWarningConflicts = True
        Me.EditorData1.ShowOfflineWarningConflicts = True
        Me.EditorData1.Size = New System.Drawing.Size(492, 249)
        Me.EditorData1.TabIndex = 1
        '
        'ConflictEditor
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.EditorData1)
        Me.Controls.Add(Me.ProgressView1)
        Me.Name = "ConflictEditor"
        Me.Size = New System.Drawing.Size(616, 400)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
