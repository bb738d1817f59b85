' Writes one health entry as a Health XML element with name, site-health flag, status, optional
' value and timeout attributes. The nullable-Boolean overload maps its argument to
' HealthStatusEnum and then calls the enum overload.
Imports System.Xml

Public Class ZZCurrentHealthXmlMethods
	Public Enum HealthStatusEnum
		NA = -1
		NotHealthy = 0
		Healthy = 1
	End Enum

	Friend Shared Sub WriteOneItem(ByVal xmlwriter As XmlWriter, ByVal itemName As String, ByVal affectsSiteHealth As Boolean, _
	ByVal healthStatus As HealthStatusEnum, ByVal itemValue As String, ByVal expirationTimeout As Integer)
		xmlwriter.WriteStartElement("Health")
		xmlwriter.WriteAttributeString("name", itemName)
		xmlwriter.WriteAttributeString("ash", If(affectsSiteHealth, "1", "0"))
		' NA writes no "ok" attribute, so a missing status is left out rather than written as 0 or
		' 1.
		Select Case healthStatus
			Case HealthStatusEnum.Healthy
				xmlwriter.WriteAttributeString("ok", "1")
			Case HealthStatusEnum.NotHealthy
				xmlwriter.WriteAttributeString("ok", "0")
		End Select
		' The value attribute is left out when itemValue is Nothing or empty. The timeout is
		' always written.
		If Not String.IsNullOrEmpty(itemValue) Then xmlwriter.WriteAttributeString("value", itemValue)
		xmlwriter.WriteAttributeString("timeout", CStr(expirationTimeout))
		xmlwriter.WriteEndElement()
	End Sub

	Friend Shared Sub WriteOneItem(ByVal xmlwriter As XmlWriter, ByVal itemName As String, ByVal affectsSiteHealth As Boolean, _
	ByVal isOk As Boolean?, ByVal itemValue As String, ByVal expirationTimeout As Integer)
		Dim healthStatus As HealthStatusEnum = HealthStatusEnum.NA
		' Nothing maps to NA, True to Healthy and False to NotHealthy.
		If isOk.HasValue Then
			healthStatus = If(isOk.Value, HealthStatusEnum.Healthy, HealthStatusEnum.NotHealthy)
		End If

		WriteOneItem(xmlwriter, itemName, affectsSiteHealth, healthStatus, itemValue, expirationTimeout)
	End Sub
End Class
