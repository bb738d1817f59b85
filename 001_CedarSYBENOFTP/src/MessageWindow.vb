''' <summary>
''' Shows a log of messages in a list view, one row per message with its timestamp, each in its own
''' colour. Any thread may call AddEntry or ClearMessages; calls from another thread are re-run on
''' the form's thread through Invoke, which blocks until done. The list holds at most MaxEntries
''' rows and drops the oldest first. When the user closes the form it is only hidden, and its menu
''' can hide it, clear it or copy all rows to the clipboard.
''' </summary>
Public Class MessageWindow

    Public Delegate Sub AddEntryCallback(ByVal tstamp As Date, ByVal msg As String, ByVal msgcolor As Color)
    Public Delegate Sub ClearEntriesCallback()

    Private mMaxEntries As Integer = 200

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub MessageWindow_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'do not quit the app
        If e.CloseReason = CloseReason.UserClosing Then
            ' Cancelling the user's close keeps the form and its rows so it can be shown again;
            ' other close reasons, such as application exit, go through.
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Property MaxEntries() As Integer
        Get
            Return mMaxEntries
        End Get
        Set(ByVal value As Integer)
            ' Values below 1 are silently ignored, so the cap is always at least one row.
            If value >= 1 Then mMaxEntries = value
        End Set
    End Property

    Public Sub ClearMessages()

        'allow thread-safe access from other threads
        If Me.InvokeRequired Then
            Dim cb As New ClearEntriesCallback(AddressOf ClearMessages)
            Me.Invoke(cb, New Object() {})
        Else
            lstvMessages.BeginUpdate()
            lstvMessages.Items.Clear()
            lstvMessages.EndUpdate()
        End If

    End Sub

    Public Sub AddEntry(ByVal tstamp As Date, ByVal msg As String, ByVal msgcolor As Color)

        ' When collecting is switched off, the message is dropped before any thread switch
        ' happens.
        If Not mnuCollectMessages.Checked Then Exit Sub

        'allow thread-safe access from other threads
        If Me.InvokeRequired Then
            Dim cb As New AddEntryCallback(AddressOf AddEntry)
            Me.Invoke(cb, New Object() {tstamp, msg, msgcolor})
        Else
            lstvMessages.BeginUpdate()
            Dim newItem As New ListViewItem(tstamp.ToString)
            Dim newSubitem As ListViewItem.ListViewSubItem = newItem.SubItems.Add(msg)
            newSubitem.ForeColor = msgcolor
            lstvMessages.Items.Add(newItem)
            If mnuSelectNewest.Checked Then
                lstvMessages.FocusedItem = newItem
                lstvMessages.FocusedItem.EnsureVisible()
            End If
            ' Trims from the front, so with the default cap of 200, adding the 201st row removes
            ' the oldest one.
            While lstvMessages.Items.Count > mMaxEntries
                lstvMessages.Items.RemoveAt(0)
            End While
            lstvMessages.EndUpdate()
        End If

    End Sub

    Public Sub AddEntry(ByVal msg As String)
        AddEntry(Now, msg, SystemColors.WindowText)
    End Sub

    Public Sub AddEntry(ByVal msg As String, ByVal msgcolor As Color)
        AddEntry(Now, msg, msgcolor)
    End Sub

    Public Sub AddEntry(ByVal tstamp As Date, ByVal msg As String)
        AddEntry(tstamp, msg, SystemColors.WindowText)
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        Me.Visible = False
    End Sub

    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        Dim newClp As New Text.StringBuilder
        Dim LVI As ListViewItem
        For Each LVI In lstvMessages.Items
            ' Each row becomes "timestamp,message", and commas inside the message are not escaped.
            newClp.AppendLine(String.Format("{0},{1}", LVI.SubItems(0).Text, LVI.SubItems(1).Text))
        Next
        ' Nothing is placed on the clipboard when the list is empty.
        If newClp.Length > 0 Then
            My.Computer.Clipboard.SetText(newClp.ToString, TextDataFormat.UnicodeText)
        End If
    End Sub

    Private Sub mnuClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClear.Click
        ClearMessages()
    End Sub

End Class
