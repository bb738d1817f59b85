''' <summary>
''' Writes one Health element per call to an XmlWriter, carrying a name, an ash flag (1 or 0 for
''' affecting site health), an optional ok flag, an optional value and a timeout. The Boolean?
''' overload maps Nothing to NA, True to Healthy and False to NotHealthy, then delegates to the enum
''' overload, where NA writes no ok attribute.
''' </summary>
Public Class ZZCurrentHealthXmlMethods
    Enum HealthStatusEnum
        NA = -1
        NotHealthy = 0
        Healthy = 1
    End Enum

    Friend Shared Sub WriteOneItem( _
        ByVal xmlwriter As System.Xml.XmlWriter, _
        ByVal itemName As String, _
        ByVal affectsSiteHealth As Boolean, _
        ByVal healthStatus As HealthStatusEnum, _
        ByVal itemValue As String, _
        ByVal expirationTimeout As Integer _
        )

        xmlwriter.WriteStartElement("Health")
        xmlwriter.WriteAttributeString("name", itemName)
        xmlwriter.WriteAttributeString("ash", If(affectsSiteHealth, "1", "0"))

        ' Any status other than Healthy or NotHealthy, including NA, leaves ok out entirely, so an
        ' absent ok marks an unknown status.
        Select Case healthStatus
            Case HealthStatusEnum.Healthy
                xmlwriter.WriteAttributeString("ok", "1")

            Case HealthStatusEnum.NotHealthy
                xmlwriter.WriteAttributeString("ok", "0")
        End Select

        ' ** Don't print boolean string for unknown state. For example, the Error Security Code or Security Log Full items.

        If Not String.IsNullOrEmpty(itemValue) Then
            xmlwriter.WriteAttributeString("value", itemValue)
        End If

        ' The timeout attribute is always written, even when it is zero or negative.
        xmlwriter.WriteAttributeString("timeout", CStr(expirationTimeout))
        xmlwriter.WriteEndElement()
    End Sub

    Friend Shared Sub WriteOneItem( _
        ByVal xmlwriter As System.Xml.XmlWriter, _
        ByVal itemName As String, _
        ByVal affectsSiteHealth As Boolean, _
        ByVal isOk As Boolean?, _
        ByVal itemValue As String, _
        ByVal expirationTimeout As Integer _
        )
        Dim hs As HealthStatusEnum = HealthStatusEnum.NA
        If isOk.HasValue Then hs = If(isOk.Value, HealthStatusEnum.Healthy, HealthStatusEnum.NotHealthy)
        WriteOneItem(xmlwriter, itemName, affectsSiteHealth, hs, itemValue, expirationTimeout)
    End Sub
End Class
