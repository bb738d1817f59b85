' Loads channel definitions for this site from the configuration database into the inherited
' channel collection, keyed by channel ID. Each configuration record becomes an IOSChannel. A
' failing channel is logged and skipped so the others still load. After loading,
' SetupChannelAlarmMonitors sets up alarm monitoring, but only on channels that carry attributes.
Imports Lantarel.C6.DBIL
Imports Lantarel.C6.Messages


Public Class IOSChannelsManager
  Inherits IOCore.IOSChannelsManagerBase

  Private mParent As IOSMain

  <DebuggerStepThrough()> _
Friend Sub New(ByVal parent As IOSMain)
    MyBase.New(parent)
    mParent = parent
  End Sub

  Protected Overrides Sub LoadDefinitions()
    ' A Static local in an instance method persists per instance, so a second call on the same
    ' manager asserts and returns without adding channels again.
    Static definitionsLoadedBefore As Boolean

    If definitionsLoadedBefore Then
      System.Diagnostics.Debug.Assert(False, "[C6IOS-0009]")
      Return
    End If
    definitionsLoadedBefore = True

    Dim records As IDictionary(Of Integer, ConfigIO6Channel)
    records = mParent.DBIL.CedarDBConfig.GetIOS6ChannelRecords(mParent.SiteID)

    If records Is Nothing Then
      MessageRaising.RaiseMessage(SeverityLevel.ERR_SYSTEM_ERROR, "C6IOS-0010", "Could not load channels from the configuration")
      Return
    End If

    ' An empty result is reported but not treated as fatal; the loop below simply adds nothing.
    If records.Count = 0 Then
      MessageRaising.RaiseMessage(SeverityLevel.ERR_SYSTEM_ERROR, "C6IOS-0011", "No channels are defined in the configuration")
    End If
    For Each currentConfig As ConfigIO6Channel In records.Values
      ' Any exception from constructing or adding one channel is logged with its ID, and the loop
      ' goes on to the next record.
      Try
        Dim newChannel As New IOSChannel(mParent, currentConfig)
        mChannels.Add(newChannel.ChannelID, newChannel)
      Catch ex As Exception
        'The logic is that problems with one channel should not prevent other channels from being loaded.  
        'We will log the problem then continue.
        MessageRaising.RaiseMessage(SeverityLevel.ERR_LOW_LEVEL, "C6IOS-0012", "Cannot load channel " & currentConfig.ChannelID & ".", ex)
      End Try
    Next

  End Sub

  Friend Sub SetupChannelAlarmMonitors()
    For Each chan As IOSChannel In mChannels.Values
      ' Channels whose Attributes is Nothing or has zero length get no alarm monitor.
      If chan.Attributes IsNot Nothing AndAlso chan.Attributes.Length <> 0 Then
        chan.SetupAlarmMonitor()
      End If
    Next
  End Sub

End Class
