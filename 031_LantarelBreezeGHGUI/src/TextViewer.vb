''' <summary>
''' Read-only text page of the workspace: the certification statement and the report's XML.
''' </summary>
Public Class TextViewer
    Inherits TextBox

    Public Sub New()
        Me.Multiline = True
        Me.ScrollBars = ScrollBars.Both
        Me.WordWrap = False
    End Sub

End Class
