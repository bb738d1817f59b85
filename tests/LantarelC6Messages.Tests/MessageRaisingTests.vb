Imports Lantarel.C6.Messages

Public Class MessageRaisingTests

    <Fact>
    Public Sub RaiseMessageReachesHandlerWithJoinedDetails()
        ' The trailing detail strings "a" and "b" are joined with "; " into DetailText.
        ' DisplayToUser comes out as No without being passed.
        Dim received As List(Of MessageEventArgs) = Raised(Sub() MessageRaising.RaiseMessage(SeverityLevel.ConfigError, "C6-1", "Bad setting", "a", "b"))
        Assert.Single(received)
        Assert.Equal("Bad setting", received(0).BasicText)
        Assert.Equal("a; b", received(0).DetailText)
        Assert.Equal(UserDisplayLevel.No, received(0).DisplayToUser)
    End Sub

    <Fact>
    Public Sub ExceptionMessagesNameTheCallersAssemblyOnce()
        ' The exception has an inner exception, so one message is raised per exception in the
        ' chain, outer first.
        Dim received As List(Of MessageEventArgs) = Raised(Sub() MessageRaising.RaiseMessage(SeverityLevel.Error, "C6-2", "Failed", New InvalidOperationException("outer", New Exception("inner"))))
        Dim own As String = GetType(MessageRaisingTests).Assembly.GetName().Name
        ' Take(2) checks only the first two messages, so any further messages raised do not affect
        ' the test.
        Assert.Equal({"outer", "inner"}, received.Take(2).Select(Function(m) m.DetailText))
        ' SourceLocation is the calling assembly's name, then ": ", then the code, e.g. the test
        ' assembly's name followed by ": C6-2". It is the same on both messages.
        Assert.All(received.Take(2), Sub(m) Assert.Equal(own & ": C6-2", m.SourceLocation))
    End Sub

    <Fact>
    Public Sub ErrorRangesFollowSeverityOrder()
        Dim serious As New MessageEventArgs(SeverityLevel.SeriousError, UserDisplayLevel.No, "x", "t", "")
        Dim plain As New MessageEventArgs(SeverityLevel.Error, UserDisplayLevel.No, "x", "t", "")
        Dim warning As New MessageEventArgs(SeverityLevel.Warning, UserDisplayLevel.No, "x", "t", "")
        ' Of these three severities, only SeriousError counts as serious. Error still counts as an
        ' error, and Warning does not.
        Assert.True(serious.IsSeriousError)
        Assert.False(plain.IsSeriousError)
        Assert.True(plain.IsError)
        Assert.False(warning.IsError)
    End Sub

    ' The messages raised while raise runs.
    Private Shared Function Raised(raise As Action) As List(Of MessageEventArgs)
        Dim received As New List(Of MessageEventArgs)
        ' The delegate is kept in a variable so that RemoveHandler can detach that exact instance.
        Dim handler As MessageRaising.LantarelMessageEventHandler = Sub(s, e) received.Add(e)
        AddHandler MessageRaising.LantarelMessage, handler
        Try
            raise()
        Finally
            ' LantarelMessage is Shared, so the handler must be removed even when raise throws.
            ' Otherwise it would keep collecting messages from later tests.
            RemoveHandler MessageRaising.LantarelMessage, handler
        End Try
        Return received
    End Function

End Class
