' Groups one device's channels so that a single shared request reads them all together.
' CreateRequest builds that request from the channels that read from the device and, when the
' refresh rate is positive, adds a repeating clock interval. That interval and the optional 500 ms
' fast-read interval both call Read, which resets the request and queues it on the parent's queue
' manager. When the request finishes, its timestamp and success flag are passed on through
' ReadComplete. The HDR flag given to the request comes from DetermineVMCAndHDRUsageForGroup, so
' that method must run before CreateRequest.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports System.Diagnostics.Debug
Imports Lantarel.C6.Clock
Imports Lantarel.C6.IOS.DataObjects
Imports Lantarel.C6.Messages


''' <summary>Encapsulates a collection of channels that return values together in response to a single read request.</summary>
Public Class IOSChannelGroup

#Region " Private Instance Fields "

    Private mMain As IOSMainCore
    Private mGroupID As String
    Private mDeviceID As Integer
    Private mRefreshRate As Integer
    Private mIsForRealtimeVMC As Boolean
    Private mHDRUsage As ChannelHDRUsageType
    Private mChannels As IOSChannelDictionary

    ''' <summary>
    ''' These are declared WithEvents, so assigning a new request or interval moves the Complete and
    ''' IntervalExpired handlers below to the new object.
    ''' </summary>
    Private WithEvents mReadRequest As IRequest
    Private WithEvents mReadInterval As ClockInterval
    Private WithEvents mFastReadInterval As ClockInterval

#End Region

#Region " Public Constructors "

    Friend Sub New(ByVal groupID As String, ByVal parent As IOSMainCore, ByVal deviceID As Integer, ByVal refreshRate As Integer)
        MyBase.new()
        Me.mGroupID = groupID
        Me.mMain = parent
        Me.mDeviceID = deviceID
        Me.mRefreshRate = refreshRate
        Me.mChannels = New IOSChannelDictionary("Group " & groupID)
    End Sub

#End Region

#Region " Friend Methods "

#Region " CreateRequest "

    Friend Sub CreateRequest()

        Dim lGroupName As String = "Group " & mGroupID

        ' Find channels that get read on a read request
        Assert(mChannels.Count <> 0, _
          "[C6IOSCORE-0097] Trying to create read request for group '{0}', but the group has no channels")
        ' A channel is kept only if hardware reads are allowed and its update type is a
        ' single-value or multiple-value device read; every other update type is left out of the
        ' request.
        Dim readReqChannels As New List(Of IRequestItem)
        For Each lCurrChannel As IOSChannelCore In mChannels.Values
            If lCurrChannel.HWReadAllowed AndAlso _
                (lCurrChannel.UpdateType = IOSChannelCore.ChannelUpdateType.ReadSingleValueFromDevice OrElse _
                    lCurrChannel.UpdateType = IOSChannelCore.ChannelUpdateType.ReadMultipleValuesFromDevice) Then
                readReqChannels.Add(lCurrChannel)
            End If
        Next

        ' Don't create a read request if there are no channels.
        If readReqChannels.Count = 0 Then
            ' With no readable channels, no request and no interval are created, so neither timer
            ' nor Read will ever queue anything for this group.
            MessageRaising.RaiseMessage(SeverityLevel.errorMsgToUserAndLog, "C6IOSCORE-0098", String.Format( _
                "Cannot create read request for group '{0}'; group has no readable channels", GroupID))
            Exit Sub
        End If

        mReadRequest = mMain.CreateReadRequest(lGroupName, Me.IsForHDR, mDeviceID, readReqChannels)
        ' A Nothing request is only reported. The interval is still created, and Read then skips
        ' queueing because it checks for Nothing.
        If mReadRequest Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.errorMsg, "C6IOSCORE-0099", _
                String.Format("Read request is Nothing. '{0}'", GroupID))
        End If

        If mRefreshRate > 0 Then
            ' The refresh rate is integer-divided by 1000 before it is passed on, so 5000 becomes
            ' 5 and any remainder is dropped.
            mReadInterval = mMain.Intervals.AddRepeatingInterval(mRefreshRate \ 1000, 0, 1000, _
                WhenToFireEnum.on_the_second, 0, lGroupName, Nothing, EnabledEnum.Enabled)
        End If
    End Sub

#End Region

#End Region

#Region " Public Properties "

#Region " GroupID "

    Public ReadOnly Property Parent() As IOSMainCore
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mMain
        End Get
    End Property

    Public ReadOnly Property GroupID() As String
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mGroupID
        End Get
    End Property

#End Region

#Region " RefreshRate "

    Public ReadOnly Property RefreshRate() As Integer
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mRefreshRate
        End Get
    End Property

#End Region

#Region " Channels "

    ''' <summary>Gets a collection of channels in the group</summary>
    Public ReadOnly Property Channels() As IOSChannelDictionary
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mChannels
        End Get
    End Property

#End Region

