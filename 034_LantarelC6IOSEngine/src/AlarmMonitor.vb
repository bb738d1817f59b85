Imports Lantarel.C6.Messages

''' <summary>
''' Encapsulation of monitoring and alarming on a boolean value that might be "alarmed on" when it is true or when it is false.
''' </summary>
''' <remarks></remarks>
Public Class AlarmMonitor
  ''' <summary>
  ''' Watches one on/off value and keeps at most one open alarm record for it; the polarity is
  ''' fixed when the monitor is constructed.
  ''' </summary>
  Protected mParent As IOSMain

  Private mAlarmDescription As String
  Private mAlarmCategory As String
  Private mAlarmSeverity As DBIL.F40.AlarmSeverityEnum
  Private mAlarmGroup As String
  Private mAlarmSource As String
  Private mAlarmWhenTrue As Boolean

  ''' <summary>
  ''' Set only when a reading with a value arrives, so it stays at Date.MinValue until the first
  ''' such reading.
  ''' </summary>
  Private mTimestampOfLastUpdate As Date
  ''' <summary>
  ''' Nothing means no open alarm record; IsAlarmActive is derived from this field alone.
  ''' </summary>
  Private mActiveAlarm As DBIL.F40.Alarm

  Public Sub New(ByVal parent As IOSMain, Optional ByVal alarmWhenTrue As Boolean = True)
    mParent = parent
    mAlarmWhenTrue = alarmWhenTrue
  End Sub

  ''' <summary>
  ''' Returns true if the alarm condition is true when the monitored value is true; returns false if the alarm condition is true when the monitored value is false.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property AlarmWhenTrue() As Boolean
    <System.Diagnostics.DebuggerStepThrough()> _
    Get
      Return mAlarmWhenTrue
    End Get
  End Property

  ''' <summary>
  ''' Detailed description of the alarm.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>
  ''' </remarks>
  Public Property AlarmDescription() As String
    <System.Diagnostics.DebuggerStepThrough()> _
    Get
      Return mAlarmDescription
    End Get
    <System.Diagnostics.DebuggerStepThrough()> _
    Set(ByVal value As String)
      mAlarmDescription = value
    End Set
  End Property

  ''' <summary>
  ''' Reference to channeldevice, etc -- usually something like "device 1 Channel 11".
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property AlarmSource() As String
    <System.Diagnostics.DebuggerStepThrough()> _
    Get
      Return mAlarmSource
    End Get
    <System.Diagnostics.DebuggerStepThrough()> _
    Set(ByVal value As String)
      mAlarmSource = value
    End Set
  End Property


  ''' <summary>
  ''' The category of the alarm.  
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>
  ''' Recognized categores are documented in , and these caterogies may be considered codes -- if any category code listed there is changed, the code must be changed.  
  ''' </remarks>
  Public Property AlarmCategory() As String
    <System.Diagnostics.DebuggerStepThrough()> _
    Get
      Return mAlarmCategory
    End Get
    <System.Diagnostics.DebuggerStepThrough()> _
    Set(ByVal value As String)

      ' Debug.Assert runs only in debug builds; a release build stores any category unchecked.
      System.Diagnostics.Debug.Assert(ZZDBAlarmConstants.IsRecognizedAlarmCategory(value), "C6IOS-0223")

      mAlarmCategory = value
    End Set
  End Property

  ''' <summary>
  ''' The severity of the alarm.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>
  ''' Note that alarm severity is not configurable, but alarm level is.  Alarm levels are checked before any alarm is raised to the local data historian.
  ''' </remarks>
  Public Property AlarmSeverity() As DBIL.F40.AlarmSeverityEnum
    <System.Diagnostics.DebuggerStepThrough()> _
    Get
      Return mAlarmSeverity
    End Get
    <System.Diagnostics.DebuggerStepThrough()> _
    Set(ByVal value As DBIL.F40.AlarmSeverityEnum)
      mAlarmSeverity = value
    End Set
  End Property

  ''' <summary>
  ''' An arbitrary text description of which alarms are have the same "consequence" and would be grouped together by the operator
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>
  ''' Note -- not to be confused with grouping alarms by group to determine the aggreagate alarm state of the group.  The intent is to drill down to determine route cause when a group alarm
  ''' </remarks>
  Public Property AlarmGroup() As String
    <System.Diagnostics.DebuggerStepThrough()> _
    Get
      Return mAlarmGroup
    End Get
    <System.Diagnostics.DebuggerStepThrough()> _
    Set(ByVal value As String)
      mAlarmGroup = value
    End Set
  End Property

  Public ReadOnly Property IsAlarmActive() As Boolean
    <System.Diagnostics.DebuggerStepThrough()> _
    Get
      Return Not (mActiveAlarm Is Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Based upon a new value of the monitored parameter, raise or clear the alarm as needed
  ''' </summary>
  ''' <param name="monitoredValue"></param>
  ''' <remarks></remarks>
  Public Sub UpdateAlarmState(ByVal monitoredValue As Boolean?)

    Dim currentMonitoredValue As Boolean = monitoredValue.GetValueOrDefault()

    ' A reading with no value leaves both the alarm state and the update timestamp unchanged.
    If monitoredValue.HasValue Then
      mTimestampOfLastUpdate = ZZDateMethods.NowLocal

      ' True exactly when the value equals mAlarmWhenTrue; for example, with mAlarmWhenTrue =
      ' False, a reading of False is alarmed and a reading of True is not.
      Dim shouldBeAlarmed As Boolean = ((mAlarmWhenTrue AndAlso currentMonitoredValue) OrElse (Not mAlarmWhenTrue AndAlso Not currentMonitoredValue))
      ' Only a change of state does anything, so repeated identical readings never create
      ' duplicate records or repeat inactivations.
      If IsAlarmActive Xor shouldBeAlarmed Then
        If shouldBeAlarmed Then
          'Alarm should not be active, but we are here.  So, this is an error.  we will replacethe "active" alarm record with a new one.
          If mActiveAlarm IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.WARNING, "C6IOS-0224", "Need to create new alarm, but alarm is still active; '" & AlarmDescription & "' (" & AlarmSource & ").")
            Try
              mActiveAlarm.Inactivate(mParent.DBIL.CedarDBAlarms, Nothing)
            Catch ex As Exception
              MessageRaising.RaiseMessage(SeverityLevel.WARNING, "C6IOS-0241", "Cannot inactivate alarm '" & AlarmDescription & "' (" & AlarmSource & ") " & mActiveAlarm.RecordGUID.ToString & ".", ex)
            End Try
          End If

          Try
            ' If creation throws, mActiveAlarm stays Nothing, so the next alarmed reading tries
            ' to create the record again.
            mActiveAlarm = mParent.DBIL.CedarDBAlarms.CreateNewAlarmRecord(mParent.SiteID, AlarmCategory, AlarmSeverity, AlarmDescription, ZZDateMethods.NowLocal, Nothing, Nothing, AlarmGroup, AlarmSource)
          Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.ERR_LOW_LEVEL, "C6IOS-0225", "Could not create alarm record for '" & AlarmDescription & "' (" & AlarmSource & ").", ex)
          End Try

        Else
          Try
            If mActiveAlarm Is Nothing Then
              MessageRaising.RaiseMessage(SeverityLevel.WARNING, "C6IOS-0226", "Could not inactivate alarm for '" & AlarmDescription & "' (" & AlarmSource & "); ActiveAlarm is Nothing.")
            Else
              Dim success As Boolean = mActiveAlarm.Inactivate(mParent.DBIL.CedarDBAlarms, Nothing)
              If Not success Then
                MessageRaising.RaiseMessage(SeverityLevel.ERR_LOW_LEVEL, "C6IOS-0227", "Could not inactivate alarm record for '" & AlarmDescription & "' (" & AlarmSource & ") " & mActiveAlarm.RecordGUID.ToString & ".")
              End If
            End If
          Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.ERR_LOW_LEVEL, "C6IOS-0228", "Could not create alarm record for '" & AlarmDescription & "' (" & AlarmSource & ").", ex)
          Finally
            ' The reference is dropped even when inactivation fails or throws, so a failed clear
            ' is not retried and the next alarm condition opens a new record.
            mActiveAlarm = Nothing
          End Try

        End If
      End If
    End If

  End Sub

  Public ReadOnly Property TimestampOfLastUpdate() As Date
    Get
      Return mTimestampOfLastUpdate
    End Get
  End Property

  ''' <summary>
  ''' Deals with the case where a directive resets alarms -- makes this class immediately create a new and "identical" alarm record
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub RecreateAlarm()
    ' With no open record there is nothing to recreate, and no new record is opened.
    If IsAlarmActive Then
      ' The old record is not inactivated here; it is only forgotten so the next call sees no
      ' active alarm.
      mActiveAlarm = Nothing
      ' Passing mAlarmWhenTrue always makes shouldBeAlarmed true, so this opens a fresh record
      ' and also refreshes the update timestamp.
      UpdateAlarmState(mAlarmWhenTrue)
    End If
  End Sub

End Class
