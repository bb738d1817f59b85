Option Explicit On
Option Strict On

Imports System.Threading
Imports Lantarel.C6.Messages

''' <summary>
''' One timed job of a ClockIntervals: raises IntervalExpired, on a pool thread, each time it comes
''' due while it is enabled. A repeating or run-once interval is checked on the whole seconds of the
''' clock; a fast interval runs on its own timer, in milliseconds, from the moment it was added.
''' </summary>
Public Class ClockInterval

    Public Event IntervalExpired(ByVal sender As Object, ByVal e As EventArgs)

    Private ReadOnly mOwner As ClockIntervals
    Private ReadOnly mParent As Object
    Private ReadOnly mEnabledMode As EnabledEnum
    Private mEnabled As Boolean = True
    Private mFastTimer As Timer

    Friend ReadOnly Name As String
    Friend ReadOnly GlobalSequenceNumber As Integer
    Friend ReadOnly LocalSequenceNumber As Integer
    Friend ReadOnly WhenToFire As WhenToFireEnum
    Friend ReadOnly OffsetSeconds As Integer
    Friend ReadOnly IsRunOnce As Boolean
    Friend ReadOnly IntervalMilliseconds As Integer
    ''' <summary>When a repeating or run-once interval next comes due, on the owner's clock.</summary>
    Friend NextFireTime As Date
    Private mNotNeeded As Boolean

    Friend Sub New(owner As ClockIntervals, name As String, parent As Object, enabledMode As EnabledEnum,
                   intervalMilliseconds As Integer, globalSequenceNumber As Integer, localSequenceNumber As Integer,
                   whenToFire As WhenToFireEnum, offsetSeconds As Integer, isRunOnce As Boolean)
        mOwner = owner
        Me.Name = name
        mParent = parent
        mEnabledMode = enabledMode
        Me.IntervalMilliseconds = intervalMilliseconds
        Me.GlobalSequenceNumber = globalSequenceNumber
        Me.LocalSequenceNumber = localSequenceNumber
        Me.WhenToFire = whenToFire
        Me.OffsetSeconds = offsetSeconds
        Me.IsRunOnce = isRunOnce
    End Sub

    ''' <summary>
    ''' Whether the interval fires. With EnabledEnum.IfParentInstanceIsEnabled it also needs its parent
    ''' instance (the parent given when it was added, else the owner's) to be enabled, when that
    ''' parent is an interval.
    ''' </summary>
    Public Property Enabled As Boolean
        Get
            If Not mEnabled OrElse mNotNeeded Then Return False
            If mEnabledMode = EnabledEnum.IfParentInstanceIsEnabled Then
                Dim parentInterval As ClockInterval = TryCast(If(mParent, mOwner.Parent), ClockInterval)
                If parentInterval IsNot Nothing Then Return parentInterval.Enabled
            End If
            Return True
        End Get
        Set(value As Boolean)
            mEnabled = value
        End Set
    End Property

    ''' <summary>The interval length in whole seconds.</summary>
    Public ReadOnly Property IntervalSeconds As Integer
        Get
            Return IntervalMilliseconds \ 1000
        End Get
    End Property

    ''' <summary>True once the interval has left its ClockIntervals: it never fires again.</summary>
    Public ReadOnly Property NotNeeded As Boolean
        Get
            Return mNotNeeded
        End Get
    End Property

    ''' <summary>The interval never fires again and leaves its ClockIntervals.</summary>
    Public Sub MarkAsNotNeeded()
        mOwner.Remove(Me)
    End Sub

    ''' <summary>Raises IntervalExpired when enabled; a failing handler is reported, not thrown.</summary>
    Friend Sub Fire()
        If Not Enabled Then Return
        Try
            RaiseEvent IntervalExpired(Me, EventArgs.Empty)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6CLOCK-0001", String.Format("Interval '{0}' failed", Name), ex)
        End Try
    End Sub

#Region "Fast interval timer"

    Private ReadOnly mFastTimerLock As New Object

    Friend Sub StartFastTimer()
        SyncLock mFastTimerLock
            mFastTimer = New Timer(AddressOf FastTimerTick, Nothing, Timeout.Infinite, Timeout.Infinite)
            mFastTimer.Change(IntervalMilliseconds, Timeout.Infinite)
        End SyncLock
    End Sub

    ''' <summary>The timer is armed again only after the handlers return, so ticks never overlap.</summary>
    Private Sub FastTimerTick(state As Object)
        Fire()
        SyncLock mFastTimerLock
            If Not mNotNeeded Then mFastTimer.Change(IntervalMilliseconds, Timeout.Infinite)
        End SyncLock
    End Sub

    ''' <summary>Called when the interval leaves its ClockIntervals: it never fires again.</summary>
    Friend Sub Retire()
        SyncLock mFastTimerLock
            mNotNeeded = True
            If mFastTimer IsNot Nothing Then mFastTimer.Dispose()
        End SyncLock
    End Sub

#End Region

End Class
