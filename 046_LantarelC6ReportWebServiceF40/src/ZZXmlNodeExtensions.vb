' Extension methods that read attributes and child elements of an XmlNode as strings, dates or
' booleans. A missing attribute or element yields an empty string or Nothing instead of throwing.
' A value that fails to parse also yields Nothing. DebuggerStepThrough keeps the debugger from
' stepping into these helpers.
Imports System.Runtime.CompilerServices
Imports System.Xml

Friend Module ZZXmlNodeExtensions
    ''' <summary>
    ''' Expects a node whose Attributes collection exists, such as an element; the indexer lookup
    ''' needs it.
    ''' </summary>
    <DebuggerStepThrough(), Extension()>
    Public Function GetAttributeAsString(ByVal node As XmlNode, ByVal attributeName As String) As String

        Dim attr As XmlAttribute = node.Attributes(attributeName)
        If attr Is Nothing Then
            Return String.Empty
        Else
            Return attr.Value
        End If

    End Function
    ''' <summary>
    ''' Returning Nothing here, unlike the function above, lets callers tell a missing attribute
    ''' from one whose value is empty.
    ''' </summary>
    <DebuggerStepThrough(), Extension()>
    Public Function GetAttributeAsStringOrNothing(ByVal node As XmlNode, ByVal attributeName As String) As String

        Dim attr As XmlAttribute = node.Attributes(attributeName)
        If attr Is Nothing Then
            Return Nothing
        Else
            Return attr.Value
        End If

    End Function
    <DebuggerStepThrough(), Extension()>
    Public Function GetAttributeAsDate(ByVal node As XmlNode, ByVal attributeName As String) As Date?
        Dim attr As XmlAttribute = node.Attributes(attributeName)

        If attr Is Nothing Then
            Return Nothing
        Else
            Dim result As DateTime

            ' TryParse uses the current culture, and an unparseable value gives Nothing, just like
            ' a missing attribute.
            If DateTime.TryParse(attr.Value, result) Then
                Return result
            Else
                Return Nothing
            End If
        End If
    End Function
    <DebuggerStepThrough(), Extension()>
    Public Function GetAttributeAsBoolean(ByVal node As XmlNode, ByVal attributeName As String) As Boolean?
        Dim attr As XmlAttribute = node.Attributes(attributeName)

        If attr Is Nothing Then
            Return Nothing
        Else
            Dim result As Integer = 0
            Dim tf As Boolean

            ' Integers are tried first, so "0" gives False and "5" or "-1" gives True. After that
            ' "true" or "False" parse case-insensitively, while "yes" gives Nothing.
            If Integer.TryParse(attr.Value, result) Then
                Return result <> 0
            ElseIf Boolean.TryParse(attr.Value, tf) Then
                Return tf
            Else
                Return Nothing
            End If
        End If
    End Function
    <DebuggerStepThrough(), Extension()>
    Public Function GetElementAsString(ByVal node As XmlNode, ByVal elementName As String) As String

        ' elementName is an XPath expression relative to node, and only the first match is used;
        ' InnerText joins all descendant text.
        Dim elem As XmlNode = node.SelectSingleNode(elementName)
        If elem Is Nothing Then
            Return String.Empty
        Else
            Return elem.InnerText
        End If

    End Function
End Module
