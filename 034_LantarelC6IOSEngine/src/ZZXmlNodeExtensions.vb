Imports System.Runtime.CompilerServices
Imports System.Xml

''' <summary>
''' A set of methods to clean up some of the awkwardness/verbosity when working with the advanced XML parser funcationality.
''' </summary>
Module ZZXmlNodeExtensions

    ''' <summary>
    ''' Returns the value of the specified attribute as a string; returns an empty string if the attribute is not found
    ''' </summary>
    <DebuggerStepThrough(), Extension()> _
    Public Function GetAttributeAsString(node As XmlNode, attributeName As String) As String
        ' node must have an Attributes collection. For non-element nodes, such as text nodes,
        ' Attributes is Nothing and this lookup throws NullReferenceException. Attribute names
        ' match case-sensitively.
        Dim attr As XmlAttribute
        attr = node.Attributes(attributeName)
        ' A missing attribute and an empty one both give an empty string;
        ' GetAttributeAsStringOrNothing tells them apart.
        If attr Is Nothing Then Return String.Empty
        Return attr.Value
    End Function

    ''' <summary>
    ''' Returns the value of the specified attribute as a string, or returns Nothing if the attribute isn't found
    ''' </summary>
    <DebuggerStepThrough(), Extension()> _
    Public Function GetAttributeAsStringOrNothing(node As XmlNode, attributeName As String) As String
        Dim attr As XmlAttribute
        attr = node.Attributes(attributeName)
        If attr Is Nothing Then Return Nothing
        Return attr.Value
    End Function

    ''' <summary>
    ''' Returns the value of the specified attribute as a date; returns Nothing if the attribute is not found or cannot be parsed as a date
    ''' </summary>
    <DebuggerStepThrough(), Extension()> _
    Public Function GetAttributeAsDate(node As XmlNode, attributeName As String) As Nullable(Of Date)
        Dim attr As XmlAttribute
        Dim theDate As Date

        attr = node.Attributes(attributeName)
        If attr Is Nothing Then Return Nothing
        ' The value is parsed with the current culture. A value that does not parse gives Nothing,
        ' the same as a missing attribute.
        If Date.TryParse(attr.Value, theDate) Then Return theDate
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the value of the specified attribute as a boolean; returns Nothing if the attribute is not found, or value is neither an integer nor "True" or "False".
    ''' </summary>
    <DebuggerStepThrough(), Extension()> _
    Public Function GetAttributeAsBoolean(node As XmlNode, attributeName As String) As Nullable(Of Boolean)
        Dim attr As XmlAttribute
        Dim intValue As Integer
        Dim blnValue As Boolean

        attr = node.Attributes(attributeName)
        If attr Is Nothing Then Return Nothing
        ' Integers are tried first: 0 gives False and any other integer, such as -1 or 2, gives
        ' True. "true" and "false" then match in any case.
        If Integer.TryParse(attr.Value, intValue) Then Return CBool(intValue)
        If Boolean.TryParse(attr.Value, blnValue) Then Return blnValue
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the string value of an element, typically of the format &lt;ElementName&gt;Value&lt;/ElementName&gt;
    ''' </summary>
    <DebuggerStepThrough(), Extension()> _
    Public Function GetElementAsString(node As XmlNode, elementName As String) As String
        Dim element As XmlNode
        ' elementName is an XPath expression relative to node, so a plain name finds the first
        ' child element with that name. InnerText joins the text of all descendants.
        element = node.SelectSingleNode(elementName)
        If element Is Nothing Then Return String.Empty
        Return element.InnerText
    End Function

End Module
