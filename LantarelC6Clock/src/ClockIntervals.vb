Option Explicit On
Option Strict On

Imports System.Threading

''' <summary>
''' The intervals of one program. Repeating and run-once intervals are checked on every whole second
''' of the clock; the ones due at the same second fire in order of global, then local, sequence
''' number, one after the other on the clock's thread. Fast intervals each run on a timer of their own.
''' </summary>
Public Class ClockIntervals
    Implements IDisposable

    Private ReadOnly mClock As ClockEstimator
    Private ReadOnly mIntervals As New List(Of ClockInterval)
    Private ReadOnly mTimer As Timer
    Private mDisposed As Boolean

    ''' <summary>The parent instance of intervals added without a parent of their own.</summary>
    Friend ReadOnly Parent As Object

    ''' <summary>A Nothing clockEstimator means the computer clock.</summary>
    Public Sub New(parent As Object, clockEstimator As ClockEstimator)
        Me.Parent = parent
        mClock = If(clockEstimator, New ClockEstimator())
        mTimer = New Timer(AddressOf SecondTick, Nothing, Timeout.Infinite, Timeout.Infinite)
        ScheduleNextSecond()
    End Sub

    ''' <summary>
    ''' An interval of intervalSeconds (at least 1). EndOfInterval fires at the clock's multiples of
    ''' the length, shifted by offsetSeconds; AsSoonAsPossible fires at the next second, then every
    ''' length from then on.
    ''' </summary>
    Public Function AddRepeatingInterval(intervalSeconds As Integer, localSequenceNumber As Integer, globalSequenceNumber As Integer,
                                         whenToFire As WhenToFireEnum, offsetSeconds As Integer, name As String,
                                         Optional parent As Object = Nothing, Optional enabled As EnabledEnum = EnabledEnum.Enabled) As ClockInterval
        Dim interval As New ClockInterval(Me, name, parent, enabled, Math.Max(1, intervalSeconds) * 1000, globalSequenceNumber,
                                          localSequenceNumber, whenToFire, offsetSeconds, False)
        Dim now As Date = mClock.Now
        interval.NextFireTime = If(whenToFire = WhenToFireEnum.AsSoonAsPossible, now, NextAlignedTime(interval, now))
        Add(interval)
        Return interval
    End Function

    ''' <summary>Fires once, at the first whole second at or after fireTime.</summary>
    Public Function AddRunOnceInterval(fireTime As Date, name As String, parent As Object, globalSequenceNumber As Integer,
                                       enabled As EnabledEnum) As ClockInterval
        Dim interval As New ClockInterval(Me, name, parent, enabled, 0, globalSequenceNumber, 0, WhenToFireEnum.EndOfInterval, 0, True)
        interval.NextFireTime = fireTime
        Add(interval)
        Return interval
    End Function

    ''' <summary>Fires every intervalMilliseconds from now, not aligned to the clock.</summary>
    Public Function AddFastRepeatingInterval(intervalMilliseconds As Integer, name As String, parent As Object) As ClockInterval
        Dim interval As New ClockInterval(Me, name, parent, EnabledEnum.Enabled, Math.Max(1, intervalMilliseconds), 0, 0,
                                          WhenToFireEnum.AsSoonAsPossible, 0, False)
        ' Never due on the clock's seconds: its own timer fires it.
        interval.NextFireTime = Date.MaxValue
        Add(interval)
        interval.StartFastTimer()
        Return interval
    End Function

    Private Sub Add(interval As ClockInterval)
        SyncLock mIntervals
            If mDisposed Then Throw New ObjectDisposedException(NameOf(ClockIntervals))
            mIntervals.Add(interval)
        End SyncLock
    End Sub

    Friend Sub Remove(interval As ClockInterval)
        interval.Retire()
        SyncLock mIntervals
            mIntervals.Remove(interval)
        End SyncLock
    End Sub

    ''' <summary>The first time after now that is a multiple of the interval length, plus its offset.</summary>
    Private Shared Function NextAlignedTime(interval As ClockInterval, now As Date) As Date
        Dim lengthSeconds As Long = interval.IntervalSeconds
        Dim seconds As Long = now.Ticks \ TimeSpan.TicksPerSecond - interval.OffsetSeconds
        Dim nextSeconds As Long = (seconds \ lengthSeconds + 1) * lengthSeconds + interval.OffsetSeconds
        Return New Date(nextSeconds * TimeSpan.TicksPerSecond)
    End Function

    Private Sub SecondTick(state As Object)
        Dim now As Date = mClock.Now
        Dim due As List(Of ClockInterval)
        SyncLock mIntervals
            If mDisposed Then Return
            due = mIntervals.Where(Function(i) i.NextFireTime <= now).
                             OrderBy(Function(i) i.GlobalSequenceNumber).ThenBy(Function(i) i.LocalSequenceNumber).ToList()
            For Each interval As ClockInterval In due
                If interval.IsRunOnce Then
                    mIntervals.Remove(interval)
                ElseIf interval.WhenToFire = WhenToFireEnum.AsSoonAsPossible Then
                    Do
                        interval.NextFireTime = interval.NextFireTime.AddMilliseconds(interval.IntervalMilliseconds)
                    Loop While interval.NextFireTime <= now
                Else
                    interval.NextFireTime = NextAlignedTime(interval, now)
                End If
            Next
        End SyncLock
        For Each interval As ClockInterval In due
            interval.Fire()
        Next
        ScheduleNextSecond()
    End Sub

    ''' <summary>Arms the timer for just past the next whole second of the clock.</summary>
    Private Sub ScheduleNextSecond()
        SyncLock mIntervals
            If mDisposed Then Return
            mTimer.Change(1000 - mClock.Now.Millisecond + 5, Timeout.Infinite)
        End SyncLock
    End Sub

    ''' <summary>Stops the clock; no interval fires afterwards.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim all As List(Of ClockInterval)
        SyncLock mIntervals
            If mDisposed Then Return
            mDisposed = True
            mTimer.Dispose()
            all = mIntervals.ToList()
            mIntervals.Clear()
        End SyncLock
        For Each interval As ClockInterval In all
            interval.Retire()
        Next
    End Sub

End Class
