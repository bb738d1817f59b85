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

End Module
