Namespace Lantarel.Breeze.UI.Editors.HourlyData

	Partial Friend Class ProgressView
		Inherits System.Windows.Forms.UserControl

		'UserControl overrides dispose to clean up the component list.
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		Public WithEvents ProgBar As System.Windows.Forms.ProgressBar
		Public WithEvents ProgressLabel As System.Windows.Forms.Label

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.ProgressLabel = New System.Windows.Forms.Label()
			Me.ProgBar = New System.Windows.Forms.ProgressBar()
			Me.SuspendLayout()
			'
			'ProgressLabel
			'
			Me.ProgressLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.ProgressLabel.Location = New System.Drawing.Point(34, 18)
			Me.ProgressLabel.Name = "ProgressLabel"
			Me.ProgressLabel.Size = New System.Drawing.Size(100, 16)
			Me.ProgressLabel.TabIndex = 0
			'
			'ProgBar
			'
			Me.ProgBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.ProgBar.Location = New System.Drawing.Point(34, 34)
			Me.ProgBar.Name = "ProgBar"
			Me.ProgBar.Size = New System.Drawing.Size(100, 20)
			Me.ProgBar.TabIndex = 1
			'
			'ProgressView
			'
			Me.Controls.Add(Me.ProgBar)
			Me.Controls.Add(Me.ProgressLabel)
			Me.Name = "ProgressView"
			Me.Size = New System.Drawing.Size(168, 72)
			Me.ResumeLayout(False)

		End Sub

	End Class

End Namespace
