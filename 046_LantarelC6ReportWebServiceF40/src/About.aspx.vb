Public Class About
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shows the server's clock and this assembly's version in place of the markup's placeholders.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ServerClockLabel.Text = Now.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
        VersionLabel.Text = String.Format("(version {0})", GetType(About).Assembly.GetName.Version)
    End Sub

End Class
