''' <summary>
''' Shows the error text that the request handler puts in Context.Items before Server.Transfer,
''' which keeps the same context, along with the request URL. Both are HTML-encoded into labels, and
''' each falls back to n/a if it fails.
''' </summary>
Public Class ErrorDisplay
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.ErrorMessageLabel.Text = Server.HtmlEncode(CStr(Context.Items("C6RWSResponseErrorMsg")))
        Catch ex As Exception
            Me.ErrorMessageLabel.Text = "n/a"
        End Try
        Try
            Me.RequestDescriptionLabel.Text = Server.HtmlEncode(Context.Request.RawUrl)
        Catch ex As Exception
            Me.RequestDescriptionLabel.Text = "n/a"
        End Try
    End Sub

End Class
