Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Lantarel.C6.IOTesterGESRTP.MainForm
        End Sub
    End Class
End Namespace
