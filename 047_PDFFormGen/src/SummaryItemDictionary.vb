' Keeps SummaryItem objects under string keys for SummaryData. SummaryData fills it through
' AddSummaryItem, using each field's tag name, and walks its Values in LoadData. The typed members
' all go through DictionaryBase's Dictionary view, so the overridden hooks check every insert,
' assignment and removal. Keys must be Strings of at most 20 characters, and values must have the
' exact runtime type SummaryItem.
Option Strict On
Option Explicit On

Imports Aspose.Pdf

Public Class SummaryItemDictionary
    Inherits System.Collections.DictionaryBase

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' A missing key reads as Nothing, though SummaryData.Item checks Contains first anyway.
    ''' Setting a missing key adds it.
    ''' </summary>
    Default Public Property Item(ByVal Key As String) As SummaryItem
        Get
            Return CType(Dictionary(Key), SummaryItem)
        End Get
        Set(ByVal Value As SummaryItem)
            Dictionary(key) = Value
        End Set
    End Property

    Public ReadOnly Property Keys() As ICollection
        Get
            Return Dictionary.Keys
        End Get
    End Property

    Public ReadOnly Property Values() As ICollection
        Get
            Return Dictionary.Values
        End Get
    End Property

    ''' <summary>
    ''' A repeated key, such as two configuration fields sharing a tag name, makes the hashtable
    ''' throw ArgumentException.
    ''' </summary>
    Public Sub Add(ByVal Key As String, ByVal Value As SummaryItem)
        Dictionary.Add(Key, Value)
    End Sub

    Public Function Contains(ByVal Key As String) As Boolean
        Return Dictionary.Contains(Key)
    End Function
    Public Sub Remove(ByVal Key As String)
        Dictionary.Remove(key)
    End Sub

    ''' <summary>
    ''' Runs after OnValidate on Add, and both check the same rules, so a key or value rejected here
    ''' would already have been rejected there.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal key As Object, ByVal value As Object)
        If Not key.GetType Is Type.GetType("System.String") Then
            Throw New ArgumentException("key must be of type String.", "key")
        Else
            Dim tmpstring As String
            tmpstring = CStr(key)
            ' A 21-character tag name is refused, so AddSummaryItem fails for any field whose tag
            ' name is longer than 20 characters.
            If tmpstring.Length > 20 Then
                Throw New ArgumentException("key must be no more than 20 characters in length.", "key")
            End If
        End If
        If Not value.GetType Is Type.GetType("PDFFormGen.SummaryItem") Then
            Throw New ArgumentException("value must be of type [SummaryItem].", "value")
        End If
    End Sub

    ''' <summary>
    ''' Only the key is checked on removal, since the stored value already passed the type test when
    ''' it was added.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal key As Object, ByVal value As Object)
        If Not key.GetType Is Type.GetType("System.String") Then
            Throw New ArgumentException("key must be of type String.", "key")
        Else
            Dim tmpstring As String
            tmpstring = CStr(key)
            If tmpstring.Length > 20 Then
                Throw New ArgumentException("key must be no more than 20 characters in length.", "key")
            End If
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal key As Object, ByVal oldValue As Object, ByVal newValue As Object)
        If Not key.GetType Is Type.GetType("System.String") Then
            Throw New ArgumentException("key must be of type String.", "key")
        Else
            Dim tmpstring As String
            tmpstring = CStr(key)
            If tmpstring.Length > 20 Then
                Throw New ArgumentException("key must be no more than 20 characters in length.", "key")
            End If
        End If
        If Not newValue.GetType Is Type.GetType("PDFFormGen.SummaryItem") Then
            Throw New ArgumentException("newValue must be of type [PDFFormGen.SummaryItem].", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal key As Object, ByVal value As Object)
        If Not key.GetType Is Type.GetType("System.String") Then
            Throw New ArgumentException("key must be of type String.", "key")
        Else
            Dim tmpstring As String
            tmpstring = CStr(key)
            If tmpstring.Length > 20 Then
                Throw New ArgumentException("key must be no more than 20 characters in length.", "key")
            End If
        End If
        ' Type objects are compared exactly, so an object of a class derived from SummaryItem
        ' would be rejected, and a Nothing value fails at GetType.
        If Not value.GetType Is Type.GetType("PDFFormGen.SummaryItem") Then
            Throw New ArgumentException("value must be of type [PDFFormGen.SummaryItem].", "value")
        End If
    End Sub
End Class
'END of class module
