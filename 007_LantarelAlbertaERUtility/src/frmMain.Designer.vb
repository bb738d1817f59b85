<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuMessages = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportSelection1 = New Lantarel.AlbertaERUtility.ReportSelection()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabReport = New System.Windows.Forms.TabPage()
        Me.ReportCreate1 = New Lantarel.AlbertaERUtility.ReportCreate()
        Me.tabStationStatus = New System.Windows.Forms.TabPage()
        Me.SSEditor1 = New Lantarel.AlbertaERUtility.SSEditor()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tabReport.SuspendLayout()
        Me.tabStationStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMessages})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(720, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'mnuMessages
        '
        Me.mnuMessages.Name = "mnuMessages"
        Me.mnuMessages.Text = "&Messages"
        '
        'ReportSelection1
        '
        Me.ReportSelection1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportSelection1.Location = New System.Drawing.Point(0, 24)
        Me.ReportSelection1.Name = "ReportSelection1"
        Me.ReportSelection1.Size = New System.Drawing.Size(720, 61)
        Me.ReportSelection1.TabIndex = 1
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabReport)
        Me.TabControl1.Controls.Add(Me.tabStationStatus)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 85)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(720, 515)
        Me.TabControl1.TabIndex = 2
        '
        'tabReport
        '
        Me.tabReport.Controls.Add(Me.ReportCreate1)
        Me.tabReport.Location = New System.Drawing.Point(4, 22)
        Me.tabReport.Name = "tabReport"
        Me.tabReport.Size = New System.Drawing.Size(712, 489)
        Me.tabReport.Text = "Report"
        '
        'ReportCreate1
        '
        Me.ReportCreate1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportCreate1.Location = New System.Drawing.Point(0, 0)
        Me.ReportCreate1.Name = "ReportCreate1"
        Me.ReportCreate1.Size = New System.Drawing.Size(712, 489)
        '
        'tabStationStatus
        '
        Me.tabStationStatus.Controls.Add(Me.SSEditor1)
        Me.tabStationStatus.Location = New System.Drawing.Point(4, 22)
        Me.tabStationStatus.Name = "tabStationStatus"
        Me.tabStationStatus.Size = New System.Drawing.Size(712, 489)
        Me.tabStationStatus.Text = "Station Status"
        '
        'SSEditor1
        '
        Me.SSEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SSEditor1.Location = New System.Drawing.Point(0, 0)
        Me.SSEditor1.Name = "SSEditor1"
        Me.SSEditor1.Size = New System.Drawing.Size(712, 489)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 600)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ReportSelection1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "Alberta Electronic Reporting Utility"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.tabReport.ResumeLayout(False)
        Me.tabStationStatus.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuMessages As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportSelection1 As Lantarel.AlbertaERUtility.ReportSelection
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabReport As System.Windows.Forms.TabPage
    Friend WithEvents ReportCreate1 As Lantarel.AlbertaERUtility.ReportCreate
    Friend WithEvents tabStationStatus As System.Windows.Forms.TabPage
    Friend WithEvents SSEditor1 As Lantarel.AlbertaERUtility.SSEditor

End Class
