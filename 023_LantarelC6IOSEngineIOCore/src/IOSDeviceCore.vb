' Tracks one configured device: it holds the device's connection settings, hands them to
' AutomatedSolutions.Comm through IDeviceInfoForASComm, and works out a watchdog state from queue
' read results and watchdog channel values. Queue Updated events (subscribed through
' AddQueueReference) and a repeating clock interval created in the constructor both call
' UpdateWatchdogState. UpdateWatchdogState picks a state and passes it to SetWatchdogStatus, which
' always goes on to UpdateCommFaultAlarmForWatchdogState. That method compares the state with the
' last posted one and raises NewCommFaultAlarm or InactivateCommFaultAlarm, reissuing a standing
' failure alarm every 30 minutes. SetupWatchdogs must register channels before the frozen check
' has anything to inspect, and simulation mode overrides every other state with OKSimulationMode.
Imports Lantarel.C6.Clock
Imports Lantarel.C6.Messages
Imports Lantarel.C6.IOS.DataObjects
Imports AutomatedSolutions.Win.Comm

Partial Public Class IOSDeviceCore
    Implements IDeviceInfoForASComm

    ' Nested data type.
    Private Class WatchdogChannelInfo
        ''' <summary>
        ''' Per-channel memory for the frozen-device check; SetupWatchdogs creates one instance per
        ''' watchdog channel of this device, and only UpdateWatchdogState reads or changes it
        ''' afterwards.
        ''' </summary>
        Public ReadOnly Channel As IOSChannelCore
        '
        ' Watchdog memory (which is set to Nothing when the process is first started)
        Public TStampOfLastChange As Date?
        ''' <summary>
        ''' PreviousValueText starts empty so that a first reading of "0" is not counted as a
        ''' change; TStampOfLastChange stays Nothing until a change is recorded, and channels
        ''' without one are left out of the oldest-change calculation.
        ''' </summary>
        Public PreviousValueText As String = String.Empty
        '
        Public Sub New(ByVal channel As IOSChannelCore)
            Me.Channel = channel
        End Sub
    End Class

    ''' <summary>
    ''' Data for NewCommFaultAlarm: IsSerious is True for lost-communication and frozen alarms and
    ''' False for the restored-communication notice, and LocationID carries the message code of the
    ''' raising site.
    ''' </summary>
    Protected Class NewCommFaultAlarmArgs
        Public Property IsSerious As Boolean
        Public Property Message As String
        Public Property TStamp As Date
        Public Property LocationID As String
    End Class
    ''' <summary>
    ''' Data for InactivateCommFaultAlarm; Message is Nothing when communication is restored and
    ''' holds the renewal text when a standing alarm is being reissued.
    ''' </summary>
    Protected Class InactivateCommFaultAlarmArgs
        Public Property Message As String
        Public Property LocationID As String
    End Class
    ''' <summary>
    ''' Immutable data for DeviceClockChanged; the Friend constructor means only code in this
    ''' assembly can create it.
    ''' </summary>
    Public Class DeviceClockChangedEventArgs
        Inherits EventArgs
        Private mMsg As String
        Private mMsgSource As String
        Friend Sub New(ByVal msg As String, ByVal msgSource As String)
            mMsg = msg
            mMsgSource = msgSource
        End Sub
        Public ReadOnly Property Msg As String
            Get
                Return mMsg
            End Get
        End Property
        Public ReadOnly Property MsgSource As String
            Get
                Return mMsgSource
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Both alarm events are raised only from the comm fault alarm code below, and an inactivation
    ''' is raised only while mIsCommFaultAlarmActive is True.
    ''' </summary>
    Protected Event NewCommFaultAlarm(ByVal sender As Object, ByVal e As NewCommFaultAlarmArgs)
    Protected Event InactivateCommFaultAlarm(ByVal sender As Object, ByVal e As InactivateCommFaultAlarmArgs)
    Public Event DeviceClockChanged(ByVal sender As Object, ByVal e As DeviceClockChangedEventArgs)

    ' Constants.
    Protected ReadOnly cCommFaultAlarmRenewalFrequency As Integer = 30 ' minutes
    ''' <summary>
    ''' Minimum number of seconds between two passes over the watchdog channel values; the 30-minute
    ''' renewal period above is compared against the timestamp held in
    ''' mWatchdogState_PostedCommFaultAlarmTStamp.
    ''' </summary>
    Protected ReadOnly cCheckWatchdogChannelValuesFrequency As Integer = 5 ' seconds
    '
    ' Device configuration.
    Private mParent As IOSMainCore
    ''' <summary>
    ''' The device ID filters queue updates and watchdog channels, so events and channels belonging
    ''' to other devices are ignored.
    ''' </summary>
    Private mDeviceID As Integer
    Private mDeviceName As String
    Private mDriverName As String
    Private mPLCType As String
    Private mConnection As String
    '
    '
    Public Sub New(ByVal parent As IOSMainCore, _
                   ByVal deviceID As Integer, _
                   ByVal deviceName As String, _
                   ByVal driverName As String, _
                   ByVal plcType As String, _
                   ByVal connection As String, _
                   ByVal watchdogTimeout As Integer, _
                   Optional ByVal failover As String = Nothing)
        mParent = parent
        mDeviceID = deviceID
        mDeviceName = deviceName
        mDriverName = driverName
        mPLCType = plcType
        mConnection = connection
        mWatchdogTimeoutSeconds = watchdogTimeout
        mFailoverConfig = failover
        ' The repeating interval fires mWatchdogCheckInterval_IntervalExpired, so the state is
        ' re-evaluated even when no queue update arrives; a timeout is only detected when
        ' UpdateWatchdogState runs, so a device whose reads simply stop would otherwise keep its
        ' old state.
        mWatchdogCheckInterval = mParent.Intervals.AddRepeatingInterval(clngWatchdogCheckFrequency, _
                                                                        0, 1000, _
                                                                        WhenToFireEnum.End_of_Every_Interval, _
                                                                        0, _
                                                                        String.Format("Check watchdog state: Device {0} '{1}'", mDeviceID, mDeviceName), Nothing, _
                                                                        EnabledEnum.Enabled)
        '
        mClock = New IOSDeviceClock(mParent, Me)
    End Sub
    '
    '
    Public ReadOnly Property Parent As IOSMainCore
        <DebuggerStepThrough()> Get
            Return mParent
        End Get
    End Property
    Public ReadOnly Property DeviceID As Integer
        <DebuggerStepThrough()> Get
            Return mDeviceID
        End Get
    End Property
    Public ReadOnly Property DeviceName As String
        <DebuggerStepThrough()> Get
            Return mDeviceName
        End Get
    End Property
    Public ReadOnly Property DriverName As String
        <DebuggerStepThrough()> Get
            Return mDriverName
        End Get
    End Property
    Public ReadOnly Property PLCType As String
        <DebuggerStepThrough()> Get
            Return mPLCType
        End Get
    End Property
    Public ReadOnly Property Connection As String
        <DebuggerStepThrough()> Get
            Return mConnection
        End Get
    End Property


