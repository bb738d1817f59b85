' Displays timestamped, colored log entries in a list view and accepts them from any thread by
' marshaling each call onto the UI thread. Every entry that is shown enables a timer, and its tick
' trims the oldest rows back to MaxEntries, so the list can briefly hold more than the cap. Two
' menu toggles decide whether new entries are kept and whether the newest row takes focus. Closing
' the window only hides it unless AppIsClosing has been set first.
Imports Port = Lantarel.C6.Messages.Port
Imports ISS = Lantarel.C6.IOS.DataObjects
Imports Connection = Lantarel.C6.Messages.Connection
Imports ModeType = Lantarel.C6.Messages.C6Mode.ModeType
Imports Lantarel.C6.IOS.DataObjects


Public Class MessageWindow

#Region "Class Variables"
    ''' <summary>
    ''' This cap is enforced only when the timer ticks, not when an entry is inserted.
    ''' </summary>
    Private mMaxEntries As Integer = 200
    ''' <summary>
    ''' Set this to True before closing the form for real; while it is False, the Closing handler
    ''' cancels the close and hides the form.
    ''' </summary>
    Public AppIsClosing As Boolean
#End Region

    ''' <summary>
    ''' Has the same signature as the four-argument AddEntry, so Invoke can re-enter that overload
    ''' on the UI thread.
    ''' </summary>
    Private Delegate Sub AddEntryCallback(ByVal itemTStamp As DateTime, ByVal itemDescription As String, ByVal itemColor As System.Drawing.Color)

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Properties"
    Public Property MaxEntries() As Integer
        Get
            Return mMaxEntries
        End Get
        Set(ByVal Value As Integer)
            ' Values below 1 are ignored and the previous cap stays, so the trim loop can never
            ' empty the list.
            If Value < 1 Then Exit Property

            mMaxEntries = Value
        End Set
    End Property
#End Region

#Region "Methods"
    Public Sub ClearEntries()
        listviewMessages.Items.Clear()
    End Sub
    Public Sub AddEntry(ByVal itemDescription As String)
        AddEntry(DateTime.Now, itemDescription, System.Drawing.SystemColors.WindowText)
    End Sub
    Public Sub AddEntry(ByVal dtmTStamp As DateTime, ByVal itemDescription As String)
        AddEntry(dtmTStamp, itemDescription, System.Drawing.SystemColors.WindowText)
    End Sub
    Public Sub AddEntry(ByVal itemDescription As String, ByVal itemColor As System.Drawing.Color)
        AddEntry(DateTime.Now, itemDescription, itemColor)
    End Sub
    ''' <summary>
    ''' Every other overload ends here. Invoke is synchronous, so a background caller waits until
    ''' the row has been added on the UI thread.
    ''' </summary>
    Public Sub AddEntry(ByVal itemTStamp As DateTime, ByVal itemDescription As String, ByVal itemColor As System.Drawing.Color)
        If listviewMessages.InvokeRequired Then
            Dim d As New AddEntryCallback(AddressOf AddEntry)
            Me.Invoke(d, New Object() {itemTStamp, itemDescription, itemColor})
        Else
            ' While this option is unchecked, entries are dropped rather than held back, so they
            ' never appear when it is checked again.
            If Not mnuOptions_ShowNewMsgs.Checked Then Exit Sub

            listviewMessages.BeginUpdate()
            ' add and format the entry
            Dim itemEntry As New ListViewItem(itemTStamp.ToString)
            ' SubItems.Add returns the new subitem, so the With block colors the description
            ' column, which the copy handler reads at index 1.
            With itemEntry.SubItems.Add(itemDescription)
                .ForeColor = itemColor
            End With
            itemEntry.ForeColor = itemColor

            ' add the entry to the message window
            listviewMessages.Items.Add(itemEntry)

            listviewMessages.EndUpdate()

            ' determine if there is a need to move the highlight to the last item:
            If mnuOptions_AutoSelectNewest.Checked Then
                listviewMessages.FocusedItem = itemEntry
            End If
            ' With auto-select off, the view still scrolls to whichever row already has focus.
            If Not (listviewMessages.FocusedItem Is Nothing) Then
                listviewMessages.FocusedItem.EnsureVisible()
            End If
            ' note the following start the timer for deleting
            ' items (trimming size) after the passed interval
            ' has elapsed
            timer20Sec.Enabled = True
        End If

    End Sub

#End Region

#Region "Event Handlers"


    ''' <summary>
    ''' Runs once and then disables itself. With MaxEntries 200 and 230 rows, it removes index 0
    ''' thirty times and leaves the newest 200.
    ''' </summary>
    Private Sub timer20Sec_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer20Sec.Tick
        ' shrink down items (messages) down to the max
        With listviewMessages
            .BeginUpdate()
            ' in the event that more "new" items were added
            ' to the queue, trim some of the first items in
            ' the queue
            Do While .Items.Count > mMaxEntries
                .Items.RemoveAt(0)
            Loop
            .EndUpdate()
        End With
        timer20Sec.Enabled = False
    End Sub


#End Region


    Private Sub mnuEdit_Clear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEdit_Clear.Click
        ' Clear Event Handler
        listviewMessages.Items.Clear()
    End Sub

    Private Sub mnuFile_Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFile_Close.Click
        Me.Hide()
        Exit Sub
    End Sub

    Private Sub MessageWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancelling keeps the form and its entries alive so it can be shown again.
        If Not AppIsClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    Private Sub mnuOptions_AutoSelectNewest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions_AutoSelectNewest.Click
        mnuOptions_AutoSelectNewest.Checked = Not mnuOptions_AutoSelectNewest.Checked
    End Sub

    Private Sub mnuOptions_ShowNewMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions_ShowNewMsgs.Click
        mnuOptions_ShowNewMsgs.Checked = Not mnuOptions_ShowNewMsgs.Checked
    End Sub

    Private Sub mnuEdit_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEdit_Copy.Click
        Dim clipboardData As New Text.StringBuilder
        For Each liItem As ListViewItem In listviewMessages.Items
            ' Relies on every row having a description subitem at index 1, which AddEntry always
            ' adds.
            clipboardData.AppendLine(String.Format("{0}{1}{2}", liItem.Text, ControlChars.Tab, liItem.SubItems.Item(1).Text))
        Next
        My.Computer.Clipboard.SetText(clipboardData.ToString, TextDataFormat.UnicodeText)
    End Sub
End Class
