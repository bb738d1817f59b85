' Reads attributes and child elements of an XmlNode. When an item is missing or fails to parse,
' each function returns a fallback instead of throwing: String.Empty, or Nothing for the other
' functions.
Imports System.Xml

Module ZZXmlNodeExtensions
	<DebuggerStepThrough> _
	Public Function GetAttributeAsString(ByVal node As XmlNode, ByVal attributeName As String) As String
		Dim itm As XmlAttribute = node.Attributes(attributeName)
		If (itm Is Nothing) Then Return String.Empty
		Return itm.Value
	End Function
	<DebuggerStepThrough> _
	Public Function GetAttributeAsStringOrNothing(ByVal node As XmlNode, ByVal attributeName As String) As String
		Dim itm As XmlAttribute = node.Attributes(attributeName)
		If (itm Is Nothing) Then Return Nothing
		Return itm.Value
	End Function
	<DebuggerStepThrough> _
	Public Function GetAttributeAsDate(ByVal node As XmlNode, ByVal attributeName As String) As Date?
		Dim itm As XmlAttribute = node.Attributes(attributeName)
		If (itm Is Nothing) Then Return Nothing
		Dim result As Date
		' Date.TryParse uses the current culture. Text it can't parse yields Nothing, the same as
		' a missing attribute.
		If Date.TryParse(itm.Value, result) Then
			Return result
		End If

		Return Nothing
	End Function
	<DebuggerStepThrough> _
	Public Function GetAttributeAsBoolean(ByVal node As XmlNode, ByVal attributeName As String) As Boolean?
		Dim itm As XmlAttribute = node.Attributes(attributeName)
		If (itm Is Nothing) Then Return Nothing
		Dim result As Integer
		' Integers are tried first: "0" gives False, and "1" or "-5" give True. Then
		' Boolean.TryParse accepts "true" or "False" in any case. Something like "yes" gives
		' Nothing.
		If Integer.TryParse(itm.Value, result) Then
			Return result <> 0
		Else
			Dim boolResult As Boolean
			If Boolean.TryParse(itm.Value, boolResult) Then
				Return boolResult
			Else
				Return Nothing
			End If
		End If
	End Function
	<DebuggerStepThrough> _
	Public Function GetElementAsString(ByVal node As XmlNode, ByVal elementName As String) As String
		' SelectSingleNode takes an XPath expression, so elementName is evaluated relative to
		' node. InnerText joins all descendant text of the first match.
		Dim itm As XmlNode = node.SelectSingleNode(elementName)
		If (itm Is Nothing) Then Return String.Empty
		Return itm.InnerText
	End Function
End Module
