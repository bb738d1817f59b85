Imports System.ComponentModel

Partial Class MessageWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MessageWindow))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFile = New System.Windows.Forms.MenuItem()
        Me.mnuFile_Close = New System.Windows.Forms.MenuItem()
        Me.mnuEdit = New System.Windows.Forms.MenuItem()
        Me.mnuEdit_Copy = New System.Windows.Forms.MenuItem()
        Me.mnuEdit_Clear = New System.Windows.Forms.MenuItem()
        Me.mnuOptions = New System.Windows.Forms.MenuItem()
        Me.mnuOptions_AutoSelectNewest = New System.Windows.Forms.MenuItem()
        Me.mnuOptions_ShowNewMsgs = New System.Windows.Forms.MenuItem()
        Me.listviewMessages = New System.Windows.Forms.ListView()
        Me.columnHeaderTStamp = New System.Windows.Forms.ColumnHeader()
        Me.columnHeaderMessage = New System.Windows.Forms.ColumnHeader()
        Me.timer20Sec = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuEdit, Me.mnuOptions})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile_Close})
        Me.mnuFile.Text = "&File"
        '
        'mnuFile_Close
        '
        Me.mnuFile_Close.Index = 0
        Me.mnuFile_Close.Text = "&Close"
        '
        'mnuEdit
        '
        Me.mnuEdit.Index = 1
        Me.mnuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEdit_Copy, Me.mnuEdit_Clear})
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuEdit_Copy
        '
        Me.mnuEdit_Copy.Index = 0
        Me.mnuEdit_Copy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.mnuEdit_Copy.Text = "&Copy"
        '
        'mnuEdit_Clear
        '
        Me.mnuEdit_Clear.Index = 1
        Me.mnuEdit_Clear.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.mnuEdit_Clear.Text = "C&lear"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 2
        Me.mnuOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptions_AutoSelectNewest, Me.mnuOptions_ShowNewMsgs})
        Me.mnuOptions.Text = "&Options"
        '
        'mnuOptions_AutoSelectNewest
        '
        Me.mnuOptions_AutoSelectNewest.Index = 0
        Me.mnuOptions_AutoSelectNewest.RadioCheck = True
        Me.mnuOptions_AutoSelectNewest.Text = "Auto Select Newest Message"
        '
        'mnuOptions_ShowNewMsgs
        '
        Me.mnuOptions_ShowNewMsgs.Checked = True
        Me.mnuOptions_ShowNewMsgs.Index = 1
        Me.mnuOptions_ShowNewMsgs.RadioCheck = True
        Me.mnuOptions_ShowNewMsgs.Text = "Collect and Display New Messages"
        '
        'listviewMessages
        '
        Me.listviewMessages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.columnHeaderTStamp, Me.columnHeaderMessage})
        Me.listviewMessages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listviewMessages.FullRowSelect = True
        Me.listviewMessages.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.listviewMessages.Location = New System.Drawing.Point(0, 0)
        Me.listviewMessages.Name = "listviewMessages"
        Me.listviewMessages.Size = New System.Drawing.Size(636, 158)
        Me.listviewMessages.TabIndex = 0
        Me.listviewMessages.UseCompatibleStateImageBehavior = False
        Me.listviewMessages.View = System.Windows.Forms.View.Details
        '
        'columnHeaderTStamp
        '
        Me.columnHeaderTStamp.Text = "Timestamp"
        Me.columnHeaderTStamp.Width = 120
        '
        'columnHeaderMessage
        '
        Me.columnHeaderMessage.Text = "Message"
        Me.columnHeaderMessage.Width = 360
        '
        'timer20Sec
        '
        Me.timer20Sec.Interval = 20000
        '
        'MessageWindow
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(636, 158)
        Me.Controls.Add(Me.listviewMessages)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "MessageWindow"
        Me.ShowInTaskbar = False
        Me.Text = "Messages"
        Me.ResumeLayout(False)

    End Sub
#Region "Properties"

    Private WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents listviewMessages As System.Windows.Forms.ListView
    Friend WithEvents columnHeaderTStamp As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnHeaderMessage As System.Windows.Forms.ColumnHeader
    Private WithEvents timer20Sec As System.Windows.Forms.Timer
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile_Close As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEdit_Copy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEdit_Clear As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions_AutoSelectNewest As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions_ShowNewMsgs As System.Windows.Forms.MenuItem
#End Region
End Class
