Option Explicit On
Option Strict On

Imports System.IO
Imports System.Xml

''' <summary>Holds shared helpers only; the private constructor blocks instances.</summary>
Friend Class ZZXmlMethods

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A reader over an xValue, which is a run of sibling elements with no root element. Nothing or
    ''' an empty string gives Nothing.
    ''' </summary>
    Public Shared Function GetXmlReader(xmlFragment As String) As XmlReader
        If String.IsNullOrEmpty(xmlFragment) Then Return Nothing
        Return XmlReader.Create(New StringReader(xmlFragment), New XmlReaderSettings With {.ConformanceLevel = ConformanceLevel.Fragment})
    End Function

End Class
