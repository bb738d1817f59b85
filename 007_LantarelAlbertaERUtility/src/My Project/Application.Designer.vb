Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Lantarel.AlbertaERUtility.frmMain
        End Sub
    End Class
End Namespace
