''' <summary>
''' This is a string-keyed dictionary whose overloads address an entry by an ID and a date, folding
''' both into one key so that every date in the same calendar month shares an entry.
''' </summary>
Public Class MonthlyDictionary(Of T)
    Inherits Dictionary(Of String, T)

    Protected Shared Function BuildKey(uspid As String, d As DateTime) As String
        ' A date in month 3 of year 7 with ID "U1" gives "0007-03,U1"; the day and time are
        ' dropped.
        Return String.Format("{0:0000}-{1:00},{2}", d.Year, d.Month, uspid)
    End Function

    Public Overloads Sub Add(uspid As String, d As DateTime, value As T)
        Add(BuildKey(uspid, d), value)
    End Sub

    Public Overloads Function ContainsKey(uspid As String, d As DateTime) As Boolean
        Return ContainsKey(BuildKey(uspid, d))
    End Function

    Public Shadows Function Item(uspid As String, d As DateTime) As T
        Return MyBase.Item(BuildKey(uspid, d))
    End Function

    Public Overloads Sub Remove(uspid As String, d As DateTime)
        Remove(BuildKey(uspid, d))
    End Sub

    Public Overloads Function TryGetValue(uspid As String, d As DateTime, ByRef value As T) As Boolean
        Return TryGetValue(BuildKey(uspid, d), value)
    End Function
End Class
