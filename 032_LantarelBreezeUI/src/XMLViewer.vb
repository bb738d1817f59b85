' Shows an XML file read-only in a grid editor and titles the window with the product name and
' file name.
Namespace Lantarel.Breeze.UI
Public Class XMLViewer

    Public Sub LoadXML(ByVal filename As String)
        XmlGridEditor1.Clear()
        XmlGridEditor1.AllowAdd = False
        XmlGridEditor1.AllowEdit = False
        XmlGridEditor1.AllowRemove = False
        ' The table layout is inferred from the file's own structure.
        XmlGridEditor1.ReadXml(filename, System.Data.XmlReadMode.InferSchema, Nothing, False)
        Dim fi As New System.IO.FileInfo(filename)
        Me.Text = My.Application.Info.ProductName & ": " & fi.Name
    End Sub

End Class
End Namespace
