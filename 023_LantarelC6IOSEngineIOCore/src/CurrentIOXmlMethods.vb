' Writes one IO reading as an XML element on the caller's XmlTextWriter, opened and closed in a
' single call. The Decimal overload turns its nullable number into en-US text and passes it to the
' string overload, which picks the element name and writes the id, timestamp and any value
' attributes.
Imports System
Imports System.Xml
Imports System.Globalization

Module CurrentIOXmlMethods
    Friend Sub WriteOneItem(ByVal xmlwriter As XmlTextWriter, ByVal ioID As String, ByVal tstamp As DateTime, _
            Optional ByVal nvalueText As String = Nothing, Optional ByVal xvalueText As String = Nothing)

        ' A non-empty xvalue makes the element IOX, while Nothing or an empty string gives IO.
        If String.IsNullOrEmpty(xvalueText) Then
            xmlwriter.WriteStartElement("IO")
        Else
            xmlwriter.WriteStartElement("IOX")
        End If
        xmlwriter.WriteAttributeString("id", ioID)

        ' Earlier timestamps, such as DateTime.MinValue, are written as 1900-01-01 00:00:00.
        If tstamp < #1/1/1900# Then tstamp = #1/1/1900#
        xmlwriter.WriteAttributeString("tstamp", tstamp.ToString("yyyy-MM-dd HH:mm:ss"))

        ' Nothing or an empty string leaves the attribute out entirely.
        If Not String.IsNullOrEmpty(nvalueText) Then
            xmlwriter.WriteAttributeString("nvalue", nvalueText)
        End If
        If Not String.IsNullOrEmpty(xvalueText) Then
            xmlwriter.WriteAttributeString("xvalue", xvalueText)
        End If

        xmlwriter.WriteEndElement()
    End Sub

    Friend Sub WriteOneItem(ByVal xmlwriter As XmlTextWriter, ByVal ioID As String, ByVal tstamp As DateTime, _
            ByVal nvalue As Nullable(Of Decimal), ByVal xvalueText As String)
        Dim nvalueText As String = Nothing
        If nvalue.HasValue Then

            ' Using en-US keeps the decimal separator a period whatever the thread culture, so 1.5
            ' is written as "1.5".
            Dim prov As CultureInfo = CultureInfo.GetCultureInfo("en-US")
            nvalueText = String.Format(prov, "{0}", nvalue)

        End If

        WriteOneItem(xmlwriter, ioID, tstamp, nvalueText, xvalueText)

    End Sub
End Module
