''' <summary>
''' Event data whose timestamp comes from DateTime.Now, in local time, when the object is built, not
''' when handlers run. The one-argument constructor leaves WillRetryImmediately false. All three
''' values are exposed read-only, though subclasses can change the protected fields.
''' </summary>
Public Class RequestCompleteEventArgs
    Inherits EventArgs

    Protected mTStamp As DateTime
    Protected mSucceeded As Boolean
    Protected mWillRetryImmediately As Boolean

    Public Sub New(ByVal succeeded As Boolean)
        mTStamp = DateTime.Now
        mSucceeded = succeeded
        mWillRetryImmediately = False
    End Sub

    Public Sub New(ByVal succeeded As Boolean, ByVal willRetryImmediately As Boolean)
        mTStamp = DateTime.Now
        mSucceeded = succeeded
        mWillRetryImmediately = willRetryImmediately
    End Sub

    Public ReadOnly Property TStamp() As DateTime
        <DebuggerStepThrough()> Get
            Return mTStamp
        End Get
    End Property

    Public ReadOnly Property Succeeded() As Boolean
        <DebuggerStepThrough()> Get
            Return mSucceeded
        End Get
    End Property

    Public ReadOnly Property WillRetryImmediately() As Boolean
        <DebuggerStepThrough()> Get
            Return mWillRetryImmediately
        End Get
    End Property

End Class
