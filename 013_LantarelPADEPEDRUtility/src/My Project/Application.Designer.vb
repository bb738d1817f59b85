Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Lantarel.PADEPEDRUtility.frmMain
        End Sub
    End Class
End Namespace
