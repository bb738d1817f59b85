' Helpers for string-keyed dictionaries: find the first of several candidate keys, and copy a
' dictionary with its keys lowercased.
Option Strict On

Module ZZDictionaryExtensions

  ''' <summary>
  ''' Keys are tried in array order and the first hit wins; if none matches, value ends as Nothing,
  ''' or stays unchanged when keys is empty.
  ''' </summary>
  Public Function TryGetValueEx(Of T As System.Collections.Generic.Dictionary(Of String, String))(d As T, ByVal keys() As String, ByRef value As String) As Boolean
    For Each key As String In keys
      If d.TryGetValue(key, value) Then
        Return True
      End If
    Next

    Return False
  End Function

  Public Function TryGetValueEx1(Of TDictionary As System.Collections.Generic.Dictionary(Of String, String))(d As TDictionary, ByVal keys() As String, ByRef value As String) As Boolean
    For Each key As String In keys
      If d.TryGetValue(key, value) Then
        Return True
      End If
    Next

    Return False
  End Function

  ''' <summary>
  ''' Change the keys to lowercase
  ''' </summary>
  Public Function ConvertKeysToLower(Of TDictionary As {New, System.Collections.Generic.Dictionary(Of String, String)})(d As TDictionary) As TDictionary

    Dim newDictionary As New TDictionary
    For Each key As String In d.Keys
      ' Keys that differ only by case, such as "Key" and "KEY", both become "key", so the second
      ' Add throws ArgumentException.
      newDictionary.Add(key.ToLowerInvariant, d(key))
    Next
    Return newDictionary

  End Function

End Module
