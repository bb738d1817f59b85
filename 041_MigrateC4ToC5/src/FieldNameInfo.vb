''' <summary>
''' One value column of a legacy average table (LongAvg, ShortAvg and their numbered overflow
''' tables), as FieldNameInfoLoader reads it.
''' </summary>
Public Class FieldNameInfo
    Public Property Name As String
    Public Property PID As Integer
    ''' <summary>
    ''' The digits after the PID: minutes (LongAvg) or seconds (ShortAvg) past the row's TStamp.
    ''' Empty when the column holds the value at TStamp itself.
    ''' </summary>
    Public Property Suffix As String
    ''' <summary>
    ''' C5 interval type: the step between the PID's suffixes, e.g. "15m" for 00/15/30/45 in a
    ''' LongAvg table or "10s" for 00/10/.../50 in a ShortAvg table; "1h" (LongAvg) or "1m"
    ''' (ShortAvg) when the PID has one column per row.
    ''' </summary>
    Public Property IntervalType As String
    ''' <summary>
    ''' The column holding this value's monitor code, or Nothing when there is none.
    ''' </summary>
    Public Property NameOfPairedMCField As String
End Class

''' <summary>
''' Reads the columns of a legacy average table. A value column is named after its PID, with an
''' optional "_" and suffix: "1412337505" holds the value at the row's TStamp and "1412337505_15"
''' the value 15 minutes (LongAvg) or seconds (ShortAvg) later. The column of the same name
''' followed by "MC" holds that value's monitor code. Other columns (TStamp and any whose name
''' does not start with a PID) are left out.
''' </summary>
Public Class FieldNameInfoLoader

    Private Const cMCFieldEnding As String = "MC"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the value columns keyed by name, in table order, or Nothing when the table's
    ''' columns cannot be read (e.g. there is no such table).
    ''' </summary>
    Public Shared Function GetInfo(ByVal cn As IDbConnection, ByVal tableName As String) As IDictionary(Of String, FieldNameInfo)
        Dim names As IList(Of String) = GetFieldNames(cn, tableName)
        If names Is Nothing Then Return Nothing

        Dim isLongAvgTable As Boolean = tableName.StartsWith("LongAvg", StringComparison.OrdinalIgnoreCase)
        Dim result As New Dictionary(Of String, FieldNameInfo)(StringComparer.OrdinalIgnoreCase)
        Dim suffixesOfPID As New Dictionary(Of Integer, List(Of Integer))

        For Each name As String In names
            If name.EndsWith(cMCFieldEnding, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim pidText As String = name
            Dim suffix As String = ""
            Dim separator As Integer = name.IndexOf("_"c)
            If separator >= 0 Then
                pidText = name.Substring(0, separator)
                suffix = name.Substring(separator + 1)
            End If
            If Not IsAllDigits(pidText) OrElse (suffix.Length > 0 AndAlso Not IsAllDigits(suffix)) Then Continue For
            Dim pid As Integer = PIDFunctions.StrToPID(pidText)
            If pid = 0 Then Continue For

            Dim info As New FieldNameInfo With {.Name = name, .PID = pid, .Suffix = suffix}
            info.NameOfPairedMCField = names.FirstOrDefault(Function(n) String.Equals(n, name & cMCFieldEnding, StringComparison.OrdinalIgnoreCase))
            result(name) = info

            If Not suffixesOfPID.ContainsKey(pid) Then suffixesOfPID(pid) = New List(Of Integer)
            If suffix.Length > 0 Then suffixesOfPID(pid).Add(CInt(suffix))
        Next

        For Each info As FieldNameInfo In result.Values
            Dim suffixes As List(Of Integer) = suffixesOfPID(info.PID).Distinct().OrderBy(Function(s) s).ToList()
            If suffixes.Count < 2 Then
                info.IntervalType = If(isLongAvgTable, "1h", "1m")
            Else
                Dim stepSize As Integer = Enumerable.Range(1, suffixes.Count - 1).Min(Function(i) suffixes(i) - suffixes(i - 1))
                info.IntervalType = stepSize.ToString() & If(isLongAvgTable, "m", "s")
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' The table's column names, or Nothing when the table cannot be queried.
    ''' </summary>
    Friend Shared Function GetFieldNames(ByVal cn As IDbConnection, ByVal tableName As String) As IList(Of String)
        If cn Is Nothing Then Return Nothing
        Try
            Using cmd As IDbCommand = cn.CreateCommand()
                cmd.CommandText = $"SELECT * FROM [{tableName}]"
                Using dr As IDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                    Dim names As New List(Of String)
                    For i As Integer = 0 To dr.FieldCount - 1
                        names.Add(dr.GetName(i))
                    Next
                    Return names
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Function IsAllDigits(ByVal s As String) As Boolean
        Return s.Length > 0 AndAlso s.All(Function(c) Char.IsDigit(c))
    End Function

End Class
