Imports Microsoft.VisualBasic.ApplicationServices
Imports Xceed.SmartUI
Namespace My
Partial Class MyApplication
    ''' <summary>
    ''' Startup fires before OnCreateMainForm, so the licence is set before MainForm is built.
    ''' </summary>
    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        ' Notice the Licens key needs to be set BEFORE any Smart(TM) UI
        ' component is getting UI display/configuration. i.e: Form, classes, etc..
        Licenser.LicenseKey = "YOUR-SMARTUI-LICENSE-KEY"

    End Sub
End Class

End Namespace
