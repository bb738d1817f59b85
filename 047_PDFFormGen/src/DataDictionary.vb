' Keeps SummaryData objects under string keys on top of DictionaryBase, with typed Item, Add,
' Contains and Remove members. Every member goes through the protected Dictionary view rather than
' InnerHashtable, so DictionaryBase runs the overridden hooks before each change. Those hooks
' reject any key that is not a String of at most 20 characters, and any value whose runtime type
' is not exactly SummaryData. Lookups use the hashtable's default key comparison, which is
' case-sensitive.
Option Strict On
Option Explicit On

Imports Aspose.Pdf

Public Class DataDictionary
    Inherits System.Collections.DictionaryBase

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Reading an absent key returns Nothing rather than throwing. Assigning to an absent key adds
    ''' it, after OnValidate and OnSet have checked it.
    ''' </summary>
    Default Public Property Item(ByVal Key As String) As SummaryData
        Get
            Return CType(Dictionary(Key), SummaryData)
        End Get
        Set(ByVal Value As SummaryData)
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
    ''' If the key is already present, the underlying hashtable throws ArgumentException, so callers
    ''' that might add the same key twice need to check Contains first.
    ''' </summary>
    Public Sub Add(ByVal Key As String, ByVal Value As SummaryData)
        Dictionary.Add(Key, Value)
    End Sub

    Public Function Contains(ByVal Key As String) As Boolean
        Return Dictionary.Contains(Key)
    End Function
    Public Sub Remove(ByVal Key As String)
        Dictionary.Remove(key)
    End Sub

    Protected Overrides Sub OnInsert(ByVal key As Object, ByVal value As Object)
        ' The test compares runtime types exactly, so an object of a class derived from
        ' SummaryData would not pass. A Nothing key or value fails at GetType before anything is
        ' stored.
        If Not key.GetType Is Type.GetType("System.String") Then
            Throw New ArgumentException("key must be of type String.", "key")
        Else
            Dim tmpstring As String
            tmpstring = CStr(key)
            ' Twenty characters is the longest key allowed: a 21-character key is refused here and
            ' never stored.
            If tmpstring.Length > 20 Then
                Throw New ArgumentException("key must be no more than 20 characters in length.", "key")
            End If
        End If
        If Not value.GetType Is Type.GetType("PDFFormGen.SummaryData") Then
            Throw New ArgumentException("value must be of type [SummaryData].", "value")
        End If
    End Sub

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
        If Not newValue.GetType Is Type.GetType("PDFFormGen.SummaryData") Then
            Throw New ArgumentException("newValue must be of type [PDFFormGen.SummaryData].", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' DictionaryBase calls this before an insert, a set or a remove, so the checks in OnInsert and
    ''' OnSet repeat work already done here.
    ''' </summary>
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
        If Not value.GetType Is Type.GetType("PDFFormGen.SummaryData") Then
            Throw New ArgumentException("value must be of type [PDFFormGen.SummaryData].", "value")
        End If
    End Sub
End Class
'END of class module
