' Keeps a device's clock and the local (DAS) clock in step by reading and writing device channels
' tagged with clock attributes. SetupClock must run first: it maps tagged channels into
' mClockChannels, decides whether the clock can be read, written or used to set the DAS clock,
' picks drift and frozen-clock limits, and registers a repeating interval. Each interval tick
' reads the device clock into mRecentClock and mRecentClockDasTime, which EstimatedClock and
' DeviceClockIsFrozen extrapolate from. It then either sets the DAS clock from the device or sets
' the device clock from the DAS, never both. Counters kept across ticks delay re-checks after a
' set and stop automatic device setting when repeated sets suggest another DAS is changing the
' clock too.
Option Strict On
Option Explicit On

Imports Lantarel.C6.Messages
Imports Lantarel.C6.Clock

Public Class IOSDeviceClock

    ''' <summary>
    ''' Allowed difference, in seconds, between the estimated device clock and the DAS clock before
    ''' a set is made. SetupClock picks 180 when no seconds channel is readable, because the device
    ''' value then only changes once a minute, and 45 when seconds can be read, whether or not the
    ''' DAS clock is also set.
    ''' </summary>
    Private Const clngMaxClockDrift_CanNotUseSeconds As Integer = 180
    Private Const clngMaxClockDrift_CanUseSeconds As Integer = 45
    Private Const clngMaxClockDrift_CanUseSecondsAndSetDASClock As Integer = 45
    ''' <summary>
    ''' Active drift limit; SetupClock assigns it from the constants above, and MaxClockDriftSeconds
    ''' can override it within 3 to 300.
    ''' </summary>
    Private mlngMaxClockDrift As Integer

    ''' <summary>
    ''' Seconds without any change in the device clock value after which DeviceClockIsFrozen reports
    ''' True. It is 60 when only minutes are readable, so a healthy clock still changes within one
    ''' period, and 30 when seconds are readable.
    ''' </summary>
    Private Const clngDeviceClockFrozenPeriod_CanNotUseSeconds As Integer = 60
    Private Const clngDeviceClockFrozenPeriod_CanUseSeconds As Integer = 30
    Private mDeviceClockFrozenDetectionPeriod As Integer


    'When a setting of the PLC clock occurs (either via our SetDeviceClock() method or by a DAS's SetDeviceClock()), we suspend
    'comparing the clock until after the PLC clock is changed.  This attempts to keep us out of trouble if two DAS are trying to change the time.

    'When a setting of the DAS clock occurs, we suspend comparing the clock to the PLC clock.

    'Dueling DAS detection: If we detect repeated clock changes, alert the user and stop automatically setting the time.

    Private Const clngCheckAfterSetDelay As Integer = 90
    ''' <summary>
    ''' Duel detection treats more than clngDuelDetection_MaxSetsInPeriod automatic device sets
    ''' within this many accumulated seconds as another DAS setting the clock too.
    ''' clngCheckAfterSetDelay is the number of accumulated interval seconds to wait after an
    ''' automatic set before comparing again.
    ''' </summary>
    Private Const clngDuelDetection_Period As Integer = 900
    Private Const clngDuelDetection_MaxSetsInPeriod As Integer = 3

    ''' <summary>
    ''' Set only by CompareAndSetDeviceClock and never cleared in this class. Once a duel is seen,
    ''' the comparison-based device set stops for the life of the object and only the daily auto-set
    ''' time remains.
    ''' </summary>
    Private mDuelDetected As Boolean

    ''' <summary>
    ''' Accumulated interval seconds to wait after setting the DAS clock before
    ''' CompareAndSetDASClock compares again.
    ''' </summary>
    Private Const clngCheckAfterSetDelayDAS As Integer = 180

    ''' <summary>
    ''' Has one slot per ClockChannelArrayIndex value (MaxIndex + 1 entries). A slot is Nothing when
    ''' no channel of this device carries that attribute or when SetupClock_VerifyReadChannels
    ''' dropped a redundant source.
    ''' </summary>
    Private mClockChannels(Me.ClockChannelArrayIndex.MaxIndex) As IOSChannelCore
    ''' <summary>
    ''' Capability flags are computed once by SetupClock, and the interval handler and
    ''' SetDeviceClock branch on them. SetupClock never leaves mCanWriteClock and mCanSetDasClock
    ''' both True.
    ''' </summary>
    Private mCanReadClock As Boolean
    Private mCanWriteClock As Boolean
    Private mblnCanReadSeconds As Boolean
    Private mCanSetDasClock As Boolean

    ''' <summary>
    ''' mRecentClock is the last distinct value read from the device clock, and the next field is
    ''' the local time at which that value was first seen. Both are Nothing after a failed read,
    ''' which makes EstimatedClock fall back to local time and DeviceClockIsFrozen report True.
    ''' </summary>
    Private mRecentClock As Date
    Private mRecentClockDasTime As Date

    Private mMain As IOSMainCore
    ''' <summary>
    ''' Created by SetupClock only when the clock can be read or written; its IntervalExpired event
    ''' drives every periodic check.
    ''' </summary>
    Private WithEvents mCheckClockInterval As ClockInterval
    Private mDevice As IOSDeviceCore

    ''' <summary>
    ''' Roles a clock channel can play, read roles first and then write roles; MaxIndex aliases the
    ''' last member so the array above covers every role. ReadSecondSetDASClock is copied into the
    ''' ReadSecond slot during setup, so later code reads seconds only from ReadSecond.
    ''' </summary>
    Private Enum ClockChannelArrayIndex
        ReadYYYY = 0
        ReadYY
        ReadMMDD
        ReadHHMM
        ReadMonth
        ReadDay
        ReadHour
        ReadMinute
        ReadSecond
        ReadSecondSetDASClock

        WriteYYYY
        WriteYY
        WriteMMDD
        WriteHHMM
        WriteMonth
        WriteDay
        WriteHour
        WriteMinute
        WriteSecond
        WriteSetClock
        WriteESCClock

        MaxIndex = WriteESCClock
    End Enum

    ''' <summary>
    ''' Fallback set time used when comparison is not possible. Only its hour and minute are used,
    ''' and the device clock is set during the first 10 seconds of that minute.
    ''' </summary>
    Private Const cdtmDailyAutoSetClockTime As Date = #11:35:00 PM#


    ''' <summary>
    ''' Only stores references; no channels are examined and no interval runs until SetupClock is
    ''' called.
    ''' </summary>
    Friend Sub New(ByVal objMain As IOSMainCore, ByVal objDevice As IOSDeviceCore)
        MyBase.new()
        mMain = objMain
        mDevice = objDevice
    End Sub

    ''' <summary>
    ''' Returns 0 when no device object was supplied, and that value then also appears in log
    ''' messages.
    ''' </summary>
    Public ReadOnly Property DeviceID() As Integer
        Get
            If mDevice Is Nothing Then
                Return 0
            Else
                Return mDevice.DeviceID
            End If
        End Get
    End Property

    Public ReadOnly Property RecentClock() As Date
        Get
            Return mRecentClock
        End Get
    End Property

    Public ReadOnly Property RecentClockDASTime() As Date
        Get
            Return mRecentClockDasTime
        End Get
    End Property

    ''' <summary>
    ''' Measures how long ago the device value last changed, not whether it is behind. Example with
    ''' a 30 second period: a last change seen at 12:00:00 and a local time of 12:00:31 give 31
    ''' &gt;= 30, so True. Abs makes a local clock moved backwards count as well, and a cleared
    ''' mRecentClockDasTime (Nothing) always gives True.
    ''' </summary>
    Public ReadOnly Property DeviceClockIsFrozen() As Boolean
        Get
            Return (Math.Abs(ZZDateMethods.NowLocal.Subtract(mRecentClockDasTime).TotalSeconds) >= Me.mDeviceClockFrozenDetectionPeriod)
        End Get
    End Property

    ''' <summary>
    ''' Extrapolates the last device reading by the local time elapsed since that reading was first
    ''' seen. Example: the device showed 10:00:00 when the local clock read 10:00:05, so at local
    ''' 10:00:20 the estimate is 10:00:15.
    ''' </summary>
    Public ReadOnly Property EstimatedClock() As Date
        Get
            Dim secs As Double
            Dim dtmNow As Date

            dtmNow = ZZDateMethods.NowLocal

            Try

                ' Comparing with Nothing tests for the default Date value, which is what failed
                ' reads store; an unreadable or never-read clock simply yields local time.
                If (mCanReadClock = False) OrElse (mRecentClock = Nothing) OrElse (mRecentClockDasTime = Nothing) Then
                    Return dtmNow
                End If

                'Estimate current PLC clock
                secs = dtmNow.Subtract(mRecentClockDasTime).TotalSeconds
                If secs < 0 Then
                    'this shouldn't happen unless we get a clock from the device that is ahead of the DAS clock
                    'or if mRecentClockDasTime is set improperly
                    Return Me.mRecentClock
                End If

                Return mRecentClock.AddSeconds(secs)

            Catch ex As Exception
                Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                        SeverityLevel.ERR, "C6IOSCORE-0227", _
                        "Cannot estimate device/PLC clock.", _
                        ex, _
                        "DeviceID=" & CStr(Me.DeviceID), _
                        "RecentClock=" & CStr(Me.mRecentClock), _
                        "RecentClockDASTime=" & CStr(mRecentClockDasTime) _
                        )
                ' Falling back to local time means a caller comparing the estimate against local
                ' time sees no drift and makes no set.
                Return dtmNow
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Clamped to 3 through 300 seconds, so 1 becomes 3 and 500 becomes 300. SetupClock assigns the
    ''' field directly, so a value set before SetupClock runs is overwritten.
    ''' </summary>
    Public Property MaxClockDriftSeconds() As Integer
        Get
            Return Me.mlngMaxClockDrift
        End Get

        Set(ByVal value As Integer)
            Me.mlngMaxClockDrift = value
            If Me.mlngMaxClockDrift < 3 Then Me.mlngMaxClockDrift = 3
            If Me.mlngMaxClockDrift > 300 Then Me.mlngMaxClockDrift = 300
        End Set
    End Property

    ''' <summary>
    ''' Must run once before the interval can fire, and the order matters. Channels are found first,
    ''' read verification sets mCanReadClock, mblnCanReadSeconds and mCanSetDasClock, and write
    ''' verification sets mCanWriteClock. The limits chosen at the end depend on those flags. Any
    ''' exception turns all capabilities off.
    ''' </summary>
    Friend Sub SetupClock()

        Try

            SetupClock_FindChannels()
            SetupClock_VerifyReadChannels()

            If Me.mCanReadClock = False Then
                Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                        SeverityLevel.NOTICE, "C6IOSCORE-0228", _
                        String.Format("IOS cannot read device clock (DeviceID={0})", Me.DeviceID))
            End If

            SetupClock_VerifyWriteChannels()

            If Me.mCanWriteClock = False Then
                Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                        SeverityLevel.NOTICE, "C6IOSCORE-0229", _
                        String.Format("IOS cannot set device clock (DeviceID={0})", Me.DeviceID))
            End If

            ' Both directions cannot be active at once, so having both disables both rather than
            ' picking one.
            If (Me.mCanWriteClock = True) AndAlso (Me.mCanSetDasClock = True) Then
                Me.mCanWriteClock = False
                Me.mCanSetDasClock = False
                Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                        SeverityLevel.CONFIGERR, "C6IOSCORE-0230", _
                        String.Format("Cannot set both device clock and DAS clock; they are mutually exclusive (DeviceID={0})", Me.DeviceID))
            End If


            If (mCanReadClock = True) OrElse (Me.mCanWriteClock = True) Then
                ' No interval is created when the clock can neither be read nor written, so such a
                ' device is never checked.
                mCheckClockInterval = mMain.Intervals.AddRepeatingInterval(clngDeviceClockCheckFrequency, 0, clngIntervalSequence_CheckDeviceClocks, WhenToFireEnum.FireWhenStarted, 0, String.Format("Check Clock (Device {0})", Me.DeviceID), Nothing, EnabledEnum.ENABLED)
            End If

            mlngMaxClockDrift = clngMaxClockDrift_CanNotUseSeconds
            ' With seconds readable the limit is 45 whether or not the DAS clock is set; otherwise
            ' it stays at 180.
            If (mblnCanReadSeconds = True) AndAlso (mCanSetDasClock = True) Then mlngMaxClockDrift = clngMaxClockDrift_CanUseSecondsAndSetDASClock _
                    Else If mblnCanReadSeconds = True Then Me.mlngMaxClockDrift = clngMaxClockDrift_CanUseSeconds


            ' Depends on the seconds capability, which SetupClock_VerifyReadChannels only grants
            ' when the clock itself is readable.
            mDeviceClockFrozenDetectionPeriod = Me.clngDeviceClockFrozenPeriod_CanNotUseSeconds
            If mblnCanReadSeconds = True Then Me.mDeviceClockFrozenDetectionPeriod = Me.clngDeviceClockFrozenPeriod_CanUseSeconds
        Catch ex As Exception
            Lantarel.C6.Messages.MessageRaising.RaiseMessage(SeverityLevel.ERR, _
                    "C6IOSCORE-0231", _
                    "Cannot setup device/PLC clock.", _
                    ex, _
                    "DeviceID=" & CStr(Me.DeviceID))
            ' With every capability off, an interval registered before the failure still fires but
            ' its handler does nothing.
            mCanReadClock = False
            mCanWriteClock = False
            mCanSetDasClock = False
        End Try
    End Sub

    ''' <summary>
    ''' Scans every channel known to the channels manager and keeps those whose DeviceID matches
    ''' this device. Each recognised attribute goes to its slot and unrecognised attributes are
    ''' ignored. A channel carrying several clock attributes fills several slots.
    ''' </summary>
    Private Sub SetupClock_FindChannels()
        Dim objChannel As IOSChannelCore
        Dim lngDeviceID As Integer
        Dim s As String

        lngDeviceID = Me.DeviceID

        For Each objChannel In Me.mMain.ChannelsManager.Channels.Values
            If objChannel.DeviceID = lngDeviceID Then
                If objChannel.Attributes IsNot Nothing Then
                    For Each s In objChannel.Attributes
                        Select Case s
                            Case "READYYYY"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.ReadYYYY, objChannel)
                            Case "READYY"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.ReadYY, objChannel)
                            Case "READMMDD"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.ReadMMDD, objChannel)
                            Case "READHHMM"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.ReadHHMM, objChannel)
                            Case "READMONTH"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.ReadMonth, objChannel)
                            Case "READDAY"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.ReadDay, objChannel)
                            Case "READHOUR"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.ReadHour, objChannel)
                            Case "READMINUTE"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.ReadMinute, objChannel)
                            Case "READSECOND"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.ReadSecond, objChannel)
                            Case "READSECONDSETDASCLOCK"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.ReadSecondSetDASClock, objChannel)

                            Case "WRITEYYYY"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteYYYY, objChannel)
                            Case "WRITEYY"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteYY, objChannel)
                            Case "WRITEMMDD"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteMMDD, objChannel)
                            Case "WRITEHHMM"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteHHMM, objChannel)
                            Case "WRITEMONTH"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteMonth, objChannel)
                            Case "WRITEDAY"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteDay, objChannel)
                            Case "WRITEHOUR"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteHour, objChannel)
                            Case "WRITEMINUTE"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteMinute, objChannel)
                            Case "WRITESECOND"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteSecond, objChannel)
                            Case "SETCLOCK"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteSetClock, objChannel)
                            Case "WRITEESCCLOCK"
                                StoreChannelInfo(Me.ClockChannelArrayIndex.WriteESCClock, objChannel)
                        End Select
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The first channel stored for a role wins. A later channel with the same attribute is
    ''' reported as a configuration error and left out, so the result depends on the channels
    ''' manager's enumeration order.
    ''' </summary>
    Private Sub StoreChannelInfo(ByVal index As ClockChannelArrayIndex, ByVal channel As IOSChannelCore)
        If Me.mClockChannels(index) IsNot Nothing Then
            Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                SeverityLevel.CONFIGERR, "C6IOSCORE-0232", _
                String.Format("Channels {0} and {1} have the same device clock attribute (DeviceID={2})", Me.mClockChannels(index).ChannelID, channel.ChannelID, Me.DeviceID))
        Else
            Me.mClockChannels(index) = channel
        End If

    End Sub

    ''' <summary>
    ''' Removes overlapping sources so each date or time part has one source, then derives the read
    ''' capabilities. YYYY is preferred over YY. Separate month and day channels win over MMDD only
    ''' when both exist; otherwise MMDD is kept and a lone month or day channel is dropped. HHMM
    ''' against hour and minute follows the same pattern.
    ''' </summary>
    Private Sub SetupClock_VerifyReadChannels()

        'If both the combined channel and the separate channels exist, use only one of them
        If (mClockChannels(Me.ClockChannelArrayIndex.ReadYYYY) IsNot Nothing) AndAlso (mClockChannels(Me.ClockChannelArrayIndex.ReadYY) IsNot Nothing) Then
            Me.ClearArrayRow(Me.ClockChannelArrayIndex.ReadYY)
        End If

        If (mClockChannels(Me.ClockChannelArrayIndex.ReadMMDD) IsNot Nothing) AndAlso (mClockChannels(Me.ClockChannelArrayIndex.ReadMonth) IsNot Nothing) AndAlso (mClockChannels(Me.ClockChannelArrayIndex.ReadDay) IsNot Nothing) Then
            Me.ClearArrayRow(Me.ClockChannelArrayIndex.ReadMMDD)
        ElseIf mClockChannels(Me.ClockChannelArrayIndex.ReadMMDD) IsNot Nothing Then
            Me.ClearArrayRow(Me.ClockChannelArrayIndex.ReadMonth)
            Me.ClearArrayRow(Me.ClockChannelArrayIndex.ReadDay)
        End If

        If (mClockChannels(Me.ClockChannelArrayIndex.ReadHHMM) IsNot Nothing) AndAlso (mClockChannels(Me.ClockChannelArrayIndex.ReadHour) IsNot Nothing) AndAlso (mClockChannels(Me.ClockChannelArrayIndex.ReadMinute) IsNot Nothing) Then
            Me.ClearArrayRow(Me.ClockChannelArrayIndex.ReadHHMM)
        ElseIf mClockChannels(Me.ClockChannelArrayIndex.ReadHHMM) IsNot Nothing Then
            Me.ClearArrayRow(Me.ClockChannelArrayIndex.ReadHour)
            Me.ClearArrayRow(Me.ClockChannelArrayIndex.ReadMinute)
        End If

        'Get the channels we have to work with
        Dim blnYear As Boolean
        ' Each part counts as available if any of its sources survived the pruning above.
        If (mClockChannels(Me.ClockChannelArrayIndex.ReadYYYY) IsNot Nothing) OrElse (mClockChannels(Me.ClockChannelArrayIndex.ReadYY) IsNot Nothing) Then blnYear = True

        Dim blnMonth As Boolean
        If (mClockChannels(Me.ClockChannelArrayIndex.ReadMMDD) IsNot Nothing) OrElse (mClockChannels(Me.ClockChannelArrayIndex.ReadMonth) IsNot Nothing) Then blnMonth = True

        Dim blnDay As Boolean
        If (mClockChannels(Me.ClockChannelArrayIndex.ReadMMDD) IsNot Nothing) OrElse (mClockChannels(Me.ClockChannelArrayIndex.ReadDay) IsNot Nothing) Then blnDay = True

        Dim blnHour As Boolean
        If (mClockChannels(Me.ClockChannelArrayIndex.ReadHHMM) IsNot Nothing) OrElse (mClockChannels(Me.ClockChannelArrayIndex.ReadHour) IsNot Nothing) Then blnHour = True

        Dim blnMinute As Boolean
        If (mClockChannels(Me.ClockChannelArrayIndex.ReadHHMM) IsNot Nothing) OrElse (mClockChannels(Me.ClockChannelArrayIndex.ReadMinute) IsNot Nothing) Then blnMinute = True

        Dim blnCanReadSeconds As Boolean
        Dim blnCanSetDasClock As Boolean

        'The channel that may let us read the clock seconds
        If Me.mClockChannels(ClockChannelArrayIndex.ReadSecondSetDASClock) IsNot Nothing Then
            ' This one channel grants both seconds and the right to set the DAS clock.
            blnCanReadSeconds = True
            blnCanSetDasClock = True

            'Make seconds available in main tracking
            mClockChannels(Me.ClockChannelArrayIndex.ReadSecond) = Me.mClockChannels(ClockChannelArrayIndex.ReadSecondSetDASClock)
        ElseIf Me.mClockChannels(ClockChannelArrayIndex.ReadSecond) IsNot Nothing Then
            blnCanReadSeconds = True
        End If


        'Set up the overall capabilities
        Me.mCanReadClock = (blnHour AndAlso blnMinute)

        ' Reading the clock needs hour and minute, and seconds only count when that holds. Setting
        ' the DAS clock further needs year, month, day and hour sources plus the seconds channel.
        mblnCanReadSeconds = (Me.mCanReadClock AndAlso blnCanReadSeconds)

        Me.mCanSetDasClock = (blnCanSetDasClock AndAlso (blnYear = True) AndAlso (blnMonth = True) AndAlso (blnDay = True) AndAlso (blnHour = True) AndAlso (blnCanReadSeconds = True) AndAlso blnCanReadSeconds)


        ' Reports only when the DAS-setting channel was configured but the date parts it needs are
        ' missing.
        If blnCanSetDasClock And (Me.mCanSetDasClock = False) Then
            Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                SeverityLevel.CONFIGERR, "C6IOSCORE-0233", _
                String.Format("IOS cannot synchronize DAS clock to device clock; cannot read full date/time from device {0}", Me.DeviceID))
            Me.mCanSetDasClock = False
        End If

    End Sub

    ''' <summary>
    ''' Each part is writable if one of its alternative channels is present and allows hardware
    ''' writes. The device clock counts as writable with a clock set indicator plus hour and minute,
    ''' or with the ESC channel alone.
    ''' </summary>
    Private Sub SetupClock_VerifyWriteChannels()
        Dim blnYear As Boolean
        Dim blnMonth As Boolean
        Dim blnDay As Boolean
        Dim blnHour As Boolean
        Dim blnMinute As Boolean
        Dim blnSecond As Boolean
        Dim blnSetClock As Boolean
        Dim blnESCClock As Boolean

        'Get the channels we have to work with
        blnYear = Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteYYYY, "YYYY") OrElse Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteYY, "YY")
        ' OrElse stops at the first writable source, so the second alternative is checked, and
        ' reported if unwritable, only when the first is absent or unwritable. An unwritable MMDD
        ' channel is checked and reported for both month and day, and HHMM likewise for hour and
        ' minute.
        blnMonth = Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteMMDD, "MMDD") OrElse Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteMonth, "month")
        blnDay = Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteMMDD, "MMDD") OrElse Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteDay, "day")
        blnHour = Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteHHMM, "HHMM") OrElse Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteHour, "hour")
        blnMinute = Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteHHMM, "HHMM") OrElse Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteMinute, "minute")
        ' Seconds are written when a channel exists but do not affect mCanWriteClock.
        blnSecond = Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteSecond, "second")

        blnSetClock = Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteSetClock, "clock set indicator")
        blnESCClock = Me.SetupClock_VerifyWriteChannels_OneChannel(ClockChannelArrayIndex.WriteESCClock, "ESC YYMMDDHHMMSS")


        ' The ESC channel must be the only write channel. Combining it with any other clears every
        ' write flag, so mCanWriteClock ends False.
        If (blnESCClock = True) AndAlso _
                ( _
                (blnYear = True) OrElse _
                (blnMonth = True) OrElse _
                (blnDay = True) OrElse _
                (blnHour = True) OrElse _
                (blnMinute = True) OrElse _
                (blnSecond = True) OrElse _
                (blnSetClock = True) _
                ) Then
            Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                SeverityLevel.CONFIGERR, "C6IOSCORE-0234", _
                String.Format("IOS cannot set device clock; WRITEESCCLOCK cannot be used with other WRITE clock channels (DeviceID={0})", Me.DeviceID))

            blnESCClock = False

            blnYear = False
            blnMonth = False
            blnDay = False
            blnHour = False
            blnMinute = False
            blnSecond = False
            blnSetClock = False

        End If


        'Set up the overall capabilities
        Me.mCanWriteClock = (((blnSetClock = True) AndAlso (blnHour = True) AndAlso (blnMinute = True)) OrElse (blnESCClock = True))

    End Sub

    ''' <summary>
    ''' Returns True only for a configured channel whose HWWriteAllowed is True. An absent channel
    ''' gives False silently, while a configured but unwritable one is reported before returning
    ''' False.
    ''' </summary>
    Private Function SetupClock_VerifyWriteChannels_OneChannel(ByVal index As ClockChannelArrayIndex, ByVal clockItemDescription As String) As Boolean
        Dim objChannel As IOSChannelCore

        objChannel = Me.mClockChannels(index)
        If objChannel Is Nothing Then
            Return False
        End If

        If objChannel.HWWriteAllowed = True Then
            Return True
        End If

        Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
            SeverityLevel.CONFIGERR, "C6IOSCORE-0235", _
            String.Format("Cannot write to device {0} clock; cannot write '{1}' to channel {2}", Me.DeviceID, clockItemDescription, objChannel.ChannelID))
        Return False
    End Function

    ''' <summary>
    ''' Takes an Integer, so enum members arrive as their numeric value.
    ''' </summary>
    Private Sub ClearArrayRow(ByVal index As Integer)
        mClockChannels(index) = Nothing
    End Sub

    ''' <summary>
    ''' Counts interval ticks up to 25. Device and DAS setting both wait until it exceeds 24, so
    ''' nothing is set during the first 25 ticks after startup or, in DAS mode, after a read with
    ''' missing data.
    ''' </summary>
    Private mCheckTickCount As Integer
    ''' <summary>
    ''' Runs on every tick of the repeating interval: it reads the device clock if possible, then
    ''' takes the DAS-setting path or the device-setting path. Only one of those can apply, because
    ''' SetupClock never leaves both capabilities on.
    ''' </summary>
    Private Sub mCheckClockInterval_IntervalExpired(ByVal sender As Object, ByVal e As System.EventArgs) Handles mCheckClockInterval.IntervalExpired
        Dim blnAnyDataMissing As Boolean
        Dim dtmCurrentTime As Date

        Try

            'Avoid integer overflow by not counting to high.
            If mCheckTickCount <= 24 Then mCheckTickCount = mCheckTickCount + 1

            If Me.mCanReadClock = True Then

                Me.ReadCurrentDeviceClock(blnAnyDataMissing)

                If Me.mCanSetDasClock = True Then

                    ' Both frozen periods SetupClock can pick, 30 and 60, satisfy this assertion.
                    Debug.Assert(120 > mDeviceClockFrozenDetectionPeriod, "C6IOSCORE-0236")
                    ' Any missing or invalid part restarts the 25-tick wait. The DAS clock is
                    ' therefore only set after 25 consecutive complete reads, and only while the
                    ' device value keeps changing.
                    If blnAnyDataMissing = True Then
                        mCheckTickCount = 0

                    ElseIf (mCheckTickCount > 24) AndAlso (DeviceClockIsFrozen = False) Then
                        'After we check to make sure the device clock is fresh (and changing appropriately)
                        'we check the local clock to see if we should set it
                        Me.CompareAndSetDASClock()
                    End If


                End If

            End If

            ' Device setting also needs the devices manager to allow it, the 25-tick wait to be
            ' done and, when the clock can be read, a fresh device reading.
            If (Me.mCanWriteClock = True) And (Me.mMain.DevicesManager.IsClockSetAllowed = True) AndAlso (mCheckTickCount > 24) AndAlso ((Me.mCanReadClock = False) OrElse (DeviceClockIsFrozen = False)) Then
                ' CompareAndSetDeviceClock returns at once after a duel, which hands device
                ' setting over to the daily block below.
                If Me.mCanReadClock = True Then Me.CompareAndSetDeviceClock()

                If (mDuelDetected = True) OrElse (Me.mCanReadClock = False) Then

                    'If the device clock cannot be compared, see if it is the daily auto-set time and if so, set the PLC clock.

                    dtmCurrentTime = Now
                    ' Matches 23:35:00 through 23:35:09 local time. Nothing records that the daily
                    ' set already happened, so whether this fires once, several times or not at
                    ' all depends on the interval frequency.
                    If (Hour(dtmCurrentTime) = Hour(cdtmDailyAutoSetClockTime)) And (Minute(dtmCurrentTime) = Minute(cdtmDailyAutoSetClockTime)) And (Second(dtmCurrentTime) < 10) Then
                        SetDeviceClock()
                    End If

                End If

            End If
        Catch ex As Exception
            Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                SeverityLevel.ERR, "C6IOSCORE-0237", _
                "Cannot check device/PLC clock.", _
                ex, _
                "DeviceID=" & CStr(Me.DeviceID))

        End Try
    End Sub

    ''' <summary>
    ''' Assembles a device time from whichever read channels setup kept. A missing or bad date part
    ''' is replaced by the local date part and sets isAnyDataMissing. A missing or bad hour or
    ''' minute also marks the reading out of range, so nothing is stored and the previous reading
    ''' stays; repeated failures let DeviceClockIsFrozen become True.
    ''' </summary>
    Private Sub ReadCurrentDeviceClock(ByRef isAnyDataMissing As Boolean)
        Dim dtmDas As Date

        Dim nvalItemValue As Nullable(Of Decimal)

        Dim intYYYY As Integer
        Dim intMM As Integer
        Dim intDD As Integer
        Dim intHH As Integer
        Dim intNM As Integer
        Dim intSS As Integer

        Dim dtmCandidateTime As Date
        Dim isAnyDataOutOfRange As Boolean

        'The time for use if no other value is provided
        dtmDas = ZZDateMethods.NowLocal

        'Assume we have everything.
        isAnyDataMissing = False

        Try

            'If we don't have a device, it is a simulation
            If (mDevice Is Nothing) OrElse (mDevice.SimulateValues = True) Then
                ' In simulation both values track the local clock, so EstimatedClock stays equal
                ' to local time.
                mRecentClock = dtmDas
                mRecentClockDasTime = dtmDas
                Exit Sub
            End If

            'These work to read the time from individual channels and digest into values.
            'A missing date part is replaced by the DAS date; a missing or invalid time part makes the clock unusable.

            If mClockChannels(Me.ClockChannelArrayIndex.ReadYYYY) IsNot Nothing Then
                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadYYYY).GetNumericValue()
                If nvalItemValue.HasValue = True Then intYYYY = CInt(nvalItemValue.Value)
            ElseIf mClockChannels(Me.ClockChannelArrayIndex.ReadYY) IsNot Nothing Then

                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadYY).GetNumericValue()
                ' A two-digit year keeps the local century: with a local year in the 2000s, a YY
                ' value of 5 gives 2005.
                If nvalItemValue.HasValue = True Then intYYYY = (dtmDas.Year \ 100) * 100 + CInt(nvalItemValue.Value)

            End If
            ' A missing year leaves intYYYY at 0, which this range test catches along with any
            ' year before 2000.
            If intYYYY < 2000 Then
                intYYYY = dtmDas.Year
                isAnyDataMissing = True
            End If

            'intMM
            If mClockChannels(Me.ClockChannelArrayIndex.ReadMonth) IsNot Nothing Then
                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadMonth).GetNumericValue()
                If nvalItemValue.HasValue = True Then intMM = CInt(nvalItemValue.Value)
            ElseIf mClockChannels(Me.ClockChannelArrayIndex.ReadMMDD) IsNot Nothing Then
                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadMMDD).GetNumericValue
                ' MMDD is packed as month * 100 + day, so 1225 gives month 12 here and day 25
                ' below.
                If nvalItemValue.HasValue = True Then intMM = CInt(nvalItemValue.Value) \ 100
            End If
            If intMM < 1 Or intMM > 12 Then
                intMM = dtmDas.Month
                isAnyDataMissing = True
            End If

            If mClockChannels(Me.ClockChannelArrayIndex.ReadDay) IsNot Nothing Then
                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadDay).GetNumericValue()
                If nvalItemValue.HasValue = True Then intDD = CInt(nvalItemValue.Value)
            ElseIf mClockChannels(Me.ClockChannelArrayIndex.ReadMMDD) IsNot Nothing Then
                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadMMDD).GetNumericValue
                If nvalItemValue.HasValue = True Then intDD = CInt(nvalItemValue.Value) Mod 100
            End If
            ' Only 1 to 31 is checked here. A day too large for its month, such as 31 in a 30-day
            ' month, fails later when the Date is built.
            If intDD < 1 Or intDD > 31 Then
                intDD = dtmDas.Day
                isAnyDataMissing = True
            End If

            ' Unlike date parts, a missing hour or minute has no local fallback; the out-of-range
            ' flag prevents storing the reading.
            If mClockChannels(Me.ClockChannelArrayIndex.ReadHour) IsNot Nothing Then
                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadHour).GetNumericValue()
                If nvalItemValue.HasValue = True Then
                    intHH = CInt(nvalItemValue.Value)
                Else
                    isAnyDataOutOfRange = True
                    isAnyDataMissing = True
                End If
            ElseIf mClockChannels(Me.ClockChannelArrayIndex.ReadHHMM) IsNot Nothing Then
                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadHHMM).GetNumericValue
                If nvalItemValue.HasValue = True Then
                    ' HHMM is packed as hour * 100 + minute, so 1437 gives hour 14 here and minute
                    ' 37 below.
                    intHH = CInt(nvalItemValue.Value) \ 100
                Else
                    isAnyDataOutOfRange = True
                    isAnyDataMissing = True
                End If
            End If
            If intHH < 0 Or intHH > 23 Then
                isAnyDataOutOfRange = True
                isAnyDataMissing = True
            End If

            If mClockChannels(Me.ClockChannelArrayIndex.ReadMinute) IsNot Nothing Then
                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadMinute).GetNumericValue()
                If nvalItemValue.HasValue = True Then
                    intNM = CInt(nvalItemValue.Value)
                Else
                    isAnyDataOutOfRange = True
                    isAnyDataMissing = True
                End If
            ElseIf mClockChannels(Me.ClockChannelArrayIndex.ReadHHMM) IsNot Nothing Then
                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadHHMM).GetNumericValue
                If nvalItemValue.HasValue = True Then
                    intNM = CInt(nvalItemValue.Value) Mod 100
                Else
                    isAnyDataOutOfRange = True
                    isAnyDataMissing = True
                End If
            End If
            If intNM < 0 Or intNM > 59 Then
                isAnyDataOutOfRange = True
                isAnyDataMissing = True
            End If


            'Seconds
            If mClockChannels(Me.ClockChannelArrayIndex.ReadSecond) IsNot Nothing Then
                ' Without a seconds channel, every read counts as missing data and uses 0 seconds.
                ' Only the DAS-setting path acts on that flag, and that path is enabled only with
                ' a seconds channel.
                nvalItemValue = mClockChannels(Me.ClockChannelArrayIndex.ReadSecond).GetNumericValue()
                If nvalItemValue.HasValue = True Then
                    intSS = CInt(nvalItemValue.Value)
                Else
                    isAnyDataMissing = True
                End If
            Else
                intSS = 0
                isAnyDataMissing = True
            End If

        Catch ex As Exception
            Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                SeverityLevel.ERR, "C6IOSCORE-0238", _
                "Could not determine value of device clock.", _
                ex)
            ' Clearing both values makes EstimatedClock return local time and DeviceClockIsFrozen
            ' return True until a good read arrives.
            mRecentClock = Nothing
            mRecentClockDasTime = Nothing
            isAnyDataMissing = True
            Exit Sub
        End Try

        'If what we have isn't valid, don't store it.
        If isAnyDataOutOfRange = False Then
            'The try..catch is in case everything is "in range", but is still bogus (such as 31 April)
            Try
                ' New Date throws on combinations the range checks let through, such as day 31 in
                ' a 30-day month.
                dtmCandidateTime = New Date(intYYYY, intMM, intDD, intHH, intNM, intSS)
            Catch ex As Exception
                Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                    SeverityLevel.ERR, "C6IOSCORE-0239", _
                    "Device clock is not valid.", _
                    New String() _
                    { _
                    String.Format("Y,M,D,H,m,S={0},{1},{2},{3},{4},{5}", intYYYY, intMM, intDD, intHH, intNM, intSS), _
                    "DeviceID=" & CStr(Me.DeviceID) _
                    } _
                    )
                ' Same reset as after a read failure, so no comparison uses this reading.
                mRecentClock = Nothing
                mRecentClockDasTime = Nothing
                Exit Sub
            End Try


            'If we get a new value for the clock, remember the clock value and the DAS time when we read it.
            If mRecentClock <> dtmCandidateTime Then
                'To approximate current time of PLC, can add dasTimeNow.Subtract(dastimeOfReadGiven) to the value from the device.
                mRecentClock = dtmCandidateTime
                ' Keeping the first local time at which a value appeared, rather than the latest,
                ' lets DeviceClockIsFrozen see a stopped clock and lets EstimatedClock add the
                ' elapsed time. Without seconds the value changes once a minute and the estimate
                ' runs from that change.
                mRecentClockDasTime = dtmDas
            End If

        End If

    End Sub

    ''' <summary>
    ''' Device-setting path. After an automatic set it waits clngCheckAfterSetDelay seconds of ticks
    ''' before comparing, and it counts sets inside a clngDuelDetection_Period window. It declares a
    ''' duel when a further set would exceed clngDuelDetection_MaxSetsInPeriod within that window,
    ''' and only sets when the estimate differs from local time by more than the drift limit.
    ''' </summary>
    Private Sub CompareAndSetDeviceClock()
        Dim dtmCurrentTime As Date
        Dim blnShouldSetDeviceClock As Boolean

        'If we have detected a duel, give up.
        If mDuelDetected = True Then Exit Sub

        'If we have just set the device clock, wait until the change is seen.
        If mSetPlcClockCounter > 0 Then
            ' Both timers advance by the interval length on each call while sets are being
            ' counted; they only gain time on ticks that reach this method.
            mSetAppAndPlcClockTimeSeconds = mSetAppAndPlcClockTimeSeconds + mCheckClockInterval.IntervalSeconds
            mDelayAutoSetAppAndPlcClockCounter = mDelayAutoSetAppAndPlcClockCounter + mCheckClockInterval.IntervalSeconds

            'Prevent integer overflow. And if no sets in a while, reset so that we can set time.
            If mSetAppAndPlcClockTimeSeconds >= clngDuelDetection_Period Then
                ' After 900 accumulated seconds the window closes and every counter resets, so
                ' earlier sets no longer count toward a duel and the post-set wait ends.
                mSetAppAndPlcClockTimeSeconds = 0
                mDelayAutoSetAppAndPlcClockCounter = 0
                mSetPlcClockCounter = 0
            End If

            ' With a 30 second interval, the delay reaches 90 on the third tick after a set, and
            ' comparison resumes on that tick.
            If mDelayAutoSetAppAndPlcClockCounter < clngCheckAfterSetDelay Then Exit Sub
        End If

        dtmCurrentTime = ZZDateMethods.NowLocal
        ' Comparison is skipped during minutes 55 through 04 of every hour.
        If (Minute(dtmCurrentTime) < 5) Or (Minute(dtmCurrentTime) >= 55) Then Exit Sub

        'Set the PLC clock if needed
        blnShouldSetDeviceClock = (Math.Abs(Me.EstimatedClock.Subtract(dtmCurrentTime).TotalSeconds) > mlngMaxClockDrift)


        'If we should set the clock, then do that
        If blnShouldSetDeviceClock = True Then

            'If we can't use seconds, then we only set the PLC clock at the top of the minute
            If mClockChannels(Me.ClockChannelArrayIndex.ReadSecond) Is Nothing Then
                ' The ReadSecond slot also holds a ReadSecondSetDASClock channel when one was
                ' configured, so this limit only applies when no seconds channel of either kind
                ' exists.
                If Second(dtmCurrentTime) > 10 Then Exit Sub
            End If

            'This is where we check for a duel of setting the time. If that does happen we stop trying.
            If (mSetPlcClockCounter + 1 > clngDuelDetection_MaxSetsInPeriod) AndAlso (mSetAppAndPlcClockTimeSeconds < clngDuelDetection_Period) Then
                ' Example: with three sets already counted and 400 accumulated seconds in the
                ' window, a fourth set would exceed the limit of 3 inside 900 seconds, so a duel
                ' is declared instead of setting.
                Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                    SeverityLevel.WARNING, "C6IOSCORE-0240", _
                    String.Format("It appears that multiple DAS are automatically setting the device clock and the DAS clocks are not synchronized (""dueling DAS""). CeDAR will stop checking the device clock. (Device={0}, {1})", Me.DeviceID, Me.mDevice.DeviceName))
                Me.mDuelDetected = True
                Exit Sub
            End If  'End of the check to see if we have a duel.

            'If we had a chance to set the PLC clock, do so
            mSetPlcClockCounter = mSetPlcClockCounter + 1
            ' Restarting the delay makes the following ticks wait before comparing again, giving
            ' the device time to show the new value.
            mDelayAutoSetAppAndPlcClockCounter = 0
            Call SetDeviceClock()
        End If
    End Sub


    ''' <summary>
    ''' Public entry for both automatic and direct sets. A default (Nothing) time has year 1, so
    ''' local time replaces it. It writes each configured write channel, with the clock set
    ''' indicator after the date and time parts, then raises DeviceClockChanged. Calls made directly
    ''' do not touch the duel counters, because only CompareAndSetDeviceClock updates them.
    ''' </summary>
    Public Sub SetDeviceClock(Optional ByVal dtmNewTime As Date = Nothing)
        Dim objChannel As IOSChannelCore
        Dim strMsgMain As String

        Try

            'If we don't have a channel, don't set the time
            If mCanWriteClock = False Then
                Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                    SeverityLevel.ERR, "C6IOSCORE-0241", _
                    String.Format("Cannot write to device clock (DeviceID={0})", Me.DeviceID))
                Exit Sub
            End If

            'If the year is too small (e.g. no time given), use the current time.
            If Year(dtmNewTime) < 2000 Then dtmNewTime = ZZDateMethods.NowLocal

            ' The old time in these messages is the estimate before any write, meaning the last
            ' device reading extrapolated to now.
            If mCanReadClock = True Then
                Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                    SeverityLevel.INFO, "C6IOSCORE-0242", _
                    String.Format("Current device clock = {0}; setting device clock to {1} (DeviceID={2})", Me.EstimatedClock, dtmNewTime, Me.DeviceID))
                ' The $device$, $oldtime$ and $newtime$ placeholders in the returned template are
                ' filled in by plain string replacement.
                strMsgMain = ZZInternationalization.StripStringKey("{{Msg_ChangedDeviceClockFromTo}}Changed device '$device$' clock from '$oldtime$' to '$newtime$'")
                strMsgMain = strMsgMain.Replace("$device$", mDevice.DeviceName)
                strMsgMain = strMsgMain.Replace("$oldtime$", Me.EstimatedClock.ToString())
                strMsgMain = strMsgMain.Replace("$newtime$", dtmNewTime.ToString())

            Else
                Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                    SeverityLevel.INFO, "C6IOSCORE-0243", _
                    String.Format("Current device time unknown; setting time to {0} (DeviceID={1})", dtmNewTime, Me.DeviceID))
                strMsgMain = ZZInternationalization.StripStringKey("{{Msg_ChangedDeviceClockTo}}Set device '$device$' clock to '$newtime$'")
                strMsgMain = strMsgMain.Replace("$device$", mDevice.DeviceName)
                strMsgMain = strMsgMain.Replace("$newtime$", dtmNewTime.ToString())
            End If


            'Full time, including year, month-day, hour-minute, second

            'YYYY
            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteYYYY)
            If objChannel IsNot Nothing Then
                ' Every part write passes False as the final argument, which the set indicator's
                ' own comment marks as low priority.
                mMain.WriteToChannel(String.Format("Set device {0} YYYY", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    CStr(dtmNewTime.Year), _
                    False)
            End If

            'YY
            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteYY)
            If objChannel IsNot Nothing Then
                ' Year Mod 100 keeps only the last two digits, so a year ending in 07 is written
                ' as 7 with no leading zero.
                mMain.WriteToChannel(String.Format("Set device {0} YY", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    CStr(dtmNewTime.Year Mod 100), _
                    False)
            End If

            'MMDD
            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteMMDD)
            If objChannel IsNot Nothing Then
                ' Packed the same way ReadCurrentDeviceClock unpacks MMDD: month 7 and day 4 give
                ' 704.
                mMain.WriteToChannel(String.Format("Set device {0} MMDD", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    CStr(dtmNewTime.Month * 100 + dtmNewTime.Day), _
                    False)
            End If

            'HHMM
            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteHHMM)
            If objChannel IsNot Nothing Then
                ' Hour 9 and minute 5 give 905; the reading side splits this back with \ 100 and
                ' Mod 100.
                mMain.WriteToChannel(String.Format("Set device {0} HHMM", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    CStr(dtmNewTime.Hour * 100 + dtmNewTime.Minute), _
                    False)
            End If


            'Specific piece-types
            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteMonth)
            If objChannel IsNot Nothing Then
                mMain.WriteToChannel(String.Format("Set device {0} month", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    CStr(dtmNewTime.Month), _
                    False)
            End If

            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteDay)
            If objChannel IsNot Nothing Then
                mMain.WriteToChannel(String.Format("Set device {0} day", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    CStr(dtmNewTime.Day), _
                    False)
            End If

            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteHour)
            If objChannel IsNot Nothing Then
                mMain.WriteToChannel(String.Format("Set device {0} hour", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    CStr(dtmNewTime.Hour), _
                    False)
            End If

            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteMinute)
            If objChannel IsNot Nothing Then
                mMain.WriteToChannel(String.Format("Set device {0} minute", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    CStr(dtmNewTime.Minute), _
                    False)
            End If

            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteSecond)
            If objChannel IsNot Nothing Then
                mMain.WriteToChannel(String.Format("Set device {0} second", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    CStr(dtmNewTime.Second), _
                    False)
            End If

            ' Value 1 is requested after every part channel has been written.
            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteSetClock)
            If objChannel IsNot Nothing Then
                mMain.WriteToChannel(String.Format("Set device {0} clock set indicator", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    CStr(1), _
                    False)       'Low priority, please
            End If

            objChannel = mClockChannels(Me.ClockChannelArrayIndex.WriteESCClock)
            If objChannel IsNot Nothing Then
                ' The yyMMddHHmmss format yields twelve digits, two each for year, month, day,
                ' hour, minute and second.
                WriteESCClock(String.Format("Set device {0} ESC clock", Me.mDevice.DeviceID), _
                    objChannel.ChannelID, _
                    String.Format("{0:yyMMddHHmmss}", dtmNewTime), _
                    True)       'High priority since we set full clock
            End If

            ' Raised once the writes have been requested. An exception from any write skips this
            ' event and is logged instead.
            mDevice.RaiseDeviceClockChanged(New IOSDeviceCore.DeviceClockChangedEventArgs(strMsgMain, "C6IOSCORE-0244"))
        Catch ex As Exception
            Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                SeverityLevel.ERR, "C6IOSCORE-0245", _
                "Cannot set device clock.", _
                ex, _
                "DeviceID=" & CStr(Me.DeviceID))
        End Try

    End Sub


    Private Sub WriteESCClock(ByVal strRequestor As String, ByVal lngChannelID As Integer, ByVal varValue As Object, ByVal blnHighPriority As Boolean)
        'This is a dummy method at this point - ESC not implemented.
    End Sub

    ''' <summary>
    ''' Seconds in the current duel window; it grows only while mSetPlcClockCounter is above zero.
    ''' </summary>
    Private mSetAppAndPlcClockTimeSeconds As Integer
    ''' <summary>
    ''' Interval seconds since the last automatic device set, compared with clngCheckAfterSetDelay.
    ''' </summary>
    Private mDelayAutoSetAppAndPlcClockCounter As Integer
    ''' <summary>
    ''' Number of automatic device sets counted in the current duel window.
    ''' </summary>
    Private mSetPlcClockCounter As Integer
    ''' <summary>
    ''' Interval seconds since the last DAS clock set, compared with clngCheckAfterSetDelayDAS.
    ''' </summary>
    Private mSetDASClockCounter As Integer
    ''' <summary>
    ''' True from a DAS clock set until the post-set delay has elapsed.
    ''' </summary>
    Private mDASClockRecentlySet As Boolean

    ''' <summary>
    ''' Limits the minute-10 offset message to once per hour.
    ''' </summary>
    Private mMinuteAlreadyDisplayed As Boolean
    ''' <summary>
    ''' DAS-setting path, reached only after 25 complete ticks and while the device clock is
    ''' changing. After a set it waits clngCheckAfterSetDelayDAS seconds of ticks, compares only in
    ''' minutes 3 through 57, and sets the DAS clock to the estimate when the offset exceeds the
    ''' drift limit. No duel detection applies here.
    ''' </summary>
    Private Sub CompareAndSetDASClock()
        Dim blnShouldSetDASClock As Boolean
        Dim dtmDAS As Date
        Dim dblSecondsOffset As Double

        'If we have just set the DAS clock, give up, we synched with the PLC recently
        If mDASClockRecentlySet = True Then
            ' With a 30 second interval, the wait ends on the sixth tick after a set, since 6 x 30
            ' = 180.
            mSetDASClockCounter = mSetDASClockCounter + mCheckClockInterval.IntervalSeconds
            If mSetDASClockCounter < clngCheckAfterSetDelayDAS Then Exit Sub
            mDASClockRecentlySet = False
        End If

        'Set the DAS clock if needed
        dtmDAS = Now
        ' Skipped during minutes 58 through 02 of every hour.
        If (Minute(dtmDAS) < 3) Or (Minute(dtmDAS) >= 58) Then Exit Sub

        ' Positive when the device is ahead: an estimate of 10:20:50 against a DAS time of
        ' 10:20:00 gives +50, which exceeds a 45 second limit.
        dblSecondsOffset = EstimatedClock.Subtract(dtmDAS).TotalSeconds
        blnShouldSetDASClock = (Math.Abs(dblSecondsOffset) > mlngMaxClockDrift)

        'Explain once when DAS and device clock offset is greater than acceptable
        If Minute(dtmDAS) = 10 Then
            ' Logs the offset once during minute 10 of each hour, whether or not a set follows.
            If Me.mMinuteAlreadyDisplayed = False Then
                Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                        SeverityLevel.INFO, "C6IOSCORE-0246", _
                        String.Format("DAS clock ({0}) is approx {1} seconds different from device '{2}' clock ({3}).", CStr(dtmDAS), dblSecondsOffset, Me.DeviceID, Me.EstimatedClock) _
                      )
                mMinuteAlreadyDisplayed = True
            End If
        Else
            ' Leaving minute 10 re-arms the message for the next hour.
            mMinuteAlreadyDisplayed = False
        End If

        'Set the DAS Clock if it is different,
        If blnShouldSetDASClock = True Then

            Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                    SeverityLevel.INFO, "C6IOSCORE-0247", _
                    String.Format("DAS clock ({0}) is approx {1} seconds different from device '{2}' clock ({3}).  Will set DAS clock.", CStr(dtmDAS), dblSecondsOffset, Me.DeviceID, Me.EstimatedClock) _
                  )

            'we read the time from the PLC, set the DAS clock to the time of the PLC clock.
            Me.mDASClockRecentlySet = True
            ' Restarting the counter begins the post-set wait before the next comparison.
            Me.mSetDASClockCounter = 0

            ' EstimatedClock is evaluated again here, so the time applied is the estimate at this
            ' moment rather than the one used for the comparison.
            Call SetDASClock(Me.EstimatedClock)
        End If

    End Sub

    ''' <summary>
    ''' Sets the local system date and time to the given value through the Visual Basic TimeOfDay
    ''' and Today properties, then logs and raises DeviceClockChanged. The process needs permission
    ''' to change the system clock, and a failure is logged rather than thrown.
    ''' </summary>
    Private Sub SetDASClock(ByVal dtmNewTime As Date)
        Dim strMsgKey As String
        Dim dtmDAS As Date

        Try

            Debug.Assert(Me.mCanSetDasClock = True)

            ' The time before the change is captured first so the messages can report both the old
            ' and the new value.
            dtmDAS = Date.Now
            Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                SeverityLevel.INFO, "C6IOSCORE-0248", _
                String.Format("Attempting to sync DAS clock to device '{0}' (current time={1}; new time={2})", Me.DeviceID, dtmDAS.ToString(), CStr(dtmNewTime)))
            ' Only the time of day is taken from dtmNewTime here, and only the date on the next
            ' line, so both assignments are needed for a full change.
            TimeOfDay = dtmNewTime 'To change the time - use TimeOfDay
            Today = dtmNewTime 'To change the date - use Today

            Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                SeverityLevel.INFO, "C6IOSCORE-0249", _
                String.Format("Changed DAS clock from {0} to {1}", dtmDAS.ToString(), CStr(dtmNewTime)))

            strMsgKey = ZZInternationalization.StripStringKey("{{Msg_DASClockChanged2}}Changed DAS clock from '$oldtime$' to '$newtime$'")
            strMsgKey = strMsgKey.Replace("$oldtime$", dtmDAS.ToString())
            strMsgKey = strMsgKey.Replace("$newtime$", dtmNewTime.ToString())
            ' Raised only after both assignments succeeded; a failure in either jumps to the catch
            ' and skips this event.
            mDevice.RaiseDeviceClockChanged(New IOSDeviceCore.DeviceClockChangedEventArgs(strMsgKey, "C6IOSCORE-0250"))

        Catch ex As Exception
            Lantarel.C6.Messages.MessageRaising.RaiseMessage( _
                SeverityLevel.ERR, "C6IOSCORE-0251", _
                "Cannot set DAS clock. (Note: Network Service account does not have permission to change DAS clock. Local Service account does.)", _
                ex, _
                "DeviceID=" & CStr(Me.DeviceID))
        End Try

    End Sub
End Class