#Region " FastRead "

    ''' <summary>Gets whether the group has fast read enabled</summary>
    Public ReadOnly Property IsFastReadEnabled() As Boolean
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            ' Fast read counts as enabled only once EnableFastRead has created the interval and it
            ' has not been disabled since.
            Return mFastReadInterval IsNot Nothing AndAlso mFastReadInterval.Enabled
        End Get
    End Property

    ''' <summary>Disable fast read mode if not already done</summary>
    ''' <remarks>Fast read mode is disabled by default</remarks>
    Public Sub DisableFastRead()
        If Not IsFastReadEnabled Then Return
        mFastReadInterval.Enabled = False
    End Sub

    ''' <summary>Enable fast read mode, if it has not been enabled yet</summary>
    Public Sub EnableFastRead()

        ' Do we need to do anything?
        If IsFastReadEnabled Then Return

        ' If this is the first time fast read is being enabled, create the interval
        ' The fast read interval will always be enabled.
        If mFastReadInterval Is Nothing Then
            Dim lGroupName As String = String.Format("Group {0} - fast read", mGroupID)
            ' The interval is created only on the first enable and then reused, so later calls
            ' just set Enabled again and never add a second interval.
            mFastReadInterval = mMain.Intervals.AddFastRepeatingInterval(500, lGroupName, Me)
        End If

        mFastReadInterval.Enabled = True
    End Sub

#End Region

#Region " IsForRealtimeVMC and IsForHDR "

    Public ReadOnly Property IsForRealtimeVMC() As Boolean
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mIsForRealtimeVMC
        End Get
    End Property

    Public ReadOnly Property IsForHDR() As Boolean
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            ' Any usage other than None counts as HDR, CalHDR included.
            Return mHDRUsage <> ChannelHDRUsageType.None
        End Get
    End Property

    Public ReadOnly Property HDRUsage() As ChannelHDRUsageType
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mHDRUsage
        End Get
    End Property

#End Region

#Region " DetermineVMCAndHDRUsageForGroup "

    ''' <summary>Sets whether the group is used in determining HDR usage and whether the group is used for VMC data.
    ''' </summary>
    Friend Sub DetermineVMCAndHDRUsageForGroup()
        ' Both flags are reset first so that running the method again after channels change does
        ' not keep stale results.
        Me.mIsForRealtimeVMC = False
        Me.mHDRUsage = ChannelHDRUsageType.None
        ' Do any of the channels request real time data?
        For Each lCurrChannel As IOSChannelCore In Me.mChannels.Values
            Me.mIsForRealtimeVMC = Me.mIsForRealtimeVMC OrElse lCurrChannel.HasVMCAttribute
            ' The usages are combined with a bitwise Or, so the group's usage is the union of its
            ' channels' flags rather than a single channel's value.
            Me.mHDRUsage = Me.mHDRUsage Or lCurrChannel.HDRUsage
        Next
    End Sub

#End Region

#End Region

#Region " Private Methods "

#Region " ReadIntervalExpired "

    ''' <summary>
    ''' The normal and fast intervals share this handler, so either one expiring triggers the same
    ''' Read.
    ''' </summary>
    Private Sub ReadIntervalExpired(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mReadInterval.IntervalExpired, mFastReadInterval.IntervalExpired
        Read()
    End Sub

#End Region

#End Region

#Region " Public Methods "

    Public Sub Read()

        ' Only a usage exactly equal to CalHDR is excluded from logging. A combined value that
        ' includes CalHDR and another flag still logs.
        If mHDRUsage <> ChannelHDRUsageType.None AndAlso mHDRUsage <> ChannelHDRUsageType.CalHDR Then
            MessageRaising.RaiseMessage(SeverityLevel.SystemMessage, "C6IOSCORE-0252", String.Format( _
                "Will read HDR group '{0}'", GroupID))
        End If
        ' A request that is still in progress is not queued again, so overlapping timer ticks are
        ' skipped. Otherwise it is reset before being requeued, so it can be reused for each read.
        If mReadRequest IsNot Nothing AndAlso Not mReadRequest.IsInProgress Then
            mReadRequest.Reset()
            mMain.QueuesManager.AddRequest(mReadRequest)
        End If
    End Sub

#End Region

#Region " ChannelGroupRequestCompleteEventArgs class "

    Public Class ChannelGroupRequestCompleteEventArgs

        Private mTStamp As DateTime
        Private mSucceeded As Boolean

        Friend Sub New(ByVal tstamp As DateTime, ByVal succeeded As Boolean)
            mTStamp = tstamp
            mSucceeded = succeeded
        End Sub

        Public ReadOnly Property TStamp() As DateTime
            Get
                Return mTStamp
            End Get
        End Property

        Public ReadOnly Property Succeeded() As Boolean
            Get
                Return mSucceeded
            End Get
        End Property
    End Class

#End Region

#Region " mReadRequest_Complete "

    Private Sub mReadRequest_Complete(ByVal sender As Object, ByVal e As RequestCompleteEventArgs) Handles mReadRequest.Complete

        If mHDRUsage <> ChannelHDRUsageType.None AndAlso mHDRUsage <> ChannelHDRUsageType.CalHDR Then
            MessageRaising.RaiseMessage(SeverityLevel.SystemMessage, "C6IOSCORE-0253", String.Format( _
                "Finished reading HDR group '{0}'", GroupID))
        End If

        ' The request's timestamp and success flag are copied into group-level arguments, so
        ' listeners see this group as the sender rather than the request.
        Dim args As New ChannelGroupRequestCompleteEventArgs( _
            e.TStamp, e.Succeeded)
        RaiseEvent ReadComplete(Me, args)
    End Sub

#End Region

#Region " Public Events "

    Public Event ReadComplete(ByVal sender As Object, ByVal e As ChannelGroupRequestCompleteEventArgs)

#End Region

#Region " mReadRequest.InProgress "

    Public ReadOnly Property IsReadInProgress() As Boolean
        Get
            Return mReadRequest.IsInProgress
        End Get
    End Property

#End Region

End Class
