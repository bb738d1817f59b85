Namespace My

    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' The text boxes are bound to My.Settings; they are kept for the next start.
            Me.SaveMySettingsOnExit = True
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            ' Settings saved by an older version are carried over once, before frmMain binds to them.
            If Not My.Settings.IsUpgraded Then
                My.Settings.Upgrade()
                My.Settings.IsUpgraded = True
            End If
            Me.MainForm = Global.Lantarel.Breeze.UI.Tools.XMLToCedarLoader.frmMain
        End Sub
    End Class
End Namespace
