Namespace Lantarel.Breeze.UI.Editors.HourlyData

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class EditorData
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
        Me.components = New System.ComponentModel.Container()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gcHours = New Xceed.Grid.GridControl()
        Me.HourlyDataToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ButtonEdit = New System.Windows.Forms.ToolStripButton()
        Me.ButtonSave = New System.Windows.Forms.ToolStripButton()
        Me.ButtonRecheck = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cboSelectedRowFilter = New System.Windows.Forms.ToolStripComboBox()
        Me.gcConflicts = New Xceed.Grid.GridControl()
        Me.ConflictsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ButtonShowSeriousConflicts = New System.Windows.Forms.ToolStripButton()
        Me.ButtonShowOnlineWarningConflicts = New System.Windows.Forms.ToolStripButton()
        Me.ButtonShowOfflineWarningConflicts = New System.Windows.Forms.ToolStripButton()
        Me.ButtonShowInfoConflicts = New System.Windows.Forms.ToolStripButton()
        Me.ToolTipForGrid = New System.Windows.Forms.ToolTip(Me.components)
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.gcHours, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HourlyDataToolStrip.SuspendLayout()
        CType(Me.gcConflicts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConflictsToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gcHours)
        Me.SplitContainer1.Panel1.Controls.Add(Me.HourlyDataToolStrip)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gcConflicts)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ConflictsToolStrip)
        Me.SplitContainer1.Size = New System.Drawing.Size(593, 340)
        Me.SplitContainer1.SplitterDistance = 220
        Me.SplitContainer1.TabIndex = 0
        '
        'gcHours
        '
        Me.gcHours.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcHours.Location = New System.Drawing.Point(0, 25)
        Me.gcHours.Name = "gcHours"
        Me.gcHours.Size = New System.Drawing.Size(593, 195)
        Me.gcHours.TabIndex = 1
        '
        'HourlyDataToolStrip
        '
        Me.HourlyDataToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.HourlyDataToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.ToolStripSeparator1, Me.ButtonEdit, Me.ButtonSave, Me.ButtonRecheck, Me.ToolStripSeparator2, Me.cboSelectedRowFilter})
        Me.HourlyDataToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.HourlyDataToolStrip.Name = "HourlyDataToolStrip"
        Me.HourlyDataToolStrip.Size = New System.Drawing.Size(593, 25)
        Me.HourlyDataToolStrip.TabIndex = 0
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Text = "Hourly Data"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'ButtonEdit
        '
        Me.ButtonEdit.Name = "ButtonEdit"
        Me.ButtonEdit.Text = "Edit Hours..."
        Me.ButtonEdit.ToolTipText = "Edit the data behind the selected hours"
        '
        'ButtonSave
        '
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.ToolTipText = "Save changes and check for conflicts again"
        '
        'ButtonRecheck
        '
        Me.ButtonRecheck.Name = "ButtonRecheck"
        Me.ButtonRecheck.Text = "Recheck"
        Me.ButtonRecheck.ToolTipText = "Reload data and conflicts"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'cboSelectedRowFilter
        '
        Me.cboSelectedRowFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSelectedRowFilter.Name = "cboSelectedRowFilter"
        Me.cboSelectedRowFilter.Size = New System.Drawing.Size(160, 25)
        Me.cboSelectedRowFilter.ToolTipText = "Hours to display"
        '
        'gcConflicts
        '
        Me.gcConflicts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcConflicts.Location = New System.Drawing.Point(0, 25)
        Me.gcConflicts.Name = "gcConflicts"
        Me.gcConflicts.ReadOnly = True
        Me.gcConflicts.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.gcConflicts.Size = New System.Drawing.Size(593, 91)
        Me.gcConflicts.TabIndex = 1
        '
        'ConflictsToolStrip
        '
        Me.ConflictsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ConflictsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel2, Me.ToolStripSeparator3, Me.ButtonShowSeriousConflicts, Me.ButtonShowOnlineWarningConflicts, Me.ButtonShowOfflineWarningConflicts, Me.ButtonShowInfoConflicts})
        Me.ConflictsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ConflictsToolStrip.Name = "ConflictsToolStrip"
        Me.ConflictsToolStrip.Size = New System.Drawing.Size(593, 25)
        Me.ConflictsToolStrip.TabIndex = 0
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Text = "Conflicts"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'ButtonShowSeriousConflicts
        '
        Me.ButtonShowSeriousConflicts.Checked = True
        Me.ButtonShowSeriousConflicts.CheckOnClick = True
        Me.ButtonShowSeriousConflicts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ButtonShowSeriousConflicts.Name = "ButtonShowSeriousConflicts"
        Me.ButtonShowSeriousConflicts.Text = "Serious"
        Me.ButtonShowSeriousConflicts.ToolTipText = "Show or hide serious conflicts"
        '
        'ButtonShowOnlineWarningConflicts
        '
        Me.ButtonShowOnlineWarningConflicts.CheckOnClick = True
        Me.ButtonShowOnlineWarningConflicts.Name = "ButtonShowOnlineWarningConflicts"
        Me.ButtonShowOnlineWarningConflicts.Text = "Online Warnings"
        Me.ButtonShowOnlineWarningConflicts.ToolTipText = "Show or hide warnings for online hours"
        '
        'ButtonShowOfflineWarningConflicts
        '
        Me.ButtonShowOfflineWarningConflicts.CheckOnClick = True
        Me.ButtonShowOfflineWarningConflicts.Name = "ButtonShowOfflineWarningConflicts"
        Me.ButtonShowOfflineWarningConflicts.Text = "Offline Warnings"
        Me.ButtonShowOfflineWarningConflicts.ToolTipText = "Show or hide warnings for offline hours"
        '
        'ButtonShowInfoConflicts
        '
        Me.ButtonShowInfoConflicts.CheckOnClick = True
        Me.ButtonShowInfoConflicts.Name = "ButtonShowInfoConflicts"
        Me.ButtonShowInfoConflicts.Text = "Info"
        Me.ButtonShowInfoConflicts.ToolTipText = "Show or hide information about the hourly data"
        '
        'EditorData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "EditorData"
        Me.Size = New System.Drawing.Size(593, 340)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.gcHours, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HourlyDataToolStrip.ResumeLayout(False)
        Me.HourlyDataToolStrip.PerformLayout()
        CType(Me.gcConflicts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConflictsToolStrip.ResumeLayout(False)
        Me.ConflictsToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents gcHours As Xceed.Grid.GridControl
    Friend WithEvents HourlyDataToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonRecheck As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cboSelectedRowFilter As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents gcConflicts As Xceed.Grid.GridControl
    Friend WithEvents ConflictsToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonShowSeriousConflicts As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonShowOnlineWarningConflicts As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonShowOfflineWarningConflicts As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonShowInfoConflicts As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolTipForGrid As System.Windows.Forms.ToolTip

End Class

End Namespace
