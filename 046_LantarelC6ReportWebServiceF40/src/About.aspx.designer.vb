Option Strict On
Option Explicit On

Partial Public Class About

    Protected WithEvents ServerClockLabel As Global.System.Web.UI.WebControls.Label

    Protected WithEvents VersionLabel As Global.System.Web.UI.WebControls.Label
End Class
