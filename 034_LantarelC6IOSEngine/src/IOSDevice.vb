' Turns a device's communication-fault and clock-change events from the base device core into
' records in the site's alarm database. The constructor subscribes two handlers to the base
' events. These share one lock, so creating a new fault alarm and inactivating the current one
' never interleave. At most one serious fault alarm is held open per device. A new fault always
' closes the previous one first. EraseHDR writes a trigger value to the device's ERASEHDR
' channels.
Imports Lantarel.C6.DBIL
Imports Lantarel.C6.Messages

Public Class IOSDevice
  Inherits IOCore.IOSDeviceCore


  Private mParent As IOSMain

  ''' <summary>
  ''' The currently open serious comm fault alarm, or Nothing when none is open; read and written
  ''' only under mCommFaultAlarmLockObject.
  ''' </summary>
  Private mCommFaultAlarm As DBIL.F40.Alarm
  Private mCommFaultAlarmLockObject As Object

#Region "- - - - - - -    Constructor   - - - - - - - - - - "

  Friend Sub New(ByVal parent As IOSMain, ByVal configRecord As DBIL.F40.ConfigIO6Device)
    MyBase.New(parent, configRecord.DeviceID, configRecord.DeviceName, configRecord.DriverName, configRecord.PLCType, configRecord.Connection, configRecord.WatchdogTimeout, configRecord.Failover)
    mParent = parent
    ' The lock object is created before the handlers are attached, so a handler can never lock on
    ' Nothing.
    mCommFaultAlarmLockObject = New Object()
    AddHandler NewCommFaultAlarm, AddressOf NewCommFaultAlarm_Handler
    AddHandler InactivateCommFaultAlarm, AddressOf InactivateCommFaultAlarm_Handler
  End Sub

  Private Sub NewCommFaultAlarm_Handler(ByVal sender As Object, ByVal e As IOCore.IOSDeviceCore.NewCommFaultAlarmArgs)
    Try
      SyncLock mCommFaultAlarmLockObject
        'Inactivate the existing comm fault alarm record, immediately
        InactivateCommFaultAlarmRecord()

        Dim timestamp As Date = Date.Now
        ' A serious fault gets an Alarm-severity record with no end time, and it is kept so it can
        ' be inactivated later. A non-serious fault gets an Event record whose start and end are
        ' both the same timestamp. That record is not kept and never changes mCommFaultAlarm.
        If e.IsSerious Then
          MessageRaising.RaiseMessage(SeverityLevel.ERR_LOW_LEVEL, "C6IOS-0359", "New comm fault alarm for device " & DeviceID & " '" & DeviceName & "': " & e.Message)
          mCommFaultAlarm = mParent.DBIL.CedarDBAlarms.CreateNewAlarmRecord(mParent.SiteID, "COMM", DBIL.F40.AlarmSeverityEnum.Alarm, e.Message, timestamp, Nothing, Nothing, Nothing, e.LocationID)
        Else

          MessageRaising.RaiseMessage(SeverityLevel.ERR_LOW_LEVEL, "C6IOS-0360", "New comm fault alarm for device " & DeviceID & " '" & DeviceName & "': " & e.Message)
          mParent.DBIL.CedarDBAlarms.CreateNewAlarmRecord(mParent.SiteID, "COMM", DBIL.F40.AlarmSeverityEnum.Event, e.Message, timestamp, timestamp, Nothing, Nothing, e.LocationID)
        End If

      End SyncLock
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.ERR_LOW_LEVEL, "C6IOS-0357", "Cannot create comm fault alarm for device " & DeviceID & " '" & DeviceName & "'", ex)
    End Try
  End Sub

  Private Sub InactivateCommFaultAlarm_Handler(ByVal sender As Object, ByVal e As IOCore.IOSDeviceCore.InactivateCommFaultAlarmArgs)
    SyncLock mCommFaultAlarmLockObject
      ' With no event arguments, the record is inactivated with a Nothing message.
      If e Is Nothing Then
        InactivateCommFaultAlarmRecord()
      Else
        InactivateCommFaultAlarmRecord(e.Message)
      End If
    End SyncLock
  End Sub

  ''' <summary>
  ''' Callers hold mCommFaultAlarmLockObject. Does nothing when no alarm is open.
  ''' </summary>
  Private Sub InactivateCommFaultAlarmRecord(Optional ByVal dasMsg As String = Nothing)
    If mCommFaultAlarm IsNot Nothing Then
      Try
        MessageRaising.RaiseMessage(SeverityLevel.ERR_LOW_LEVEL, "C6IOS-0360", "Inactivating comm fault alarm for device " & DeviceID & " '" & DeviceName & "' " & dasMsg)
        mCommFaultAlarm.Inactivate(mParent.DBIL.CedarDBAlarms, dasMsg)
      Catch ex As Exception
        MessageRaising.RaiseMessage(SeverityLevel.ERR_LOW_LEVEL, "C6IOS-0358", "Cannot deactivate comm fault alarm for device " & DeviceID & " '" & DeviceName & "'", ex)
      End Try
      ' Cleared even when Inactivate throws, so the next fault starts a fresh record instead of
      ' retrying the old one.
      mCommFaultAlarm = Nothing
    End If
  End Sub

#End Region

#Region "- - - - - - -    Channels Manager Access      - - - - - - - - - - "
  Public ReadOnly Property Parent() As IOSMain
    <DebuggerStepThrough()> _
    Get
      Return mParent
    End Get
  End Property

#End Region

  Private Sub DeviceClockChangedHandler(ByVal sender As Object, ByVal e As IOCore.IOSDeviceCore.DeviceClockChangedEventArgs) Handles MyBase.DeviceClockChanged
    ' Clock changes are logged as COMM Event entries stamped with the local time, not as alarms
    ' that need closing.
    mParent.DBIL.CedarDBAlarms.WriteStrToAlarmLog(mParent.SiteID, ZZDateMethods.NowLocal(), e.Msg, "COMM", DBIL.F40.AlarmSeverityEnum.Event, Nothing, e.MsgSource)
  End Sub

  Public Sub EraseHDR()
    Try
      Dim channels As New List(Of IOCore.IOSChannelCore)()
      ' A DeviceID of 0 matches every channel. For example, device 0 collects the ERASEHDR
      ' channels of all devices, while device 3 collects only its own.
      For Each currentChannel As IOCore.IOSChannelCore In mParent.ChannelsManager.Channels.Values
        If (currentChannel.DeviceID = DeviceID) OrElse (DeviceID = 0) Then
          If currentChannel.HasAttribute("ERASEHDR") Then
            channels.Add(currentChannel)
          End If
        End If
      Next

      ' Matching channels are collected before anything is written, so nothing is written when
      ' none qualify.
      If channels.Count = 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.DIRECTIVE_ERROR, "C6IOS-0310", "Cannot erase HDR data for device " & DeviceID & " '" & DeviceName & "' because no ERASEHDR channels are defined for this device.")
        Return
      End If

      For Each chan As IOCore.IOSChannelCore In channels
        chan.Write("EraseHDR [C6IOS-0311]", "1", False)
      Next

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.ERR_LOW_LEVEL, "C6IOS-0312", "Cannot erase HDR data for device " & DeviceID, ex)
    End Try

  End Sub

End Class
