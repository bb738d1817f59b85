''' <summary>
''' One element of a user-defined (multi-member) hardware type.
''' </summary>
Public Interface IUDT
    ReadOnly Property MemberCount As Integer
    Function GetMemberNameForIndex(ByVal index As Integer) As String
    ''' <summary>-1 when the type has no member of that name.</summary>
    Function GetIndexOfMemberName(ByVal name As String) As Integer
End Interface
