#Region "Imports statements"

Imports Lantarel.C6.Clock
Imports Lantarel.C6.Messages

#End Region

''' <summary>
''' Handles a request to refresh all channels in a list of channels.
''' </summary>
''' <remarks>
''' This class handles a request to refresh all channels in a list of channels. Every IOS channel can 
''' belong to only one group. This class considers the groups to which channels in the list belong. 
''' It tracks them to make sure that all channels in each group with channels in the list are 
''' refreshed at the same time. This prevents changes in DAS-IOS device data from polluting results.
''' 
''' Note that this class is necessary because the expected source for instances is C6DAS, and C6DAS 
''' always sends groups of channels. This class allows groups to read in parallel if desired.
'''
''' These are the processes followed:
''' 
''' 1. Upon instantiation, it starts a ONE_SECOND interval. While the refresh has not yet started,
'''    that timer checks whether the number of seconds on the DAS-IOS clock is between 2 and 35.
'''    If it is, it starts refresh attempt 1.
''' 2. If attempt 1 succeeds and the DAS-IOS clock did not cross the top of a minute, it is done
'''    and no more processing is done.
''' 3. Otherwise, the ONE_SECOND timer waits until the number of seconds on the DAS-IOS clock is
'''    between 2 and 10, then starts refresh attempt 2.
''' 4. If all reads of attempt 2 succeed, it is done, even if the DAS-IOS clock crossed the top of
'''    a minute (a warning is raised). If a read of attempt 2 fails, the failure state is assigned.
''' 
''' 5. If the ONE_SECOND timer sees that a refresh attempt is still in progress and the elapsed
'''    time from refresh 1 beginning is more than 180 seconds, the failure state is assigned.
''' 
''' </remarks>
Public Class ChannelListRefreshRequestCore
    Implements IDisposable

