' Helpers for string-keyed dictionaries that look up the first of several candidate keys, or copy
' the dictionary with its keys lowercased.
Imports System
Imports System.Collections.Generic

Friend Module ZZDictionaryExtensions
  Public Function TryGetValueEx(Of T As Dictionary(Of String, String))(ByVal d As T, ByVal keys As String(), ByRef value As String) As Boolean
     For Each key As String In keys
        ' Keys are tried in array order and the first hit wins; if none match, the last failed
        ' TryGetValue leaves value as Nothing.
        If d.TryGetValue(key, value) Then Return True
     Next
     Return False
  End Function

  Public Function TryGetValueEx1(Of TDictionary As Dictionary(Of String, String))(ByVal d As TDictionary, ByVal keys As String(), ByRef value As String) As Boolean
     For Each key As String In keys
        If d.TryGetValue(key, value) Then Return True
     Next
     Return False
  End Function

  Public Function ConvertKeysToLower(Of TDictionary As {Dictionary(Of String, String), New})(ByVal d As TDictionary) As TDictionary
     Dim newD As TDictionary = New TDictionary
     For Each key As String In d.Keys
        ' Two keys differing only in case, such as Pwd and pwd, make Add throw.
        newD.Add(key.ToLowerInvariant(), d(key))
     Next
     Return newD
  End Function
End Module
