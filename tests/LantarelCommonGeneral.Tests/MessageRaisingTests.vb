Imports Lantarel.Common.General

' These tests count what reaches the process-wide message event, which the DPA tests also raise
' messages on (WriteToCSV's refusal): one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test adds a handler to the shared event and removes it in Finally, so later tests don't
''' feed this list.
''' </summary>
Public Class MessageRaisingTests

    <Fact>
    Public Sub RaiseMessageReachesHandler()
        Dim received As New List(Of MessageEventArgs)
        Dim handler As MessageRaising.LantarelMessageEventHandler = Sub(s, e) received.Add(e)
        AddHandler MessageRaising.LantarelMessage, handler
        Try
            ' The trailing detail strings are joined with a semicolon and a space.
            MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Yes, "CGL-1", "Text", "one", "two")
        Finally
            RemoveHandler MessageRaising.LantarelMessage, handler
        End Try
        Assert.Single(received)
        Assert.Equal("one; two", received(0).DetailText)
        Assert.Equal(UserDisplayLevel.Yes, received(0).DisplayToUser)
        ' Warning severity doesn't count as an error.
        Assert.False(received(0).IsError)
    End Sub

    <Fact>
    Public Sub ExceptionChainIsRaisedOuterToInner()
        Dim received As New List(Of MessageEventArgs)
        Dim handler As MessageRaising.LantarelMessageEventHandler = Sub(s, e) received.Add(e)
        AddHandler MessageRaising.LantarelMessage, handler
        Try
            ' One message is raised for each exception in the chain, outer first.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-2", "Failed", New Exception("outer", New Exception("inner")))
        Finally
            RemoveHandler MessageRaising.LantarelMessage, handler
        End Try
        Assert.Equal("outer", received(0).DetailText)
        Assert.Equal("inner", received(1).DetailText)
        Assert.True(received(1).IsError)
    End Sub

End Class
