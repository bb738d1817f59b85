Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.MivoVex.frmMain
        End Sub
    End Class
End Namespace
