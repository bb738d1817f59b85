Option Strict On
Option Explicit On

Public Class MessageWindow
    Private mMaxEntries As Integer = 200
    Public AppIsClosing As Boolean

    Public Property MaxEntries() As Integer
        Get
            Return mMaxEntries
        End Get
        Set(ByVal Value As Integer)
            ' Values below 1 are ignored and the previous limit stays.
            If Value >= 1 Then
                mMaxEntries = Value
            End If
        End Set
    End Property
    Public Sub ClearEntries()
        Me.listviewMessages.Items.Clear()
    End Sub

    Public Sub AddEntry(ByVal itemDescription As String)
        AddEntry(DateTime.Now, itemDescription, SystemColors.WindowText)
    End Sub

    Public Sub AddEntry(ByVal dtmTStamp As DateTime, ByVal itemDescription As String)
        AddEntry(dtmTStamp, itemDescription, SystemColors.WindowText)
    End Sub

    Public Sub AddEntry(ByVal itemDescription As String, ByVal itemColor As Color)
        AddEntry(DateTime.Now, itemDescription, itemColor)
    End Sub

    Public Sub AddEntry(ByVal itemTStamp As DateTime, ByVal itemDescription As String, ByVal itemColor As Color)
        Dim anItem As ListViewItem

        ' Don't add an item unless they want the item list
        '    updated (since no user is currently looking at 
        '    it).
        If Me.mnuOptions_ShowNewMsgs.Checked = False Then
            ' While collection is paused, new messages are dropped, not queued.
            Exit Sub
        End If

        ' Add the item 
        Me.listviewMessages.BeginUpdate()
        ' The timestamp text uses the current culture's date format.
        anItem = New ListViewItem(itemTStamp.ToString)
        With anItem.SubItems.Add(itemDescription)
            .ForeColor = itemColor
        End With
        anItem.ForeColor = itemColor
        Me.listviewMessages.Items.Add(anItem)
        Me.listviewMessages.EndUpdate()
        If Me.mnuOptions_AutoSelectNewest.Checked = True Then
            Me.listviewMessages.FocusedItem = anItem
        End If
        ' Scrolls to the focused entry, which is the newest only when auto-select is on; otherwise
        ' the view stays on the entry the user focused.
        If Not Me.listviewMessages.FocusedItem Is Nothing Then
            Me.listviewMessages.FocusedItem.EnsureVisible()
        End If
        ' If it is the first entry, initialize the timer so the 
        '   list isn't left full but with no new entries being
        '   saved for a long time (while the user goes to lunch 
        '   for example).
        Me.timer20Sec.Enabled = True
    End Sub

    Private Sub timer20Sec_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer20Sec.Tick
        ' This timer lets me escape potential error conditions
        '   that would cause the list to remain long after it
        '   should have been cleared (like If the user steps
        '   away from the computer).
        Me.listviewMessages.BeginUpdate()
        ' Trimming happens only here, up to 20 seconds after an entry is added, so the list can
        ' exceed MaxEntries until then. Index 0 is the oldest entry; with 230 items and a limit of
        ' 200, the 30 oldest are removed.
        While Me.listviewMessages.Items.Count > mMaxEntries
            Me.listviewMessages.Items.RemoveAt(0)
        End While
        Me.listviewMessages.EndUpdate()
        Me.timer20Sec.Enabled = False
    End Sub

    Private Sub mnuEdit_Clear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEdit_Clear.Click
        Me.listviewMessages.Items.Clear()
    End Sub

    Private Sub mnuFile_Close_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile_Close.Click
        ' Close the window.
        Me.Hide()
    End Sub

    Private Sub MessageWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The form only hides unless AppIsClosing was set to True before shutdown, so it keeps its
        ' entries while hidden.
        If Not Me.AppIsClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    Private Sub mnuOptions_AutoSelectNewest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_AutoSelectNewest.Click
        ' TOGGLE the check value on this menu item.
        Me.mnuOptions_AutoSelectNewest.Checked = Not Me.mnuOptions_AutoSelectNewest.Checked
    End Sub

    Private Sub mnuOptions_ShowNewMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions_ShowNewMsgs.Click
        ' TOGGLE the check value on this menu item.
        Me.mnuOptions_ShowNewMsgs.Checked = Not Me.mnuOptions_ShowNewMsgs.Checked
    End Sub

    Private Sub mnuEdit_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEdit_Copy.Click
        Dim aRow As ListViewItem
        Dim sb As New System.Text.StringBuilder

        ' Put the listview items into a string for placement in
        '   the clipboard, separated with tabs and line feeds.
        For Each aRow In Me.listviewMessages.Items
            ' Every row built by AddEntry has a message sub-item, so index 1 exists.
            sb.AppendLine(String.Format("{0}{1}{2}", aRow.Text, ControlChars.Tab, aRow.SubItems(1).Text))
        Next

        ' Place the string in the clipboard
        If sb.Length > 0 Then My.Computer.Clipboard.SetText(sb.ToString, TextDataFormat.UnicodeText)
    End Sub
End Class
