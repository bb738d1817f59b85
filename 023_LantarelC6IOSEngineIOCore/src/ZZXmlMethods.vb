''' <summary>
''' XML text helpers for the engine and its callers.
''' </summary>
Public Module ZZXmlMethods

    ''' <summary>
    ''' Replaces &amp;, &lt;, &gt;, quotes and apostrophes with entities, so the text can stand in
    ''' XML element text or an attribute value. Nothing stays Nothing.
    ''' </summary>
    Public Function EscapeIllegalCharacters(ByVal s As String) As String
        Return System.Security.SecurityElement.Escape(s)
    End Function

    ''' <summary>
    ''' Loads a run of sibling elements (an XML fragment) under a root element of the given name.
    ''' Returns Nothing when the fragment is empty or does not parse.
    ''' </summary>
    Public Function GetXmlDocumentFromFragment(ByVal xmlFragment As String, ByVal rootElementName As String) As System.Xml.XmlDocument
        If String.IsNullOrEmpty(xmlFragment) Then Return Nothing
        Try
            Dim xmlDoc As New System.Xml.XmlDocument()
            xmlDoc.LoadXml(String.Format("<{0}>{1}</{0}>", rootElementName, xmlFragment))
            Return xmlDoc
        Catch ex As System.Xml.XmlException
            Return Nothing
        End Try
    End Function

End Module
