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
        Me.components = New System.ComponentModel.Container
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.gcCalibrations = New Xceed.Grid.GridControl
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow
        Me.GroupByRow1 = New Xceed.Grid.GroupByRow
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow
        Me.CalibrationDataToolStrip = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ButtonPrevious = New System.Windows.Forms.ToolStripButton
        Me.ButtonNext = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ButtonEdit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ButtonRerun = New System.Windows.Forms.ToolStripButton
        Me.ButtonSave = New System.Windows.Forms.ToolStripButton
        Me.ButtonDeleteDuplicate = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.cboSelectedRowFilter = New System.Windows.Forms.ToolStripComboBox
        Me.cboSelectedComponentFilter = New System.Windows.Forms.ToolStripComboBox
        Me.gcConflicts = New Xceed.Grid.GridControl
        Me.dataRowTemplate2 = New Xceed.Grid.DataRow
        Me.GroupByRow2 = New Xceed.Grid.GroupByRow
        Me.ColumnManagerRow2 = New Xceed.Grid.ColumnManagerRow
        Me.ConflictsToolStrip = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.ButtonShowSeriousConflicts = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ButtonShowWarningConflicts = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.ButtonShowInfoConflicts = New System.Windows.Forms.ToolStripButton
        Me.ButtonSaveConflicts = New System.Windows.Forms.ToolStripButton
        Me.ToolTipForGrid = New System.Windows.Forms.ToolTip(Me.components)
        Me.SaveConflictsFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.gcCalibrations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CalibrationDataToolStrip.SuspendLayout()
        CType(Me.gcConflicts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.SplitContainer1.Panel1.Controls.Add(Me.gcCalibrations)
        Me.SplitContainer1.Panel1.Controls.Add(Me.CalibrationDataToolStrip)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gcConflicts)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ConflictsToolStrip)
        Me.SplitContainer1.Size = New System.Drawing.Size(593, 340)
        Me.SplitContainer1.SplitterDistance = 194
        Me.SplitContainer1.TabIndex = 0
        '
        'gcCalibrations
        '
        Me.gcCalibrations.DataRowTemplate = Me.dataRowTemplate1
        Me.gcCalibrations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcCalibrations.FixedHeaderRows.Add(Me.GroupByRow1)
        Me.gcCalibrations.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.gcCalibrations.Location = New System.Drawing.Point(0, 25)
        Me.gcCalibrations.Name = "gcCalibrations"
        Me.gcCalibrations.Size = New System.Drawing.Size(593, 169)
        Me.gcCalibrations.TabIndex = 1
        '
        'dataRowTemplate1
        '
        '
        'GroupByRow1
        '
        '
        'ColumnManagerRow1
        '
        '
        'CalibrationDataToolStrip
        '
        Me.CalibrationDataToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.CalibrationDataToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.ToolStripSeparator1, Me.ButtonPrevious, Me.ButtonNext, Me.ToolStripSeparator2, Me.ButtonEdit, Me.ToolStripSeparator3, Me.ButtonRerun, Me.ButtonSave, Me.ButtonDeleteDuplicate, Me.ToolStripSeparator4, Me.cboSelectedRowFilter, Me.cboSelectedComponentFilter})
        Me.CalibrationDataToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.CalibrationDataToolStrip.Name = "CalibrationDataToolStrip"
        Me.CalibrationDataToolStrip.Size = New System.Drawing.Size(593, 25)
        Me.CalibrationDataToolStrip.TabIndex = 0
        Me.CalibrationDataToolStrip.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AutoSize = False
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(130, 22)
        Me.ToolStripLabel1.Text = "Calibration Data"
        Me.ToolStripLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ButtonPrevious
        '
        Me.ButtonPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonPrevious.Image = My.Resources.Resources.arrow_up_green
        Me.ButtonPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonPrevious.Name = "ButtonPrevious"
        Me.ButtonPrevious.Size = New System.Drawing.Size(23, 22)
        Me.ButtonPrevious.Text = "Previous Conflict"
        Me.ButtonPrevious.ToolTipText = "Find previous test with conflict"
        '
        'ButtonNext
        '
        Me.ButtonNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonNext.Image = My.Resources.Resources.arrow_down_green
        Me.ButtonNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.Size = New System.Drawing.Size(23, 22)
        Me.ButtonNext.Text = "Next Conflict"
        Me.ButtonNext.ToolTipText = "Find next test with conflict"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ButtonEdit
        '
        Me.ButtonEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonEdit.Image = My.Resources.Resources.pencil2
        Me.ButtonEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonEdit.Name = "ButtonEdit"
        Me.ButtonEdit.Size = New System.Drawing.Size(23, 22)
        Me.ButtonEdit.Text = "Edit"
        Me.ButtonEdit.ToolTipText = "Edit selected test(s)"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'ButtonRerun
        '
        Me.ButtonRerun.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonRerun.Image = My.Resources.Resources.refresh
        Me.ButtonRerun.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonRerun.Name = "ButtonRerun"
        Me.ButtonRerun.Size = New System.Drawing.Size(23, 22)
        Me.ButtonRerun.Text = "Refresh"
        Me.ButtonRerun.ToolTipText = "Reload data and conflicts"
        '
        'ButtonSave
        '
        Me.ButtonSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonSave.Image = My.Resources.Resources.disk_blue
        Me.ButtonSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(23, 22)
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.ToolTipText = "Save changes"
        '
        'ButtonDeleteDuplicate
        '
        Me.ButtonDeleteDuplicate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonDeleteDuplicate.Image = My.Resources.Resources.delete
        Me.ButtonDeleteDuplicate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonDeleteDuplicate.Name = "ButtonDeleteDuplicate"
        Me.ButtonDeleteDuplicate.Size = New System.Drawing.Size(23, 22)
        Me.ButtonDeleteDuplicate.Text = "Duplicate"
        Me.ButtonDeleteDuplicate.ToolTipText = "Delete marked duplicate test from database"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'cboSelectedRowFilter
        '
        Me.cboSelectedRowFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSelectedRowFilter.Items.AddRange(New Object() {"All hours", "Conflict hours only", "Online hours only"})
        Me.cboSelectedRowFilter.Name = "cboSelectedRowFilter"
        Me.cboSelectedRowFilter.Size = New System.Drawing.Size(121, 25)
        Me.cboSelectedRowFilter.ToolTipText = "Calibration data to display"
        '
        'cboSelectedComponentFilter
        '
        Me.cboSelectedComponentFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSelectedComponentFilter.Name = "cboSelectedComponentFilter"
        Me.cboSelectedComponentFilter.Size = New System.Drawing.Size(121, 25)
        '
        'gcConflicts
        '
        Me.gcConflicts.DataRowTemplate = Me.dataRowTemplate2
        Me.gcConflicts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcConflicts.FixedHeaderRows.Add(Me.GroupByRow2)
        Me.gcConflicts.FixedHeaderRows.Add(Me.ColumnManagerRow2)
        Me.gcConflicts.Location = New System.Drawing.Point(0, 25)
        Me.gcConflicts.Name = "gcConflicts"
        Me.gcConflicts.Size = New System.Drawing.Size(593, 117)
        Me.gcConflicts.TabIndex = 1
        '
        'dataRowTemplate2
        '
        '
        'GroupByRow2
        '
        '
        'ColumnManagerRow2
        '
        '
        'ConflictsToolStrip
        '
        Me.ConflictsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ConflictsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel2, Me.ToolStripSeparator5, Me.ButtonShowSeriousConflicts, Me.ToolStripSeparator6, Me.ButtonShowWarningConflicts, Me.ToolStripSeparator7, Me.ButtonShowInfoConflicts, Me.ButtonSaveConflicts})
        Me.ConflictsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ConflictsToolStrip.Name = "ConflictsToolStrip"
        Me.ConflictsToolStrip.Size = New System.Drawing.Size(593, 25)
        Me.ConflictsToolStrip.TabIndex = 0
        Me.ConflictsToolStrip.Text = "ToolStrip1"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.AutoSize = False
        Me.ToolStripLabel2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(130, 22)
        Me.ToolStripLabel2.Text = "Conflicts"
        Me.ToolStripLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'ButtonShowSeriousConflicts
        '
        Me.ButtonShowSeriousConflicts.Checked = True
        Me.ButtonShowSeriousConflicts.CheckOnClick = True
        Me.ButtonShowSeriousConflicts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ButtonShowSeriousConflicts.Image = My.Resources.Resources.delete
        Me.ButtonShowSeriousConflicts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonShowSeriousConflicts.Name = "ButtonShowSeriousConflicts"
        Me.ButtonShowSeriousConflicts.Size = New System.Drawing.Size(71, 22)
        Me.ButtonShowSeriousConflicts.Text = "0 Serious"
        Me.ButtonShowSeriousConflicts.ToolTipText = "Show or hide serious conflicts"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ButtonShowWarningConflicts
        '
        Me.ButtonShowWarningConflicts.Checked = True
        Me.ButtonShowWarningConflicts.CheckOnClick = True
        Me.ButtonShowWarningConflicts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ButtonShowWarningConflicts.Image = My.Resources.Resources.warning
        Me.ButtonShowWarningConflicts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonShowWarningConflicts.Name = "ButtonShowWarningConflicts"
        Me.ButtonShowWarningConflicts.Size = New System.Drawing.Size(76, 22)
        Me.ButtonShowWarningConflicts.Text = "0 Warning"
        Me.ButtonShowWarningConflicts.ToolTipText = "Show or hide warning conflicts"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'ButtonShowInfoConflicts
        '
        Me.ButtonShowInfoConflicts.Checked = True
        Me.ButtonShowInfoConflicts.CheckOnClick = True
        Me.ButtonShowInfoConflicts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ButtonShowInfoConflicts.Image = My.Resources.Resources.information2
        Me.ButtonShowInfoConflicts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonShowInfoConflicts.Name = "ButtonShowInfoConflicts"
        Me.ButtonShowInfoConflicts.Size = New System.Drawing.Size(56, 22)
        Me.ButtonShowInfoConflicts.Text = "0 Info"
        Me.ButtonShowInfoConflicts.ToolTipText = "Show or hide info about calibration data"
        '
        'ButtonSaveConflicts
        '
        Me.ButtonSaveConflicts.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ButtonSaveConflicts.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonSaveConflicts.Image = My.Resources.Resources.disk_yellow
        Me.ButtonSaveConflicts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonSaveConflicts.Name = "ButtonSaveConflicts"
        Me.ButtonSaveConflicts.Size = New System.Drawing.Size(23, 22)
        Me.ButtonSaveConflicts.Text = "Save"
        Me.ButtonSaveConflicts.ToolTipText = "Save conflicts to file"
        '
        'SaveConflictsFileDialog
        '
        Me.SaveConflictsFileDialog.DefaultExt = "txt"
        Me.SaveConflictsFileDialog.Filter = "Text Files|*.txt|All files|*.*"
        Me.SaveConflictsFileDialog.Title = "Save Conflicts"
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
        CType(Me.gcCalibrations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CalibrationDataToolStrip.ResumeLayout(False)
        Me.CalibrationDataToolStrip.PerformLayout()
        CType(Me.gcConflicts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConflictsToolStrip.ResumeLayout(False)
        Me.ConflictsToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents CalibrationDataToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ConflictsToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolTipForGrid As System.Windows.Forms.ToolTip
    Friend WithEvents SaveConflictsFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonDeleteDuplicate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonRerun As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cboSelectedRowFilter As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonShowSeriousConflicts As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonShowWarningConflicts As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonShowInfoConflicts As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonSaveConflicts As System.Windows.Forms.ToolStripButton
    Friend WithEvents gcCalibrations As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents GroupByRow1 As Xceed.Grid.GroupByRow
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents gcConflicts As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate2 As Xceed.Grid.DataRow
    Friend WithEvents GroupByRow2 As Xceed.Grid.GroupByRow
    Friend WithEvents ColumnManagerRow2 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents cboSelectedComponentFilter As System.Windows.Forms.ToolStripComboBox

    Public Event RecheckConflictsClicked As RecheckConflictsClickedEventHandler

    Friend Const MCONST_CONFLICTCOLUMN_TSTAMP As String = "TimeStamp"
    Friend Const MCONST_CONFLICTCOLUMN_ICON As String = "ConflictIcon"
    Friend Const MCONST_CONFLICTCOLUMN_DESC As String = "Description"
    Friend Const MCONST_CALCOLUMN_TSTAMP As String = "TimeStamp"
    Friend Const MCONST_CALCOLUMN_USP As String = "UnitName"
    Friend Const MCONST_CALCOLUMN_PARAM As String = "ParamName"
    Friend Const MCONST_CALCOLUMN_CALTYPE As String = "CalType"
    Friend Const MCONST_CALCOLUMN_ICON As String = "Icon"
    Friend Const MCONST_CALCOLUMN_CID As String = "CID"
    Friend Const MCONST_CALCOLUMN_SCALE As String = "Scale"
    Friend Const MCONST_CALCOLUMN_PASS As String = "Passed"
    Friend Const MCONST_CALCOLUMN_SPAN As String = "InstSpan"
    Friend Const MCONST_CALCOLUMN_ONLINE As String = "Online"
    Friend Const MCONST_CALCOLUMN_ZEROREF As String = "ZeroRef"
    Friend Const MCONST_CALCOLUMN_ZEROMEAS As String = "ZeroMeas"
    Friend Const MCONST_CALCOLUMN_ZERODUP As String = "ZeroDuplicate"
    Friend Const MCONST_CALCOLUMN_ZEROTIME As String = "ZeroInjTime"
    Friend Const MCONST_CALCOLUMN_SPANREF As String = "SpanRef"
    Friend Const MCONST_CALCOLUMN_SPANMEAS As String = "SpanMeas"
    Friend Const MCONST_CALCOLUMN_SPANDUP As String = "SpanDuplicate"
    Friend Const MCONST_CALCOLUMN_SPANTIME As String = "SpanInjTime"
    Friend Const MCONST_CALCOLUMN_SPANCYL_ID As String = "SpanCylID"
    Friend Const MCONST_CALCOLUMN_SPANCYL_EXP As String = "SpanCylExp"
    Friend Const MCONST_CALCOLUMN_SPANCYL_VENDOR As String = "SpanCylVendor"
    Friend Const MCONST_CALCOLUMN_SPANCYL_GASTYPE As String = "SpanCylGasType"
    Friend Const MCONST_ROWSELECT_ALL As String = "All Tests"
    Friend Const MCONST_ROWSELECT_CONFLICTS As String = "Conflict Tests Only"
    Friend Const MCONST_ROWSELECT_ONLINE As String = "Online Tests Only"
    Friend Const MCONST_ROWSELECT_OFFLINE As String = "Offline Tests Only"
    Friend Const MCONST_ROWSELECT_DUPLICATES As String = "Duplicate Tests"
    Friend Const MCONST_ROWSELECT_ALLCOMPS As String = "All Components"
    Friend Const MCONST_ROWSELECT_COMPFORMAT As String = "{0}CID {1} ({2}{3})"
    Friend Const MCONST_TIMEFORMAT As String = "yyyy/MM/dd h:mm tt"
    Friend Const MCONST_DATEFORMAT As String = "yyyy/MM/dd"

    Private mSeriousColor As System.Drawing.Color
    Private mWarningColor As System.Drawing.Color
    Private mEditedColor As System.Drawing.Color
    Private mCalColor As System.Drawing.Color
    Private mZeroColor As System.Drawing.Color
    Private mUpscaleColor As System.Drawing.Color
    Private mMP As Lantarel.Breeze.XmlMonPlan.MonitoringPlan
    Private mCalibrations As List(Of Lantarel.Breeze.DataImport.IDailyQAData)
    Private mConflicts As Lantarel.Breeze.ConflictCheck.CalConflictList
    Private mDI As Lantarel.Common.CedarAxBridge.DIWrapper
    Private mAllowedEditsByComponentType As Dictionary(Of Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType, List(Of CalibrationEditor.CalibrationFieldEdits.CalEditField))
    Private mWorkFolder As String
End Class
