Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Partial Class Site
    Inherits System.Web.UI.MasterPage

    ''' <summary>
    ''' Handles Me.Load hooks this to the master page's Load event, with no markup wiring needed.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