#Region "Watchdog State"
    '
    '
    '
    ' Watchdog state (not to be confused with Watchdog channels).
    '
    Private mWatchdogTimeoutSeconds As Integer
    ''' <summary>
    ''' Last value accepted by SetWatchdogStatus; UpdateWatchdogState reads it to carry a Frozen
    ''' verdict over to calls that do not re-examine channel values.
    ''' </summary>
    Private mWatchdogState As WatchdogState
    '
    ' Configuration settings used to implement the watchdog state.
    Public ReadOnly Property WatchdogTimeoutSeconds As Integer
        <DebuggerStepThrough()> Get
            Return mWatchdogTimeoutSeconds
        End Get
    End Property
    '
    ' Various client code uses this to obtain the current watchdog state of the device.
    Public ReadOnly Property WatchdogState As WatchdogState
        <DebuggerStepThrough()> Get
            Return mWatchdogState
        End Get
    End Property
    ''' <summary>
    ''' Uses the known-failure classification from WatchdogStateMethods; QueueUpdatedEventHandler
    ''' relies on it so that a successful read clears a failure state even when the last-read flag
    ''' is not True.
    ''' </summary>
    Public ReadOnly Property WatchdogStatusIsCommFault As Boolean
        <DebuggerStepThrough()> Get
            Return WatchdogStateMethods.IsWatchdogStateKnownFailure(mWatchdogState)
        End Get
    End Property
    '
    ' Watchdog check interval.
    '
    Private WithEvents mWatchdogCheckInterval As ClockInterval
    '
    ' Watchdog's memory.
    Private mWatchdog_LastReadFailed As Boolean? = Nothing
    ''' <summary>
    ''' Holds the default Date until the first successful read, so the elapsed-seconds test in
    ''' UpdateWatchdogState reports a timeout from start-up until a read succeeds; the nullable
    ''' mWatchdog_LastReadFailed above is Nothing while no read outcome has been recorded since
    ''' start-up or since the last simulation toggle.
    ''' </summary>
    Private mWatchdog_LastSuccessfulReadTime As Date
    ''' <summary>
    ''' Filled by SetupWatchdogs; when it is empty, only read timeouts and read failures decide the
    ''' state.
    ''' </summary>
    Private mWatchdogChannels As New List(Of WatchdogChannelInfo)
    '
    ' Support both primary and backup.
    '
    Private mFailoverConfig As String
    Private mFailover_OtherDeviceID As Integer
    Private mFailover_IsPrimary As Boolean
    Public ReadOnly Property FailoverConfig As String
        <DebuggerStepThrough()> Get
            Return mFailoverConfig
        End Get
    End Property
    Public ReadOnly Property Failover_OtherDeviceID As Integer
        <DebuggerStepThrough()> Get
            Return mFailover_OtherDeviceID
        End Get
    End Property
    Public ReadOnly Property Failover_IsPrimary As Boolean
        <DebuggerStepThrough()> Get
            Return mFailover_IsPrimary
        End Get
    End Property
    '
    '
    '
    ' Simulation; this is orthogonal to the watchdog except that it overrides the watchdog.
    '
    Private mSimulateValues As Boolean
    Public ReadOnly Property SimulateValues As Boolean
        <DebuggerStepThrough()> Get
            Return mSimulateValues
        End Get
    End Property
    ''' <summary>
    ''' Switches simulation on or off for this device and re-evaluates the watchdog straight away,
    ''' so the state flips to or from OKSimulationMode without waiting for the interval.
    ''' </summary>
    Public Sub SetSimulate(ByVal simulate As Boolean)
        ' Xor makes the body run only when the requested value differs from the current one, so
        ' repeated calls with the same value log nothing and cancel nothing.
        If simulate Xor mSimulateValues Then
            mSimulateValues = simulate
            ' Clearing the read outcome makes the next non-simulated evaluation depend on the
            ' timeout and the start-up window rather than on a read result from before the toggle.
            mWatchdog_LastReadFailed = Nothing
            MessageRaising.RaiseMessage(SeverityLevel.Info, "C6IOSCORE-0077", _
                                        String.Format("Device {0} ({1}): SimulateValues={2}", mDeviceID, mDeviceName, mSimulateValues))
            UpdateWatchdogState()
            ' Entering simulation cancels the device's queued requests; leaving it cancels
            ' nothing.
            If simulate Then mParent.QueuesManager.CancelRequests(DeviceID)
        End If
    End Sub


#End Region


#Region "Clock"
    '
    ' Device clock management.
    '
    Private mClock As IOSDeviceClock
    Public ReadOnly Property Clock As IOSDeviceClock
        <DebuggerStepThrough()> Get
            Return mClock
        End Get
    End Property
    Public ReadOnly Property EstimatedClock As Date
        <DebuggerStepThrough()> Get
            Return mClock.EstimatedClock
        End Get
    End Property


#End Region


#Region "AutomatedSolutions' libraries"
    '
    '
    ' AutomatedSolutions.Comm
    '
    ' For some PLCs, C6 requires digging into the low-level properties of the device, 
    ' and for this we need AutomatedSolutions.Comm.
    ' 
    '
    ' AutomatedSolutions.Comm may open a Socket for Ethernet communication or a Serial Port object for serial communication.
    ' We don't want to deal with syncing that communication object ourselves, so we'll let AutomatedSolutions.Comm do it.
    '
    ' mASCommDevice is the AutomatedSolutions.Comm.Device object that this C6.Device is hooked to.
    ' 
    Public ReadOnly Property UsesASComm As Boolean Implements IDeviceInfoForASComm.UsesASComm
        Get
            ' Only the two AutomatedSolutions driver names return True; for any other driver the
            ' description and label return Nothing, the timeouts return 0, and the route path
            ' asserts.
            Select Case mDriverName
                Case "ASABTCP", "ASGESRTP"
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property
    Private ReadOnly Property IDeviceInfoForASComm_DeviceID As Integer Implements IDeviceInfoForASComm.DeviceID
        <DebuggerStepThrough()> Get
            Return mDeviceID
        End Get
    End Property
    ''' <summary>
    ''' Assigned through the interface setter and stored as given, with no checks.
    ''' </summary>
    Private mASCommDevice As Device
    Private Property IDeviceInfoForASComm_ASDevice() As Device Implements IDeviceInfoForASComm.ASDevice
        <DebuggerStepThrough()> Get
            Return mASCommDevice
        End Get
        <DebuggerStepThrough()> Set(ByVal value As Device)
            mASCommDevice = value
        End Set
    End Property
    Private ReadOnly Property IDeviceInfoForASComm_DeviceDescription As String Implements IDeviceInfoForASComm.DeviceDescription
        Get
            ' Description and label are supplied only for the two AutomatedSolutions drivers;
            ' every other driver gets Nothing.
            Select Case mDriverName
                Case "ASABTCP", "ASGESRTP"
                    Return mDeviceName
            End Select
            Return Nothing
        End Get
    End Property
    Private ReadOnly Property IDeviceInfoForASComm_DeviceLabel As String Implements IDeviceInfoForASComm.DeviceLabel
        Get
            Select Case mDriverName
                Case "ASABTCP", "ASGESRTP"
                    Return mDeviceID.ToString()
            End Select
            Return Nothing
        End Get
    End Property
    Private mDeviceRoutePath As String
    Private ReadOnly Property IDeviceInfoForASComm_DeviceRoutePath As String Implements IDeviceInfoForASComm.DeviceRoutePath
        Get
            ' The route path is computed on first access and cached; a result of Nothing is not
            ' cached, so the lookup runs again on the next access.
            If mDeviceRoutePath Is Nothing Then
                Select Case mDriverName
                    Case "ASABTCP"
                        ' For ASABTCP an IP= entry wins, and ROUTEPATH= is used only when the IP=
                        ' lookup yields Nothing or an empty string.
                        mDeviceRoutePath = ExtractEnclosedString(mConnection, "IP=", ";", 0, -1, False)
                        If String.IsNullOrEmpty(mDeviceRoutePath) Then
                            mDeviceRoutePath = ExtractEnclosedString(mConnection, "ROUTEPATH=", ";", 0, -1, False)
                        End If

                    Case "ASGESRTP"
                        mDeviceRoutePath = ExtractEnclosedString(mConnection, "IP=", ";", 0, -1, False)

                    Case Else
                        ' Reached only for non-AutomatedSolutions drivers; debug builds stop on
                        ' the assert, and the property returns Nothing.
                        Debug.Assert(False, "[C6IOSCORE-0078]")
                End Select
            End If

            Return mDeviceRoutePath
        End Get
    End Property
    Public ReadOnly Property DeviceTimeoutConnect As Integer Implements IDeviceInfoForASComm.DeviceTimeoutConnect
        Get
            Dim defaultTimeoutInMilliseconds As Integer
            Select Case mDriverName
                Case "ASABTCP"
                    defaultTimeoutInMilliseconds = cABTcpDefaultTimeoutConnection
                Case "ASGESRTP"
                    defaultTimeoutInMilliseconds = cGESrtpDefaultTimeoutConnection
                Case Else
                    ' Drivers outside AutomatedSolutions report 0 and skip the connection string
                    ' entirely.
                    Return 0
            End Select
            '
            Dim s = ExtractEnclosedString(mConnection, "CONNECTTIMEOUT=", ";", 0, -1, False)
            Dim result As Integer = 0
            Int32.TryParse(s, result)
            If result <= 0 Then result = defaultTimeoutInMilliseconds
            Return result
        End Get
    End Property
    Public ReadOnly Property DeviceTimeoutTransaction As Integer Implements IDeviceInfoForASComm.DeviceTimeoutTransaction
        Get
            Dim defaultTimeoutInMilliseconds As Integer
            Select Case mDriverName
                Case "ASABTCP"
                    defaultTimeoutInMilliseconds = cABTcpDefaultTimeoutTransaction
                Case "ASGESRTP"
                    defaultTimeoutInMilliseconds = cGESrtpDefaultTimeoutTransaction
                Case Else
                    Return 0
            End Select
            '
            Dim s = ExtractEnclosedString(mConnection, "TRANSACTIONTIMEOUT=", ";", 0, -1, False)
            Dim result As Integer = 0
            Int32.TryParse(s, result)
            If result <= 0 Then result = defaultTimeoutInMilliseconds
            Return result
        End Get
    End Property
    Private ReadOnly Property IDeviceInfoForASComm_IOSDevice As IOSDeviceCore Implements IDeviceInfoForASComm.IOSDevice
        <DebuggerStepThrough()> Get
            ' Lets code holding only the interface get back to this device object.
            Return Me
        End Get
    End Property


