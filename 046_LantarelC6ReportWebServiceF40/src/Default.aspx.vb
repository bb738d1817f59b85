''' <summary>
''' Page class whose load handler is empty, so its code-behind adds no behavior when the page loads.
''' </summary>
Public Class _Default
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
