<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageWindow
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MessageWindow))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuClose = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuClear = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSelectNewest = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCollectMessages = New System.Windows.Forms.ToolStripMenuItem
        Me.lstvMessages = New System.Windows.Forms.ListView
        Me.ColumnTimestamp = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnMessages = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuOptions})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(528, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClose})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuClose
        '
        Me.mnuClose.Name = "mnuClose"
        Me.mnuClose.Size = New System.Drawing.Size(103, 22)
        Me.mnuClose.Text = "&Close"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopy, Me.mnuClear})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(39, 20)
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuCopy
        '
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.Size = New System.Drawing.Size(102, 22)
        Me.mnuCopy.Text = "&Copy"
        '
        'mnuClear
        '
        Me.mnuClear.Name = "mnuClear"
        Me.mnuClear.Size = New System.Drawing.Size(102, 22)
        Me.mnuClear.Text = "C&lear"
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSelectNewest, Me.mnuCollectMessages})
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(61, 20)
        Me.mnuOptions.Text = "&Options"
        '
        'mnuSelectNewest
        '
        Me.mnuSelectNewest.CheckOnClick = True
        Me.mnuSelectNewest.Name = "mnuSelectNewest"
        Me.mnuSelectNewest.Size = New System.Drawing.Size(256, 22)
        Me.mnuSelectNewest.Text = "Auto Select Newest Message"
        '
        'mnuCollectMessages
        '
        Me.mnuCollectMessages.Checked = True
        Me.mnuCollectMessages.CheckOnClick = True
        Me.mnuCollectMessages.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuCollectMessages.Name = "mnuCollectMessages"
        Me.mnuCollectMessages.Size = New System.Drawing.Size(256, 22)
        Me.mnuCollectMessages.Text = "Collect and Display New Messages"
        '
        'lstvMessages
        '
        Me.lstvMessages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnTimestamp, Me.ColumnMessages})
        Me.lstvMessages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstvMessages.Location = New System.Drawing.Point(0, 24)
        Me.lstvMessages.Name = "lstvMessages"
        Me.lstvMessages.Size = New System.Drawing.Size(528, 352)
        Me.lstvMessages.TabIndex = 1
        Me.lstvMessages.UseCompatibleStateImageBehavior = False
        Me.lstvMessages.View = System.Windows.Forms.View.Details
        '
        'ColumnTimestamp
        '
        Me.ColumnTimestamp.Text = "Timestamp"
        Me.ColumnTimestamp.Width = 126
        '
        'ColumnMessages
        '
        Me.ColumnMessages.Text = "Messages"
        Me.ColumnMessages.Width = 389
        '
        'MessageWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(528, 376)
        Me.Controls.Add(Me.lstvMessages)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MessageWindow"
        Me.Text = "Messages"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectNewest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCollectMessages As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lstvMessages As System.Windows.Forms.ListView
    Friend WithEvents ColumnTimestamp As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnMessages As System.Windows.Forms.ColumnHeader
End Class