#Region "Constants"

    ''' <summary>
    ''' Limit in seconds on the DAHS clock, measured from the start of refresh attempt 1, so one
    ''' limit covers both attempts together. For example, if attempt 1 starts at 10:00:05, the
    ''' request fails at the first tick after 10:03:05 while a read is still outstanding.
    ''' </summary>
    Private Const cMaxWaitTimeout As Integer = 180

    ''' <summary>
    ''' The minimum number of seconds the DAS-IOS device clock must reach before any work will be done to 
    ''' check it. This allows the DAS-IOS device clock to become stable after power up.
    ''' </summary>
    Private Const cDeviceSecondsWindowMin As Int16 = 2

    ''' <summary>
    ''' The maximum number of seconds the DAS-IOS clock can attain and still permit the start
    ''' of attempt 1.
    ''' </summary>
    Private Const cDeviceSecondsWindowMax_Attempt1 As Int16 = 35

    ''' <summary>
    ''' The maximum number of seconds the DAS-IOS clock can attain and still permit the start
    ''' of attempt 2.
    ''' </summary>
    Private Const cDeviceSecondsWindowMax_Attempt2 As Int16 = 10

#End Region

#Region "Types, variables and properties"

    ''' <summary>
    ''' Every channel named in the request, keyed by channel ID. It is filled once during setup
    ''' and not changed afterwards.
    ''' </summary>
    Private mChannelsAffected As Dictionary(Of Integer, IOSChannelCore)
    ''' <summary>
    ''' Channels of the current attempt still waiting for a completion. It is refilled from
    ''' mChannelsAffected at the start of each attempt and shrinks as completions arrive.
    ''' </summary>
    Private mChannelsRemaining As Dictionary(Of Integer, IOSChannelCore)

#End Region

    Private mClientRequestID As String

#Region "Public methods to change state"

    ''' <summary>
    ''' On an invalid list the state becomes DoneSetupFault and no interval is created, so Done
    ''' is never raised for that request; its outcome is visible only through State.
    ''' </summary>
    Public Sub New(ByVal parent As IOSMainCore, ByVal channelList As String, ByVal clientRequestID As String)
        Try

            ' Must run first, because it creates the dictionaries that FindChannels fills.
            ResetVariables()

            mParent = parent
            mdtmDAHSClock_RequestReceived = ZZDateMethods.NowLocal
            mChannelList = channelList
            mClientRequestID = clientRequestID

            If Not FindChannels(mChannelList) Then
                mState = ChannelListRefreshRequestState.DoneSetupFault
                mParent = Nothing
                Exit Sub
            End If

            ' Sets mDevice, whose clock drives every timing decision. This has to happen
            ' before the first GetCurrentDeviceClock call below.
            CheckThatChannelsAllUseSameDevice()

            ' ----------------------------------------------------------------------------
            ' Create the 1 Second Interval 
            ' ----------------------------------------------------------------------------

            Me.mIntervalOneSecond = mParent.Intervals.AddFastRepeatingInterval(1000, String.Format("ChannelListRefreshRequest '{0}'", mChannelList), Nothing)

            ' The state is assigned only after the interval exists, so the first tick sees a
            ' fully prepared request.
            mState = ChannelListRefreshRequestState.Received

            ' ----------------------------------------------------------------------------
            ' Notify world of creation
            ' ----------------------------------------------------------------------------
            RaiseMessage(SeverityLevel.Information, "C6IOSCORE-0115", String.Format("Received channel list refresh request '{0}'", mChannelList), New String() {"DeviceClock=" & GetCurrentDeviceClock()})

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0116", String.Format("Channel list refresh request failed. List='{0}'", mChannelList), ex)
            mState = ChannelListRefreshRequestState.DoneFailure
        End Try
    End Sub

    ''' <summary>
    ''' Parses the comma-separated list into mChannelsAffected. Each entry may carry a leading
    ''' "C", e.g. "C12,13" gives channels 12 and 13. Returns False at the first entry that fails
    ''' to parse, is unknown or has no group; later entries are not examined.
    ''' </summary>
    Private Function FindChannels(ByVal channelList As String) As Boolean

        Dim OK As Boolean = True

        Try

            Dim lstChannelIDsToRefresh As String() = channelList.Split(","c)

            For Each channelListEntry As String In lstChannelIDsToRefresh

                Dim channelID As Integer = 0
                Dim objChannel As IOSChannelCore = Nothing

                ' Remove "C" from the channel ID listing, if it's present
                Dim channelIDText As String = channelListEntry

                ' Only an uppercase "C" is removed, and entries are not trimmed first, so "
                ' C12" or "c12" fails to parse. Integer.TryParse itself accepts surrounding
                ' spaces, so "12 " passes.
                If channelIDText.StartsWith("C") Then
                    channelIDText = channelIDText.Substring(1)
                End If

                If Not Integer.TryParse(channelIDText, channelID) Then
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0117", String.Format("'{0}' is not a valid channel ID. Could not initialize channel list refresh request '{1}'", channelIDText, mChannelList))
                    Return False
                End If

                ' ----------------------------
                ' Confirm that each channel EXIST in the channel dictionary
                ' ----------------------------
                If Not (mParent.ChannelsManager.Channels.TryGetValue(channelID, objChannel)) Then
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0118", String.Format("Could not find channel '{0}'. Could not initialize channel list refresh request '{1}'", channelID, mChannelList))
                    Return False
                End If


                If objChannel Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0119", String.Format("Could not find channel '{0}'. Could not initialize channel list refresh request '{1}'", channelID, mChannelList))
                    Return False
                End If

                ' ----------------------------
                ' Confirm that each channel belongs to a channel group
                ' ----------------------------
                Dim objGroup As IOSChannelGroup = Nothing

                ' Only the group's existence is checked here; the group reads are started
                ' later by StartChannelRefreshIfReady.
                If Not (mParent.ChannelsManager.Groups.TryGetValue(objChannel.ChannelGroupID, objGroup)) Then
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0120", String.Format("Channel '{0}' is not associated with a group. Could not initialize channel list refresh request '{1}'", channelID, mChannelList))
                    Return False
                End If

                mChannelsAffected.Add(channelID, objChannel)
            Next

            If mChannelsAffected.Count = 0 Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0121", String.Format("No channels are specified. Could not initialize channel list refresh request '{0}'", mChannelList))
                Return False
            End If

            ' -------------------------------------------------------------------------------
            ' Hook up events 
            ' -------------------------------------------------------------------------------
            For Each objChannel As IOSChannelCore In mChannelsAffected.Values
                ' Handlers are attached only after every entry validated, so a rejected list
                ' leaves no handlers on any channel. Dispose removes them.
                AddHandler objChannel.RequestComplete, AddressOf ChannelRequestCompleteHandler
            Next

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0122", String.Format("Channel list refresh request failed. List='{0}'", Me.mChannelList), ex)
            OK = False
        End Try

        Return OK

    End Function

    ''' <summary>
    ''' After the loop, mDevice holds the device of the last channel enumerated, and only that
    ''' device's clock is consulted. Each channel is compared only with the device of the
    ''' channel before it.
    ''' </summary>
    Private Sub CheckThatChannelsAllUseSameDevice()
        ' --------------------------------------------------------------------------------------
        ' Complain if channels use more than one device
        ' --------------------------------------------------------------------------------------
        mDevice = Nothing

        For Each aChannel As IOSChannelCore In mChannelsAffected.Values
            If Not (mDevice Is Nothing) Then
                If Not aChannel.DeviceID = mDevice.DeviceID Then
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0123", String.Format("Channel list refresh request '{0}' affects multiple devices. Only the clock for device {1} will be checked.", mChannelList, mDevice.DeviceID))
                End If
            End If
            mDevice = aChannel.Device
        Next

    End Sub

    ''' <summary>
    ''' Also called before setup, when mIntervalOneSecond is still Nothing, so the interval
    ''' branch is skipped on that first call.
    ''' </summary>
    Private Sub ResetVariables()
        '----------------------------------------------------
        ' Clear Member variables
        '----------------------------------------------------
        mChannelList = String.Empty
        mClientRequestID = String.Empty
        mChannelsAffected = New Dictionary(Of Integer, IOSChannelCore)

        mChannelsRemaining = New Dictionary(Of Integer, IOSChannelCore)

        mdtmDAHSClock_RequestReceived = DateTime.MinValue
        mdtmDAHSClock_Refresh1Start = DateTime.MinValue
        mdtmDAHSClock_RefreshStart = DateTime.MinValue
        mdtmDAHSClock_RefreshDone = DateTime.MinValue
        mDeviceClock_RefreshStart = DateTime.MinValue
        mDeviceClock_RefreshDone = DateTime.MinValue

        mState = ChannelListRefreshRequestState.None

        ' Mark interval as not needed
        If Not mIntervalOneSecond Is Nothing Then
            Me.mIntervalOneSecond.MarkAsNotNeeded()
            mIntervalOneSecond = Nothing
        End If
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property ClientRequestID As String
        Get
            Return mClientRequestID
        End Get
    End Property

    ''' <summary>
    ''' Enum defining the state the refresh request is in.
    ''' </summary>
    Public ReadOnly Property State As ChannelListRefreshRequestState
        Get
            Return mState
        End Get
    End Property


    ''' <summary>
    ''' Provides the (non-canonicalized) channel list which requires refreshing.
    ''' </summary>
    Public ReadOnly Property ChannelList As String
        Get
            Return mChannelList
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience method which generates and returns a list of ChannelID integers
    ''' </summary>
    Public Function ChannelsAffected() As IList(Of Integer)
        ' Returns a copy, so callers cannot alter the set of channels being tracked.
        Return New List(Of Integer)(mChannelsAffected.Keys)
    End Function


    ''' <summary>
    ''' Provides the time stamp which shows exactly when the DAHS received the request. 
    ''' This is obtained from the DAHS clock. If no request has been received this will 
    ''' return DateTime.MinValue
    ''' </summary>
    Public ReadOnly Property DAHSClock_RequestReceived As System.DateTime
        Get
            DAHSClock_RequestReceived = mdtmDAHSClock_RequestReceived
        End Get
    End Property


    ''' <summary>
    ''' Provides the time stamp DAHS started the channel refresh. This is obtained from
    ''' the DAHS clock. If no channel refresh has started, this will return DateTime.MinValue
    ''' </summary>
    Public ReadOnly Property DAHSClock_RefreshStarted As System.DateTime
        Get
            DAHSClock_RefreshStarted = mdtmDAHSClock_RefreshStart
        End Get
    End Property

    ''' <summary>
    ''' Provides the time stamp as of when DAHS completed the channel refresh. This is obtained from
    ''' the DAHS clock. If no channel refresh has ended, this will return DateTime.MinValue
    ''' </summary>
    Public ReadOnly Property DAHSClock_RefreshDone As System.DateTime
        Get
            DAHSClock_RefreshDone = mdtmDAHSClock_RefreshDone
        End Get
    End Property

    ''' <summary>
    ''' Provides the time stamp as of when DAS/IOS started the channel refresh. This is obtained from
    ''' the DAS/IOS clock. It represents the beginning of the age of the DAS/IOS data provided. 
    ''' If no channel refresh has started, this will be set to DateTime.MinValue.
    ''' </summary>
    Public ReadOnly Property DeviceClock_RefreshStarted As System.DateTime
        Get
            DeviceClock_RefreshStarted = mDeviceClock_RefreshStart
        End Get
    End Property


    ''' <summary>
    ''' Provides the time stamp as of when DAS/IOS completed the channel refresh. This is obtained from
    ''' the DAS/IOS clock. It represents the end of the age of the DAS/IOS data provided. 
    ''' If no channel refresh has ended, this will be set to DateTime.MinValue.
    ''' </summary>
    Public ReadOnly Property DeviceClock_RefreshDone As System.DateTime
        Get
            DeviceClock_RefreshDone = mDeviceClock_RefreshDone
        End Get
    End Property

    ''' <summary>
    ''' Raised when the refresh processing of all channels is completed.
    ''' </summary>
    Public Event Done(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "Public types and events"

    Public Enum ChannelListRefreshRequestState As Integer
        None

        ' -------------------------------------------------------
        ' These are errors which prevent the query from starting
        ' -------------------------------------------------------
        DoneSetupFault

        ' --------------------------------------------------------------------------------
        ' These represent stages of the refresh. The numbers at the end of the name 
        ' represent the sequence of refresh, counting up from 1.
        ' 
        ' The Failure states occur if the time elapsed from the start of refresh attempt
        ' 1 exceeds cMaxWaitTimeout seconds on the DAHS clock.
        ' 
        ' --------------------------------------------------------------------------------
        Received
        Refresh1InProgress
        ''' <summary>
        ''' A read in attempt 1 failed. The remaining completions are still collected before the
        ''' attempt ends.
        ''' </summary>
        Refresh1InProgressReadFailure
        ''' <summary>
        ''' Attempt 1 ended with a read failure or a minute crossing. The timer starts attempt 2
        ''' from this state.
        ''' </summary>
        Refresh1DoneFailure
        Refresh2InProgress
        Refresh2InProgressReadFailure

        ' -------------------------------------------------------
        ' These represent completion states
        ' -------------------------------------------------------
        DoneSuccess
        ''' <summary>
        ''' Also assigned on timeout, on an unknown state, or on an exception in the
        ''' constructor.
        ''' </summary>
        DoneFailure
        Done = DoneSuccess
        DoneAborted = DoneFailure
    End Enum

#End Region

#Region "Event handlers"

    Private WithEvents mIntervalOneSecond As ClockInterval

    Private mDevice As IOSDeviceCore
    Private mState As ChannelListRefreshRequestState
    Private mChannelList As String
    Private mParent As IOSMainCore

    ''' <summary>
    ''' This timestamp represents exactly when the DAHS received the request. 
    ''' It is obtained from the DAHS clock
    ''' </summary>
    ''' <remarks></remarks>
    Dim mdtmDAHSClock_RequestReceived As DateTime

    ''' <summary>
    ''' This timestamp represents exactly when Refresh 1 began. It is obtained
    ''' from the DAHS clock.
    ''' </summary>
    ''' <remarks></remarks>
    Dim mdtmDAHSClock_Refresh1Start As DateTime

    ''' <summary>
    ''' This timestamp represents exactly when the final refresh attempt began. It is obtained
    ''' from the DAHS clock.
    ''' </summary>
    ''' <remarks></remarks>
    Dim mdtmDAHSClock_RefreshStart As DateTime

    ''' <summary>
    ''' This timestamp represents exactly when the final refresh attempt ended. It is obtained
    ''' from the DAHS clock.
    ''' </summary>
    ''' <remarks></remarks>
    Dim mdtmDAHSClock_RefreshDone As DateTime


    ''' <summary>
    ''' This timestamp represents exactly when the final refresh attempt began. It is obtained
    ''' from the IOS Device.
    ''' </summary>
    ''' <remarks></remarks>
    Dim mDeviceClock_RefreshStart As DateTime

    ''' <summary>
    ''' This timestamp represents exactly when the final refresh attempt ended. It is obtained
    ''' from the IOS Device.
    ''' </summary>
    ''' <remarks></remarks>
    Dim mDeviceClock_RefreshDone As DateTime

    ''' <summary>
    ''' Runs once a second. This tick is the only place Done is raised, so completion is
    ''' signaled up to one interval after a final state is assigned.
    ''' </summary>
    Private Sub mIntervalOneSecond_IntervalExpired(ByVal sender As Object, ByVal e As System.EventArgs) Handles mIntervalOneSecond.IntervalExpired
        Try
            ' -------------------------------------------------
            ' Ignore this event if the interval object is no longer needed
            ' -------------------------------------------------
            If mIntervalOneSecond Is Nothing Then Exit Sub
            If mIntervalOneSecond.NotNeeded Then Exit Sub

            ' --------------------------------------------------------
            ' Based upon the current state, act
            ' --------------------------------------------------------
            Select Case mState
                Case ChannelListRefreshRequestState.DoneSuccess, ChannelListRefreshRequestState.DoneFailure

                    ' Nothing more to be done with this object.
                    mIntervalOneSecond.MarkAsNotNeeded()
                    ' Clearing this WithEvents field detaches the handler, so Done is raised
                    ' only once.
                    mIntervalOneSecond = Nothing
                    RaiseEvent Done(Me, EventArgs.Empty)

                ' These waiting states have no timeout check; the 180-second limit applies
                ' only while a refresh is in progress.
                Case ChannelListRefreshRequestState.Received, _
                     ChannelListRefreshRequestState.Refresh1DoneFailure

                    ' The request has been previously validated, and there are NO known errors.
                    ' Waiting for refresh to start.

                    StartChannelRefreshIfReady()

                Case ChannelListRefreshRequestState.Refresh1InProgress, _
                     ChannelListRefreshRequestState.Refresh1InProgressReadFailure, _
                     ChannelListRefreshRequestState.Refresh2InProgress, _
                     ChannelListRefreshRequestState.Refresh2InProgressReadFailure

                    ' A request has been sent, and NO completion answer has been received. 
                    ' If not enough time has elapsed, do nothing
                    ' If enough time has elapsed and we have timed out, mark that we are done.

                    Dim dtmNow As DateTime = ZZDateMethods.NowLocal
                    ' If the DAHS clock moved backwards, the start is pulled forward to now,
                    ' so elapsed time never goes negative and the timeout restarts from that
                    ' point.
                    If Me.mdtmDAHSClock_Refresh1Start > dtmNow Then

                        ' The clock must have been reset to an earlier time.
                        ' Change the start time to match the now time.
                        mdtmDAHSClock_Refresh1Start = dtmNow

                    ElseIf dtmNow.Subtract(mdtmDAHSClock_Refresh1Start).TotalSeconds > cMaxWaitTimeout Then
                        RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0124", "Channel list refresh request timed out.", New String() {"ChannelList=" & Me.mChannelList, "Start=" & Me.mdtmDAHSClock_Refresh1Start})
                        ' Done is raised on the next tick, not here.
                        mState = ChannelListRefreshRequestState.DoneFailure
                    End If

                Case Else
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0125", String.Format("Unknown state '{0}'", mState), New String() {"ChannelList=" & Me.mChannelList})
                    mState = ChannelListRefreshRequestState.DoneFailure
            End Select

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0126", String.Format("Channel list refresh request failed. List='{0}'", Me.mChannelList), ex)
        End Try
    End Sub

    ''' <summary>
    ''' First, this routine checks to make sure the clock value is in the appropriate
    ''' range for reads to be sent. If all conditions are met, channel refreshes begin.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartChannelRefreshIfReady()
        ' Defaults to False, so any state other than the two listed leaves the refresh
        ' unstarted.
        Dim StartConditionsPass As Boolean

        Dim dtmDeviceClock As DateTime = GetCurrentDeviceClock()
        ' With no device the clock is DateTime.MinValue, whose seconds value is 0. That is
        ' below the window minimum, so no attempt starts.
        Dim intDeviceSeconds As Integer = Second(dtmDeviceClock)

        ' -------------------------------------------------
        ' This is the master flow switch. Allowed states are these:
        '
        ' Received
        ' Refresh1DoneFailure
        '
        ' -------------------------------------------------
        Select Case mState
            Case ChannelListRefreshRequestState.Received
                ' The attempt 1 window is device seconds 2 to 35 inclusive. For example, a
                ' request received at device time 10:00:40 waits until 10:01:02.
                StartConditionsPass = intDeviceSeconds >= cDeviceSecondsWindowMin AndAlso intDeviceSeconds <= cDeviceSecondsWindowMax_Attempt1

            Case ChannelListRefreshRequestState.Refresh1DoneFailure
                ' Attempt 2 uses a narrower window of 2 to 10 seconds, leaving more of the
                ' minute for the reads before its top.
                StartConditionsPass = intDeviceSeconds >= cDeviceSecondsWindowMin AndAlso intDeviceSeconds <= cDeviceSecondsWindowMax_Attempt2
        End Select

        ' -------------------------------------------------
        ' Precondition checking all complete - go on if we're still OK
        ' -------------------------------------------------
        If Not StartConditionsPass Then Exit Sub

        ' Both clocks are captured before any read is issued, so the recorded start precedes
        ' every read of this attempt.
        Dim DAHSClockRefreshStarting As DateTime = ZZDateMethods.NowLocal
        Dim DeviceClockRefreshStarting As DateTime = dtmDeviceClock


        ' ------------------------------------------------------------------------------------
        ' Prepare to start the refresh. Fill "to go" dictionary.
        ' ------------------------------------------------------------------------------------
        mChannelsRemaining.Clear()

        ' The pending set and the new state are established before any group read is issued,
        ' so every completion these reads produce finds its channel pending and an in-progress
        ' state.
        For Each objChannel As IOSChannelCore In mChannelsAffected.Values
            mChannelsRemaining.Add(objChannel.ChannelID, objChannel)
        Next


        mdtmDAHSClock_RefreshStart = DAHSClockRefreshStarting
        mdtmDAHSClock_RefreshDone = DateTime.MinValue

        mDeviceClock_RefreshStart = DeviceClockRefreshStarting
        mDeviceClock_RefreshDone = DateTime.MinValue

        Select Case mState
            Case ChannelListRefreshRequestState.Received
                mState = ChannelListRefreshRequestState.Refresh1InProgress
                ' Only attempt 1 sets this, so the timeout keeps measuring from attempt 1
                ' during attempt 2.
                mdtmDAHSClock_Refresh1Start = DAHSClockRefreshStarting

            Case ChannelListRefreshRequestState.Refresh1DoneFailure
                mState = ChannelListRefreshRequestState.Refresh2InProgress
        End Select


        ' ----------------------------------------------------
        ' Get a list of affected groups
        ' ----------------------------------------------------
        Dim colGroupsOfChannels As New List(Of String)

        For Each objChannel As IOSChannelCore In mChannelsAffected.Values
            ' Each group is read once even when several listed channels share it. The read
            ' covers all channels of the group, whether listed or not.
            If Not colGroupsOfChannels.Contains(objChannel.ChannelGroupID) Then colGroupsOfChannels.Add(objChannel.ChannelGroupID)
        Next

        For Each GroupID As String In colGroupsOfChannels
            Dim objGroup As IOSChannelGroup = Nothing
            ' A group not found here is skipped silently, and its listed channels then stay
            ' pending until the timeout.
            If (mParent.ChannelsManager.Groups.TryGetValue(GroupID, objGroup)) Then
                objGroup.Read()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles completion of one channel read. Completions arriving outside an in-progress
    ''' state are ignored, as are channels not in the list.
    ''' </summary>
    Private Sub ChannelRequestCompleteHandler(ByVal sender As Object, ByVal e As IOSChannelCore.ChannelRequestCompleteEventArgs)
        Try
            Dim objSender As IOSChannelCore = DirectCast(sender, IOSChannelCore)

            If Not (mChannelsAffected.ContainsKey(objSender.ChannelID)) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0127", String.Format("ChannelRequestCompleteHandler failed. Channel '{0}' is not recognized as necessary for list '{1}'.", objSender.ChannelID, mChannelList))
                Exit Sub
            End If

            Select Case mState
                Case ChannelListRefreshRequestState.Refresh1InProgress, ChannelListRefreshRequestState.Refresh1InProgressReadFailure
                    ' A failure does not end the attempt early; the state only records it
                    ' until every pending channel has reported.
                    If Not e.Succeeded Then
                        mState = ChannelListRefreshRequestState.Refresh1InProgressReadFailure
                    End If

                Case ChannelListRefreshRequestState.Refresh2InProgress, ChannelListRefreshRequestState.Refresh2InProgressReadFailure
                    If Not e.Succeeded Then
                        mState = ChannelListRefreshRequestState.Refresh2InProgressReadFailure
                    End If

                Case ChannelListRefreshRequestState.None, _
                     ChannelListRefreshRequestState.Received, _
                     ChannelListRefreshRequestState.Refresh1DoneFailure, _
                     ChannelListRefreshRequestState.DoneSuccess, _
                     ChannelListRefreshRequestState.DoneFailure

                    ' This indicates an incorrect start-state transition
                    Exit Sub

                Case Else
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0128", String.Format("Unknown state '{0}'.", mState), New String() {mChannelList})
                    Exit Sub
            End Select


            ' -------------------------------------------------------------
            ' If we got this far, store the status and see if we are done.
            ' -------------------------------------------------------------

            mChannelsRemaining.Remove(objSender.ChannelID)

            ' Removing a channel that already reported has no effect, so a repeated completion
            ' does not shorten the count.
            If mChannelsRemaining.Count = 0 Then

                ' -------------------------------------------------------------
                ' Success or failure - we are now done. 
                '
                ' Use state to indicate success or failure. Both Ref 1 and Ref 2 failures have to 
                ' cause a failed state to be assigned. During Ref 2 there is only one chance 
                ' at success.
                ' 
                ' -------------------------------------------------------------
                mDeviceClock_RefreshDone = GetCurrentDeviceClock()
                mdtmDAHSClock_RefreshDone = ZZDateMethods.NowLocal

                Select Case mState
                    Case ChannelListRefreshRequestState.Refresh1InProgress
                        ' The device end clock is read only after the last completion, so the
                        ' whole attempt falls between start and end.
                        If HasDeviceCrossedTopOfMinuteDuringRefreshAttempt() Then
                            ' A clean attempt 1 that crossed a minute still counts as a
                            ' failure and is retried in the attempt 2 window.
                            mState = ChannelListRefreshRequestState.Refresh1DoneFailure
                        Else
                            mState = ChannelListRefreshRequestState.DoneSuccess
                        End If

                    Case ChannelListRefreshRequestState.Refresh2InProgress
                        If HasDeviceCrossedTopOfMinuteDuringRefreshAttempt() Then
                            RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0129", String.Format("Device clock crossed minute during second refresh attempt; attempt was otherwise successful and the data will be used anyway (ChannelList='{0}')", mChannelList))
                        End If
                        ' Attempt 2 is accepted even across a minute boundary; only a read
                        ' failure makes it fail.
                        mState = ChannelListRefreshRequestState.DoneSuccess

                    Case ChannelListRefreshRequestState.Refresh1InProgressReadFailure
                        mState = ChannelListRefreshRequestState.Refresh1DoneFailure

                    Case ChannelListRefreshRequestState.Refresh2InProgressReadFailure
                        mState = ChannelListRefreshRequestState.DoneFailure
                End Select
            End If


        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0130", String.Format("ChannelRequestCompleteHandler failed. List='{0}'", mChannelList), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns DateTime.MinValue when no device is set, which callers treat as an unknown time.
    ''' </summary>
    Private Function GetCurrentDeviceClock() As DateTime
        If mDevice IsNot Nothing Then
            GetCurrentDeviceClock = mDevice.EstimatedClock
        Else
            GetCurrentDeviceClock = DateTime.MinValue
        End If
    End Function

    ''' <summary>
    ''' An unknown start or end device time (MinValue) returns False, so the attempt is
    ''' accepted.
    ''' </summary>
    Private Function HasDeviceCrossedTopOfMinuteDuringRefreshAttempt() As Boolean

        ' -----------------------------------------------------
        ' Determine whether the DAS/IOS clock crossed over the top of a minute during
        ' the refresh attempt. 
        '
        ' This is determined by seeing if the "minutes" component of the DAS/IOS clock's time 
        ' changed between the beginning and end of the refresh attempt.
        ' -----------------------------------------------------


        If mDeviceClock_RefreshStart = DateTime.MinValue OrElse mDeviceClock_RefreshDone = DateTime.MinValue Then
            ' If either of these time variables has an unknown value, then we don't know
            ' whether the boundary was crossed. We assume it was not.
            Return False
        End If

        ' A device clock that ran backwards is treated as a crossing, so attempt 1 is retried.
        If mDeviceClock_RefreshDone < mDeviceClock_RefreshStart Then
            ' This should never happen - if it does, the DAS/IOS clock must have been
            ' reset to an earlier time.
            Return True
        End If

        ' Compare the start and end times of the refresh attempt on the DAS/IOS clock.
        ' If there is any change in minutes, then a minute boundary has been crossed.
        ' Without an ability to do finer detail, this is all we can do.

        Dim dtsDAHSClockElapsed As TimeSpan = mdtmDAHSClock_RefreshDone.Subtract(mdtmDAHSClock_RefreshStart)

        ' For example, a device start of 10:15:58 and an end of 10:16:03 differ in minute and
        ' return True. The DAHS elapsed check catches spans of a minute or more whose end
        ' lands on the same minute number, such as 10:15:30 to 11:15:40.
        If mDeviceClock_RefreshStart.Minute <> mDeviceClock_RefreshDone.Minute OrElse dtsDAHSClockElapsed.TotalSeconds >= 60 Then
            Return True
        End If

        Return False

    End Function

#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' ---------------------------------------------------------
                ' Release all event handlers on channels as a precaution.
                ' ---------------------------------------------------------
                If mChannelsAffected IsNot Nothing Then
                    For Each objChannel As IOSChannelCore In Me.mChannelsAffected.Values
                        RemoveHandler objChannel.RequestComplete, AddressOf ChannelRequestCompleteHandler
                    Next
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
