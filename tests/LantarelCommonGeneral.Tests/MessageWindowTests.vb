Imports Lantarel.Common.General

Public Class MessageWindowTests

    <Fact>
    Public Sub WindowIconLoadsFromResources()
        Using window As New MessageWindow()
            window.WindowIcon = MessageWindow.MessageWindowIcon.Breeze75
            Assert.Equal(16, window.Icon.Width)
        End Using
    End Sub

End Class