#End Region


#Region "Comm Fault Alarms"
    '
    ' Test to see if there are any unexpected bad reads; if so this is treated as a comm fault alarm.
    ' 
    Private mIsCommFaultAlarmActive As Boolean
    ''' <summary>
    ''' The last watchdog state the alarm code acted on and the time renewal last became due;
    ''' comparing mWatchdogState with this state is how transitions are detected.
    ''' </summary>
    Private mWatchdogState_PostedCommFaultAlarmState As WatchdogState
    Private mWatchdogState_PostedCommFaultAlarmTStamp As Date
    '
    Friend Sub AddQueueReference(ByVal q As QueueBase)
        ' Each call adds another handler, so the same queue passed twice would run
        ' QueueUpdatedEventHandler twice per update.
        AddHandler q.Updated, AddressOf QueueUpdatedEventHandler
    End Sub
    Private Sub QueueUpdatedEventHandler(ByVal sender As Object, ByVal e As QueueUpdatedEventArgs)
        If e.DeviceID <> mDeviceID Then Exit Sub
        Select Case e.ReasonForUpdate
            Case QueueUpdateReason.ReadFailed
                ' Only the first failure in a row triggers a recompute; further failures while the
                ' flag is already True are left to the periodic check.
                If Not mWatchdog_LastReadFailed.GetValueOrDefault() Then
                    mWatchdog_LastReadFailed = True
                    UpdateWatchdogState()
                End If
            Case QueueUpdateReason.ReadSucceeded
                ' The success time is always refreshed, which keeps the timeout test false; the
                ' state is recomputed only when it could change, meaning a set failure flag or a
                ' current comm-fault state.
                mWatchdog_LastSuccessfulReadTime = NowLocal()
                If mWatchdog_LastReadFailed.GetValueOrDefault() OrElse WatchdogStatusIsCommFault Then
                    mWatchdog_LastReadFailed = False
                    UpdateWatchdogState()
                End If
            Case Else
                ' No action
        End Select
    End Sub
    '
    ' Extend: Watchdog Logic
    '
    Friend Sub SetupWatchdogs(ByVal watchdogChannels As IList(Of IOSChannelCore))
        ' Appends to the existing list rather than replacing it, keeping only channels whose
        ' DeviceID matches; calling this twice with the same channels would add duplicates.
        For Each theChannel In watchdogChannels
            If theChannel.DeviceID = DeviceID Then mWatchdogChannels.Add(New WatchdogChannelInfo(theChannel))
        Next
    End Sub
    '
    ' Watchdog processing (not to be confused with the concept of a watchdog channel, which is a strategy for implementing the watchdog state).
    '
    Private mWatchdog_LastQueueRequestTime As Date
    Private Sub mWatchdogCheckInterval_IntervalExpired(ByVal sender As Object, ByVal e As System.EventArgs) Handles mWatchdogCheckInterval.IntervalExpired
        ' Check whether Watchdog state has lapsed 
        ' Check watchdog channel values when a watchdog channel exists for the device 
        UpdateWatchdogState()
    End Sub
    ''' <summary>
    ''' Decision order is simulation first, then read timeout, then frozen channels, then the
    ''' last-read flag; every path ends in SetWatchdogStatus, so alarm handling runs on every
    ''' evaluation.
    ''' </summary>
    Private Sub UpdateWatchdogState()
        ' Calculated Watchdog state
        Dim nowTime As Date = NowLocal()
        ' Example: with a 30-second timeout and the last success 45 seconds ago, 45 > 30 gives a
        ' timeout; before any success the default Date makes the gap huge, so it is always a
        ' timeout then.
        Dim timeout As Boolean = Math.Abs(DateAndTime.DateDiff(DateInterval.Second, mWatchdog_LastSuccessfulReadTime, nowTime)) > mWatchdogTimeoutSeconds
        ' Starts from the previous verdict so that a Frozen state persists on calls where the
        ' channel values are not re-examined.
        Dim watchdogChannelAreUnchanged As Boolean = (mWatchdogState = Lantarel.C6.IOS.Engine.IOCore.WatchdogState.Frozen)
        '
        'Watchdog state set to "OK - In simulation mode" when device is in simulation else based on the reading outcome and the watchdog channels
        If SimulateValues Then
            SetWatchdogStatus(Lantarel.C6.IOS.Engine.IOCore.WatchdogState.OKSimulationMode)
        Else
            'Lost communication
            'Connection lost when the reading was failed for specified configured timeout value.
            If mWatchdogChannels IsNot Nothing AndAlso mWatchdogChannels.Count <> 0 Then
                'Frozen device
                'Watchdog connection lost when configured watchdog channels are unchanged
                'Read watchdog channel values only every cCheckWatchdogChannelValuesFrequency seconds
                If Math.Abs(DateAndTime.DateDiff(DateInterval.Second, mWatchdog_LastQueueRequestTime, nowTime)) >= cCheckWatchdogChannelValuesFrequency Then
                    '
                    ' Check to see whether watchdog channels are changing
                    '
                    'Get Last changed date for watchdog channels
                    Dim tstampOfLastChange As Date = Date.MaxValue
                    For Each wcinfo In mWatchdogChannels
                        Dim valueHasChanged = False
                        '
                        Dim theChannelValueText As String = String.Empty
                        Dim theDataObject As IOSDataClass = wcinfo.Channel.Value
                        ' A channel with no value is compared as an empty string, the same as its
                        ' starting PreviousValueText.
                        If theDataObject IsNot Nothing Then ' This can happen when a watchdog channel was never read
                            theChannelValueText = theDataObject.ToString()
                            If theChannelValueText Is Nothing Then theChannelValueText = String.Empty
                        End If
                        '
                        If 0 <> String.Compare(wcinfo.PreviousValueText, theChannelValueText) Then
                            ' A first change from the empty start to "0" is not recorded, so
                            ' neither the previous text nor the timestamp moves. Any later change,
                            ' including one back to "0", counts as a change.
                            If (theChannelValueText <> "0") OrElse (wcinfo.PreviousValueText <> String.Empty) Then
                                watchdogChannelAreUnchanged = False
                                wcinfo.TStampOfLastChange = nowTime
                                wcinfo.PreviousValueText = theChannelValueText
                            End If
                        End If
                        '
                        If wcinfo.TStampOfLastChange.HasValue AndAlso wcinfo.TStampOfLastChange.Value < tstampOfLastChange Then
                            tstampOfLastChange = wcinfo.TStampOfLastChange.Value
                        End If
                    Next
                    ' Example with a 60-second timeout: channel A changed 10 seconds ago and B 70
                    ' seconds ago, so the oldest gap is 70 > 60 and the device counts as
                    ' unchanged; if no channel ever recorded a change, the Date.MaxValue start
                    ' also gives a huge gap and the same verdict.
                    watchdogChannelAreUnchanged = (Math.Abs(DateAndTime.DateDiff(DateInterval.Second, tstampOfLastChange, nowTime)) > mWatchdogTimeoutSeconds)
                End If
            End If

            ' A read timeout outranks the frozen check, so a device that is both timed out and
            ' frozen reports a read failure.
            If timeout Then
                If mWatchdog_LastReadFailed.HasValue Then
                    SetWatchdogStatus(Lantarel.C6.IOS.Engine.IOCore.WatchdogState.ReadAttemptsFailed)
                ElseIf Math.Abs(DateAndTime.DateDiff(DateInterval.Second, mParent.InitializationTime, nowTime)) <= mWatchdogTimeoutSeconds Then
                    SetWatchdogStatus(Lantarel.C6.IOS.Engine.IOCore.WatchdogState.UnknownWaitingForFirstRead)
                Else
                    SetWatchdogStatus(Lantarel.C6.IOS.Engine.IOCore.WatchdogState.ReadAttemptsFailed)
                End If
            Else
                'Frozen device
                'All watchdog channels are unchanged.
                If watchdogChannelAreUnchanged Then
                    SetWatchdogStatus(Lantarel.C6.IOS.Engine.IOCore.WatchdogState.Frozen)

                ElseIf mWatchdog_LastReadFailed.GetValueOrDefault() Then
                    SetWatchdogStatus(Lantarel.C6.IOS.Engine.IOCore.WatchdogState.OKButMostRecentReadFailed)
                Else
                    SetWatchdogStatus(Lantarel.C6.IOS.Engine.IOCore.WatchdogState.OK)
                End If
            End If
        End If
    End Sub
    Private Sub SetWatchdogStatus(ByVal newStatus As WatchdogState)
        ' Only real changes are logged, but the alarm update below runs on every call so the
        ' renewal timer is checked on every evaluation.
        If mWatchdogState <> newStatus Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, "C6IOSCORE-0080", _
                                        String.Format("Device {0} ({1}): WatchdogStatus={2}", mDeviceID, mDeviceName, newStatus.ToString()))
            mWatchdogState = newStatus
        End If
        '
        'Raise or Inactivate comm fault alarms based on watchdog connection status changes
        UpdateCommFaultAlarmForWatchdogState()
    End Sub
    Friend Sub UpdateCommFaultAlarmForWatchdogState()
        '
        ' Capture volatile values.
        '
        Dim wdState = mWatchdogState
        Try
            '
            ' Initialize watchdog's private memory (required).
            '
            If mWatchdogState_PostedCommFaultAlarmState = Lantarel.C6.IOS.Engine.IOCore.WatchdogState.Unknown Then
                mWatchdogState_PostedCommFaultAlarmState = wdState
                mWatchdogState_PostedCommFaultAlarmTStamp = Date.MinValue
                Exit Sub
            End If
            '
            ' Determine if an alarm renewal is required.
            '
            Dim currentStamp As Date = NowLocal()
            Dim renewCommFaultAlarm As Boolean = False
            ' The stamp moves whenever 30 minutes have passed, whether or not an alarm is actually
            ' reissued, so a renewal happens at most once per 30-minute window; for example, a
            ' stamp 31 minutes old sets the flag, and one 29 minutes old does not.
            If mWatchdogState_PostedCommFaultAlarmTStamp < currentStamp.AddMinutes(-cCommFaultAlarmRenewalFrequency) Then
                renewCommFaultAlarm = True
                mWatchdogState_PostedCommFaultAlarmTStamp = currentStamp
            End If
            '
            ' Capture state values.
            ' (Be sure to capture all of the boolean values.)
            '
            Dim prevState As WatchdogState = mWatchdogState_PostedCommFaultAlarmState
            Dim prevStateIsKnownOK As Boolean = WatchdogStateMethods.IsWatchdogStateKnownOk(prevState)
            Dim prevStateIsKnownFailure As Boolean = WatchdogStateMethods.IsWatchdogStateKnownFailure(prevState)
            Dim prevStateIsIndeterminate As Boolean = WatchdogStateMethods.IsWatchdogStateIndeterminate(prevState)
            ' ' ' ' ' ' ' '
            Dim wdIsKnownOk As Boolean = WatchdogStateMethods.IsWatchdogStateKnownOk(wdState)
            Dim wdIsKnownFailure As Boolean = WatchdogStateMethods.IsWatchdogStateKnownFailure(wdState)
            Dim wdIsIndeterminate As Boolean = WatchdogStateMethods.IsWatchdogStateIndeterminate(wdState)
            '
            ' If watchdog state has changed, determine if we need to raise or inactivate an alarm.
            '
            If wdState <> prevState Then
                '
                ' Alarm-specific logic
                '
                If wdIsKnownOk Then
                    If prevStateIsKnownOK Then
                        ' No action.
                    ElseIf prevStateIsKnownFailure Then
                        ' Communication has been restored.
                        If mIsCommFaultAlarmActive Then
                            mIsCommFaultAlarmActive = False
                            RaiseEvent InactivateCommFaultAlarm(Me, New InactivateCommFaultAlarmArgs() With {
                                        .Message = Nothing,
                                        .LocationID = "C6IOSCORE-0081"})
                        End If
                        '
                        Dim msg = StripStringKey("{{Msg_IOComm_RestoredComm}}Restored communication to device '$device$'".Replace("$device$", DeviceName))
                        Dim isSimActive As Boolean = (wdState = WatchdogState.OKSimulationMode)
                        If isSimActive Then msg &= "; I/O simulation active"
                        mIsCommFaultAlarmActive = True
                        RaiseEvent NewCommFaultAlarm(Me, New NewCommFaultAlarmArgs() With {
                                        .IsSerious = False,
                                        .Message = msg,
                                        .TStamp = currentStamp,
                                        .LocationID = "C6IOSCORE-0082"})
                    ElseIf prevStateIsIndeterminate Then
                        ' No action.
                    End If

                ElseIf wdIsKnownFailure Then
                    ' A move into a known failure from either a known OK or an indeterminate state
                    ' raises a serious alarm immediately; failure to failure raises nothing until
                    ' renewal.
                    If prevStateIsKnownOK Then
                        UpdateCommFaultAlarmForWatchdogState_CreateNewCommFaultSeriousAlarm(wdState, "C6IOSCORE-0083")

                    ElseIf prevStateIsKnownFailure Then
                        ' No action.

                    ElseIf prevStateIsIndeterminate Then
                        ' It is possible that the very first watchdog state is already lost communication. In this case, raise an alarm immediately.
                        UpdateCommFaultAlarmForWatchdogState_CreateNewCommFaultSeriousAlarm(wdState, "C6IOSCORE-0269")

                    End If
                ElseIf wdIsIndeterminate Then
                    ' Moving into an indeterminate state from any state that is not indeterminate
                    ' only logs an error message; no alarm event is raised.
                    If prevStateIsIndeterminate Then
                        ' No action
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0084", _
                                                    String.Format("Illegal watchdog state transition; PreviousState={0}; CurrentState={1}", prevState.ToString(), wdState.ToString()))
                    End If
                End If
            ElseIf renewCommFaultAlarm Then
                ' If this watchdog state has not changed, then all we care about is whether it's time to renew the comm fault alarm?
                If wdIsKnownFailure Then
                    If mIsCommFaultAlarmActive Then
                        Dim msg = String.Format("Alarm is renewed every {0} minutes", cCommFaultAlarmRenewalFrequency)
                        mIsCommFaultAlarmActive = False
                        RaiseEvent InactivateCommFaultAlarm(Me, New InactivateCommFaultAlarmArgs() With {
                                                            .Message = msg,
                                                            .LocationID = "C6IOSCORE-0085"})
                    End If
                    UpdateCommFaultAlarmForWatchdogState_CreateNewCommFaultSeriousAlarm(wdState, "C6IOSCORE-0086")
                End If
            End If

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0216", "Cannot update comm fault alarm", ex)
        End Try

        ' Remember the new state.
        mWatchdogState_PostedCommFaultAlarmState = wdState
    End Sub
    ''' <summary>
    ''' Builds the frozen or lost-communication text, logs it at Fault severity, marks the alarm
    ''' active and raises the serious alarm event.
    ''' </summary>
    Friend Sub UpdateCommFaultAlarmForWatchdogState_CreateNewCommFaultSeriousAlarm(ByVal watchdogState As WatchdogState, ByVal locationId As String)
        Dim msg As String
        ' Only Frozen gets the not-running text; every other failure state gets the
        ' lost-communication text.
        If watchdogState = Lantarel.C6.IOS.Engine.IOCore.WatchdogState.Frozen Then
            msg = StripStringKey("{{Msg_IOComm_WatchdogFrozenAlarm}}Device '$device$' may not be running; watchdog value is not changing".Replace("$device$", DeviceName))
        Else
            msg = StripStringKey("{{Msg_IOComm_LostCommAlarm}}Lost communication to device '$device$'; device may be off or the communication link may be broken".Replace("$device$", DeviceName))
        End If
        '
        ' Raise new alarm message and raise the new Fault alarm.
        MessageRaising.RaiseMessage(SeverityLevel.Fault, "C6IOSCORE-0087," & locationId, msg)
        mIsCommFaultAlarmActive = True
        RaiseEvent NewCommFaultAlarm(Me, New NewCommFaultAlarmArgs() With {
                                        .IsSerious = True,
                                        .Message = msg,
                                        .TStamp = Now,
                                        .LocationID = locationId})
    End Sub
#End Region


#Region "Clock Changed"
    ''' <summary>
    ''' Visual Basic allows RaiseEvent only inside the declaring class, so this Friend method lets
    ''' other code in the assembly raise DeviceClockChanged with this device as the sender.
    ''' </summary>
    Friend Sub RaiseDeviceClockChanged(e As DeviceClockChangedEventArgs)
        RaiseEvent DeviceClockChanged(Me, e)
    End Sub
#End Region

End Class
