Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class XMLGridEditor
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
		Me.GridControl1 = New Xceed.Grid.GridControl
		Me.dataRowTemplate1 = New Xceed.Grid.DataRow
		Me.GroupByRow1 = New Xceed.Grid.GroupByRow
		Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow
		Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
		Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
		CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'GridControl1
		'
		Me.GridControl1.DataRowTemplate = Me.dataRowTemplate1
		Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.GridControl1.FixedHeaderRows.Add(Me.GroupByRow1)
		Me.GridControl1.FixedHeaderRows.Add(Me.ColumnManagerRow1)
		Me.GridControl1.Location = New System.Drawing.Point(0, 0)
		Me.GridControl1.Name = "GridControl1"
		Me.GridControl1.Size = New System.Drawing.Size(323, 233)
		Me.GridControl1.TabIndex = 0
		'
		'OpenFileDialog1
		'
		Me.OpenFileDialog1.AddExtension = False
		Me.OpenFileDialog1.Title = "Open File"
		'
		'XMLGridEditor
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.GridControl1)
		Me.Name = "XMLGridEditor"
		Me.Size = New System.Drawing.Size(323, 233)
		CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents GridControl1 As Xceed.Grid.GridControl
	Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
	Friend WithEvents GroupByRow1 As Xceed.Grid.GroupByRow
	Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
	Private WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
	Private WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog

End Class
