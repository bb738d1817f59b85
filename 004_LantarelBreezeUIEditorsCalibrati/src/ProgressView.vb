''' <summary>
''' Designer-built view whose constructor only calls InitializeComponent, adding no behavior.
''' </summary>
Friend Class ProgressView

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
