''' <summary>
''' Answers which tables a legacy database holds.
''' </summary>
Public Class TableNameInfoLoader

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True when a table (or query) of that name can be read through the connection.
    ''' </summary>
    Public Shared Function IsTable(ByVal cn As IDbConnection, ByVal tableName As String) As Boolean
        Return FieldNameInfoLoader.GetFieldNames(cn, tableName) IsNot Nothing
    End Function

End Class
