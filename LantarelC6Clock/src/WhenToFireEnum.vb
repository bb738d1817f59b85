''' <summary>When a repeating interval fires.</summary>
Public Enum WhenToFireEnum
    ''' <summary>At the end of every interval, aligned to the clock: a 5-second interval fires at
    ''' :00, :05, ..., a day-long one at midnight (plus the interval's offset).</summary>
    EndOfInterval = 0
    ''' <summary>As soon as the interval is added, then once per interval from that moment on.</summary>
    AsSoonAsPossible = 1

    End_of_Every_Interval = EndOfInterval
    on_the_second = EndOfInterval
    FireWhenStarted = AsSoonAsPossible
    WhenTheIntervalIsReadyToExpireNow = AsSoonAsPossible
End Enum
