Option Strict On
Option Explicit On

Partial Public Class UrlFormat

    '''<summary>
    '''SiteList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SiteList As Global.System.Web.UI.WebControls.BulletedList
End Class
