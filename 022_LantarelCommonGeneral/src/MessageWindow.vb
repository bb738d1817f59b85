' Shows messages as timestamped, colored rows in a list view that keeps at most MaxEntries rows,
' dropping the oldest first. Every AddEntry overload funnels into the full one. That method
' marshals to the UI thread when called from another thread and does nothing while the
' collect-messages menu item is unchecked. A close by the user only hides the window, so the same
' instance keeps receiving entries and can be shown again.
Imports System.Text

Namespace Lantarel.Common.General
''' <summary>
''' AddCalranexEventMessage has the same signature as LantarelMessage, so it can be attached
''' directly as a handler.
''' </summary>
Public Class MessageWindow

    Public Enum MessageWindowIcon
        CedarPlain
        Breeze75
    End Enum
    Delegate Sub AddEntryCallback(ByVal tstamp As DateTime, ByVal msg As String, ByVal msgcolor As System.Drawing.Color)
    Delegate Sub ClearEntriesCallback()


    Private mMaxEntries As Integer
    Private mIcon As MessageWindowIcon


    Private Sub MessageWindow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only user closes are turned into hiding; closes for other reasons, such as application
        ' shutdown, go ahead.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
        mMaxEntries = 200
        mIcon = MessageWindowIcon.CedarPlain
    End Sub

    Public Property MaxEntries() As Integer
        Get
            Return mMaxEntries
        End Get
        Set(ByVal value As Integer)
            ' Values below 1 are ignored. Lowering the limit does not trim existing rows until the
            ' next entry is added.
            If value >= 1 Then mMaxEntries = value
        End Set
    End Property

    Public Property WindowIcon() As MessageWindowIcon
        Get
            Return mIcon
        End Get
        Set(ByVal Value As MessageWindowIcon)
            ' mIcon starts as CedarPlain without Me.Icon being assigned, so setting CedarPlain
            ' first leaves the form's icon unchanged.
            If Value <> mIcon Then
                Select Case Value
                    Case MessageWindowIcon.CedarPlain
                        Me.Icon = My.Resources.CedarPlain
                        mIcon = Value
                    Case MessageWindowIcon.Breeze75
                        Me.Icon = My.Resources.Breeze75
                        mIcon = Value
                    Case Else
                        ' do nothing.
                End Select
            End If
        End Set
    End Property


    Public Sub ClearMessages()
        ' Invoke blocks the calling thread until the UI thread has cleared the list.
        If Me.InvokeRequired Then
            Dim d As New ClearEntriesCallback(AddressOf ClearMessages)
            Me.Invoke(d)
        Else
            lstvMessages.BeginUpdate()
            lstvMessages.Items.Clear()
            lstvMessages.EndUpdate()
        End If

    End Sub

    Public Sub AddEntry(ByVal tstamp As DateTime, ByVal msg As String, ByVal msgcolor As System.Drawing.Color)
        ' The collect check is made on the calling thread, before any marshaling.
        If mnuCollectMessages.Checked Then
            If Me.InvokeRequired Then
                ' We're on the wrong thread.
                Dim d As New AddEntryCallback(AddressOf AddEntry)
                Me.Invoke(d, tstamp, msg, msgcolor)
            Else
                lstvMessages.BeginUpdate()

                Dim lvitem As ListViewItem
                lvitem = New ListViewItem(tstamp.ToString)
                ' The timestamp goes in the first column and the message in the second, both drawn
                ' in msgcolor.
                lvitem.SubItems.Add(msg).ForeColor = msgcolor
                lvitem.ForeColor = msgcolor
                lstvMessages.Items.Add(lvitem)
                If mnuSelectNewest.Checked Then
                    lstvMessages.FocusedItem = lvitem
                    lstvMessages.FocusedItem.EnsureVisible()
                End If

                ' A loop, rather than a single removal, also trims any excess left by a lowered
                ' MaxEntries. With 200 rows and the limit just lowered to 100, adding one entry
                ' removes the 101 oldest rows.
                Do While lstvMessages.Items.Count > mMaxEntries
                    lstvMessages.Items.RemoveAt(0)
                Loop

                lstvMessages.EndUpdate()

            End If
        End If
    End Sub

    Public Sub AddEntry(ByVal msg As String)
        AddEntry(DateTime.Now, msg, System.Drawing.SystemColors.WindowText)
    End Sub

    Public Sub AddEntry(ByVal msg As String, ByVal msgcolor As System.Drawing.Color)
        AddEntry(DateTime.Now, msg, msgcolor)
    End Sub

    Public Sub AddEntry(ByVal tstamp As DateTime, ByVal msg As String)
        AddEntry(tstamp, msg, System.Drawing.SystemColors.WindowText)
    End Sub

    Public Sub AddCalranexEventMessage(ByVal sender As Object, ByVal e As MessageEventArgs)
        With e
            ' Error and serious-error messages are shown in red and all others in the default
            ' window text color. The timestamp is the time this handler runs.
            If .IsError OrElse .IsSeriousError Then
                AddEntry(DateTime.Now, .TextAndSeverity, System.Drawing.Color.Red)
            Else
                AddEntry(DateTime.Now, .TextAndSeverity, System.Drawing.SystemColors.WindowText)
            End If
        End With
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        Me.Visible = False
    End Sub

    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        Dim str As New StringBuilder
        For Each lvi As ListViewItem In lstvMessages.Items
            ' Each row is copied as timestamp, comma and message, one row per line, with no
            ' quoting of commas inside the message.
            str.AppendLine( _
                String.Format("{0},{1}", _
                    lvi.SubItems(0).Text, lvi.SubItems(1).Text))
        Next
        My.Computer.Clipboard.SetText(str.ToString, TextDataFormat.UnicodeText)
    End Sub

    Private Sub mnuClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClear.Click
        Call ClearMessages()
    End Sub

End Class
End Namespace
