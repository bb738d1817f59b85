Public Class ChannelRow

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Read/Write Support"

    'Read enabled/write disabled
    'Write enabled/read disabled

    Private Sub ReadRowCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReadRowCheckbox.CheckedChanged
        UpdateEnabledStatus()

    End Sub
    Public Sub UpdateEnabledStatus()
        ValueTextbox.ReadOnly = ReadRowCheckbox.Checked
        If ReadRowCheckbox.Checked = False Then
            ' Switching to write mode clears the time, so no stale read time sits beside a typed
            ' value.
            TimestampTextbox.Text = Nothing
        End If
        WriteButton.Enabled = Not ReadRowCheckbox.Checked
    End Sub
#End Region

    ''' <summary>
    ''' Refreshes only in read mode, so a value being typed for writing is never overwritten by a
    ''' refresh.
    ''' </summary>
    Public Sub UpdateChannelData(ByVal ios As Engine.IOSMain)
        Dim ChannelID As Integer = Nothing
        Dim parsed As Boolean = True

        'Check to see if the Read checkbox is checked
        If Not ReadRowCheckbox.Checked Then Exit Sub


        'Check to make sure we can parse the ChannelID
        If Not Integer.TryParse(ChannelIDTextbox.Text, ChannelID) Then
            If ReadRowCheckbox.Checked Then ValueTextbox.Text = "???"
            TimestampTextbox.Text = "???"
            Exit Sub
        End If

        'Make sure that channel exists
        Dim channel As Engine.IOCore.IOSChannelCore = Nothing
        If Not ios.ChannelsManager.Channels.TryGetValue(ChannelID, channel) Then
            If ReadRowCheckbox.Checked Then ValueTextbox.Text = "???"
            TimestampTextbox.Text = "(channel not defined)"
            Exit Sub
        End If

        'Update the value
        If channel.Value Is Nothing Then
            ValueTextbox.Text = "(Nothing)"
        Else
            ValueTextbox.Text = channel.Value.ToString
        End If

        'Update Timestamp
        If channel.Timestamp = Nothing Then
            TimestampTextbox.Text = "---"
        Else
            ' HH gives a 24-hour clock with no AM/PM part.
            TimestampTextbox.Text = channel.Timestamp.ToString("yyyy/MM/dd HH:mm:ss")

        End If

    End Sub


#Region "Write Button Support"
    Public Class WriteToChannelEventArgs
        Inherits EventArgs
        Public Property ChannelID As Integer
        Public Property Value As String
    End Class
    Public Event WriteToChannel(ByVal sender As Object, ByVal e As WriteToChannelEventArgs)
    Private Sub WriteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WriteButton.Click
        Dim ChannelID As Integer = Nothing
        Dim parsed As Boolean = True

        'Check to make sure we can parse the ChannelID
        If Not Integer.TryParse(ChannelIDTextbox.Text, ChannelID) Then
            parsed = False
        End If

        ' An unparseable channel ID makes the click do nothing, with no message.
        If parsed Then
            Dim args As New WriteToChannelEventArgs
            args.ChannelID = ChannelID
            args.Value = ValueTextbox.Text
            ' The value is sent exactly as typed; no conversion or range check happens here.
            RaiseEvent WriteToChannel(Me, args)
        End If
    End Sub

#End Region


End Class
