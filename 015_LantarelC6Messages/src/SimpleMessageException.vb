''' <summary>
''' Exception whose stack trace UnwindException omits when it is innermost in the chain.
''' </summary>
Public Class SimpleMessageException
    Inherits ApplicationException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, _
                   ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
