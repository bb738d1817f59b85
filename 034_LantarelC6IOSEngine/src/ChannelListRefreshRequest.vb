' Wraps the core channel-list refresh request together with a message record GUID, whose string
' form also goes to the base constructor. When the base raises Done, the outcome is written back
' to the matching realtime database message row. On success, the affected channels are then dumped
' through the parent. OnDone acts only on the Done and DoneAborted states; any other state is
' reported as an error. Exceptions inside the handler are raised as messages rather than
' propagated.
Imports Lantarel.C6.DBIL
Imports Lantarel.C6.IOS.Engine.IOCore
Imports Lantarel.C6.Messages
Imports Lantarel.C6.Messages.MessageRaising


Public Class ChannelListRefreshRequest
    Inherits ChannelListRefreshRequestCore

    Private mParent As IOSMain
    Private mMsgRecordGuid As Guid


    Public Sub New(ByVal parent As IOSMain, ByVal channelList As String, ByVal msgRecordGuid As Guid)

        ' add new constructor code after base class constructor call (avoid multiple Nothing requests)
        MyBase.New(parent, channelList, msgRecordGuid.ToString)

        mParent = parent
        mMsgRecordGuid = msgRecordGuid

    End Sub


    Public ReadOnly Property MsgRecordGuid() As Guid
        Get
            Return mMsgRecordGuid
        End Get
    End Property

    Private Sub OnDone(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Done
        Try
            Select Case State
                Case ChannelListRefreshRequestState.Done, ChannelListRefreshRequestState.DoneAborted

                    ' Guid.Empty means no message row is tracked, so the database update is
                    ' skipped, but the channel dump below still runs.
                    If (mMsgRecordGuid <> Guid.Empty) Then
                        ' Updates both the State and Result fields. Success is 1 for Done and 0
                        ' for DoneAborted: in VB, CInt(True) is -1, which Math.Abs turns into 1,
                        ' while CInt(False) is 0. The timestamp is local time in yyyy-MM-dd
                        ' HH:mm:ss form.
                        If mParent.DBIL.CedarDBRealtime.UpdateMsgState(mParent.SiteID, _
                                                                       mMsgRecordGuid, _
                                                                       "DONE", _
                                                                       String.Format( _
                                                                        "<Success>{0}</Success>" _
                                                                        & "<DoneTStamp>{1}</DoneTStamp>", _
                                                                        CStr(Math.Abs(CInt(State = ChannelListRefreshRequestState.Done))), _
                                                                        ZZDateMethods.NowLocal.ToString("yyyy-MM-dd HH:mm:ss") _
                                                                        ), _
                                                                        CedarDBRealtime.UpdateMsgStateFields.State _
                                                                        Or CedarDBRealtime.UpdateMsgStateFields.Result _
                                                                       ) _
                                                                       Then
                            RaiseMessage( _
                                SeverityLevel.DataTrace, _
                                "C6IOS-0280", _
                                "Changed channel list refresh request msg state to DONE", _
                                New String() {"ChannelList=" & ChannelList, "GUID=" & mMsgRecordGuid.ToString} _
                                )
                        Else
                            RaiseMessage( _
                                SeverityLevel.Error, _
                                "C6IOS-0281", _
                                "Could not change msg state to DONE", _
                                New String() {"ChannelList=" & ChannelList, "GUID=" & mMsgRecordGuid.ToString} _
                                )
                        End If
                    End If

                    ' Success condition. Do channel dump for affected channels (all defined channels, or none at all).

                    If State = ChannelListRefreshRequestState.Done Then
                        ' ** Time to do channel re-read.
                        Dim affectedChannels As IList(Of Integer) = ChannelsAffected()

                        ' An empty list is reported as an error instead of being dumped, so
                        ' nothing is re-read in that case.
                        If (affectedChannels.Count <> 0) Then
                            mParent.PerformChannelDump(affectedChannels)
                        Else
                            RaiseMessage( _
                                SeverityLevel.Error, _
                                "C6IOS-0302", _
                                "Could not dump channels; no channels in list", _
                                New String() {"ChannelList=" & ChannelList, "GUID=" & mMsgRecordGuid.ToString} _
                                )
                        End If
                    End If

                ' Reached if Done fires in any other state; only a message is raised, with no
                ' database update and no dump.
                Case Else
                    RaiseMessage( _
                        SeverityLevel.Error, _
                        "C6IOS-0307", _
                        String.Format("Unknown state '{0}'; Done event should only be raised for a ""done"" state", State), _
                        New String() {"ChannelList=" & ChannelList} _
                        )
            End Select

        Catch exc As Exception
            ' Failures from the database update or the channel dump land here and are not rethrown
            ' to whatever raised Done.
            RaiseMessage( _
                SeverityLevel.Error, _
                "C6IOS-0308", _
                String.Format("Channel list refresh request failed. List='{0}'", ChannelList), _
                exc _
                )
        End Try
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated Dispose calls no-ops. Base disposal runs only on the explicit
        ' path; with disposing False, the object is just marked disposed.
        If Not Me.disposedValue Then
            If disposing Then
                MyBase.Dispose(disposing)
            End If
        End If
        Me.disposedValue = True
    End Sub
#End Region

End Class
