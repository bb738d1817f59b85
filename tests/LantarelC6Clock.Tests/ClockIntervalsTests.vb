Imports System.Threading
Imports Lantarel.C6.Clock

Public Class ClockIntervalsTests

    ''' <summary>Records the times an interval fires, under a lock: the clock raises on pool threads.</summary>
    Private Class FireLog
        ''' <summary>
        ''' Times and Names are appended together under the lock on Times, so index i in both lists
        ''' describes the same firing.
        ''' </summary>
        Public ReadOnly Times As New List(Of Date)
        Public ReadOnly Names As New List(Of String)
        Public Sub Watch(interval As ClockInterval, name As String)
            ' The handler ignores the event's arguments and stamps Date.Now on arrival, so each
            ' recorded time includes any delay in raising the event on a pool thread.
            AddHandler interval.IntervalExpired, Sub(s, e)
                                                     SyncLock Times
                                                         Times.Add(Date.Now)
                                                         Names.Add(name)
                                                     End SyncLock
                                                 End Sub
        End Sub
        Public Function Count() As Integer
            SyncLock Times
                Return Times.Count
            End SyncLock
        End Function
    End Class

    <Fact>
    Public Sub RepeatingIntervalFiresEverySecondOnTheClockSecond()
        Using intervals As New ClockIntervals(Nothing, Nothing)
            Dim log As New FireLog
            ' A repeating interval of 1 second; the name given to Watch only labels the log
            ' entries.
            log.Watch(intervals.AddRepeatingInterval(1, 0, 1000, WhenToFireEnum.End_of_Every_Interval, 0, "1 s"), "1 s")
            ' 3.3 s gives three or four firings depending on where in a second the test starts:
            ' starting at x.9 s gives firings near 0.1, 1.1, 2.1 and 3.1 s, while starting at x.2
            ' s gives only 0.8, 1.8 and 2.8 s.
            Thread.Sleep(3300)
            ' Disposing before the checks stops the interval, so the count and gaps read below
            ' come from a settled log that the loop can read without the lock.
            intervals.Dispose()
            Assert.InRange(log.Count(), 3, 4)
            For i As Integer = 1 To log.Times.Count - 1
                Assert.InRange((log.Times(i) - log.Times(i - 1)).TotalMilliseconds, 800, 1200)
            Next
            ' Every firing must land in the first 400 ms of a wall-clock second, so firings follow
            ' the clock's seconds rather than the moment the interval was added.
            Assert.All(log.Times, Sub(t) Assert.InRange(t.Millisecond, 0, 400))
        End Using
    End Sub

    <Fact>
    Public Sub AsSoonAsPossibleFiresAtOnceWhileEndOfIntervalWaits()
        Using intervals As New ClockIntervals(Nothing, Nothing)
            Dim log As New FireLog
            ' With a 60 s period, only the fire-on-start setting can make this interval fire
            ' within the 1.5 s wait.
            log.Watch(intervals.AddRepeatingInterval(60, 0, 1000, WhenToFireEnum.FireWhenStarted, 0, "asap"), "asap")
            ' A 86400 s interval that waits for the end of its interval cannot fire within 1.5 s,
            ' so any "daily" entry would mean it fired on start.
            log.Watch(intervals.AddRepeatingInterval(86400, 0, 1000, WhenToFireEnum.EndOfInterval, 0, "daily"), "daily")
            Thread.Sleep(1500)
            ' Exact equality also proves the 60 s interval fired only once.
            Assert.Equal({"asap"}, log.Names)
        End Using
    End Sub

    <Fact>
    Public Sub RunOnceIntervalFiresOnce()
        Using intervals As New ClockIntervals(Nothing, Nothing)
            Dim log As New FireLog
            ' The fire time is 200 ms ahead, so the run-once interval has to wait for it rather
            ' than fire at once.
            Dim fireTime As Date = Date.Now.AddMilliseconds(200)
            log.Watch(intervals.AddRunOnceInterval(fireTime, "once", Nothing, 2000, EnabledEnum.Enabled), "once")
            ' 2.6 s leaves more than two seconds after the fire time for any repeat firing to show
            ' up in the count.
            Thread.Sleep(2600)
            Assert.Equal(1, log.Count())
            ' The firing may come late but never before the requested time.
            Assert.True(log.Times(0) >= fireTime)
        End Using
    End Sub

    <Fact>
    Public Sub DisabledRemovedAndParentDisabledIntervalsDoNotFire()
        Using intervals As New ClockIntervals(Nothing, Nothing)
            Dim log As New FireLog
            Dim disabled = intervals.AddRepeatingInterval(1, 0, 1000, WhenToFireEnum.AsSoonAsPossible, 0, "disabled")
            disabled.Enabled = False
            log.Watch(disabled, "disabled")
            Dim removed = intervals.AddRepeatingInterval(1, 0, 1000, WhenToFireEnum.AsSoonAsPossible, 0, "removed")
            log.Watch(removed, "removed")
            ' MarkAsNotNeeded comes after the handler is attached, so marking alone is what keeps
            ' this interval silent.
            removed.MarkAsNotNeeded()
            log.Watch(intervals.AddRepeatingInterval(1, 0, 1000, WhenToFireEnum.AsSoonAsPossible, 0, "child of disabled", disabled,
                                                     EnabledEnum.IfParentInstanceIsEnabled), "child of disabled")
            ' The parent is enabled, but with a 60 s end-of-interval setting it does not fire
            ' during the wait, so only its child can be logged.
            Dim enabledParent = intervals.AddRepeatingInterval(60, 0, 1000, WhenToFireEnum.EndOfInterval, 0, "parent")
            log.Watch(intervals.AddRepeatingInterval(1, 0, 1000, WhenToFireEnum.AsSoonAsPossible, 0, "child of enabled", enabledParent,
                                                     EnabledEnum.IfParentInstanceIsEnabled), "child of enabled")
            Dim fast = intervals.AddFastRepeatingInterval(50, "fast disabled", Nothing)
            fast.Enabled = False
            log.Watch(fast, "fast disabled")
            Thread.Sleep(1500)
            ' Without this, Assert.All below would pass on an empty log even if nothing fired.
            Assert.NotEmpty(log.Names)
            Assert.All(log.Names, Sub(n) Assert.Equal("child of enabled", n))
        End Using
    End Sub

    <Fact>
    Public Sub FastIntervalFiresEveryFewMillisecondsUntilDisposed()
        ' No Using block here: the test disposes at a chosen moment and then checks how the count
        ' behaves afterwards.
        Dim intervals As New ClockIntervals(Nothing, Nothing)
        Dim log As New FireLog
        log.Watch(intervals.AddFastRepeatingInterval(50, "fast", Nothing), "fast")
        Thread.Sleep(600)
        intervals.Dispose()
        Dim countAtDispose As Integer = log.Count()
        ' At 50 ms a 600 ms wait could give 12 firings; the lower bound of 5 leaves room for slow
        ' pool scheduling.
        Assert.InRange(countAtDispose, 5, 12)
        Thread.Sleep(200)
        ' After Dispose, at most one more firing, one already under way, may still be logged.
        Assert.InRange(log.Count(), countAtDispose, countAtDispose + 1)
    End Sub

    <Fact>
    Public Sub IntervalsDueTogetherFireInSequenceOrder()
        Using intervals As New ClockIntervals(Nothing, Nothing)
            Dim log As New FireLog
            ' The three are added in a different order from the expected firing order, so the
            ' order must come from the interval arguments and not from insertion.
            log.Watch(intervals.AddRepeatingInterval(60, 0, 1001, WhenToFireEnum.AsSoonAsPossible, 0, "g1001"), "g1001")
            log.Watch(intervals.AddRepeatingInterval(60, 2, 1000, WhenToFireEnum.AsSoonAsPossible, 0, "g1000 l2"), "g1000 l2")
            log.Watch(intervals.AddRepeatingInterval(60, 1, 1000, WhenToFireEnum.AsSoonAsPossible, 0, "g1000 l1"), "g1000 l1")
            Thread.Sleep(1300)
            ' Intervals due at once fire ordered by their third argument, then by their second:
            ' 1000 with 1, then 1000 with 2, then 1001.
            Assert.Equal({"g1000 l1", "g1000 l2", "g1001"}, log.Names)
        End Using
    End Sub

End Class
