' Ties one IOS channel to an inherited alarm. The constructor fills the alarm's category,
' severity, description, group and source from the channel and its alarm attribute. It then keeps
' the channel so that each successful read completion turns the channel's first value into a
' Boolean alarm state.
Imports Lantarel.C6.Messages.MessageRaising
Imports Lantarel.C6.IOS.Engine.IOCore
Imports Lantarel.C6.IOS.Engine.IOCore.IOSChannelCore

Friend Class AlarmMonitorForChannel
    Inherits AlarmMonitor

    Private WithEvents mChannel As IOSChannel


    Public Sub New(ByVal parent As IOSMain, ByVal channel As IOSChannel, ByVal alarmAttribute As IOSChannelAlarmAttribute)
        MyBase.New(parent, Not IOSChannelAttributeMethods.GetIsAlarm0(alarmAttribute))

        Debug.Assert(alarmAttribute <> IOSChannelAlarmAttribute.Unknown, "C6IOS-0218")

        AlarmCategory = IOSChannelAttributeAlarmMethods.GetAlarmCategory(alarmAttribute)

        Dim unitName As String = Nothing
        If (parent.UnitNames.AreMultipleUnitsDefined AndAlso channel.UnitId <> 0) Then
            unitName = parent.UnitNames.GetUnitName(parent.SiteID, channel.UnitId)
        End If

        ' The unit name prefixes the description only when several units are defined, the unit id
        ' is non-zero and the lookup returns a non-empty name, giving "Unit: Channel"; otherwise
        ' the bare channel name is used.
        If Not String.IsNullOrEmpty(unitName) Then
            AlarmDescription = String.Format("{0}: {1}", unitName, channel.ChannelName)
        Else
            AlarmDescription = channel.ChannelName
        End If

        If channel.UnitId <> 0 Then
            AlarmGroup = channel.UnitId.ToString
        End If

        AlarmSeverity = IOSChannelAttributeAlarmMethods.GetAlarmSeverity(alarmAttribute)
        AlarmSource = "Channel " & channel.ChannelID
        mChannel = channel
    End Sub

    Private Sub OnRequestComplete(ByVal sender As Object, ByVal e As ChannelRequestCompleteEventArgs) Handles mChannel.RequestComplete
        Try
            If e.Succeeded Then
                Dim value As Object = mChannel.Value.Value(0)
                ' Only the first element of the value is used. Convert.ToBoolean maps numeric 0 to
                ' False and any other number to True. A string that is not a Boolean literal
                ' throws, and the catch leaves the alarm state unchanged.
                If value IsNot Nothing AndAlso TypeOf value Is IConvertible Then
                    Dim newState As Boolean = Convert.ToBoolean(value)
                    UpdateAlarmState(New Nullable(Of Boolean)(newState))
                End If
            End If
        Catch ex As Exception
            'Intentional NOOP.
        End Try
    End Sub
End Class
