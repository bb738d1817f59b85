''' <summary>
''' Holds one year's qualification data as an XML-serializable object: the year, operating hours,
''' and SO2 and NOx tonnages, each kept as text and mapped to a child element of an unqualified
''' root. Strings left as Nothing are omitted from the output, and no numeric parsing or range
''' checks happen here.
''' </summary>
<Serializable(), _
 CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 ComponentModel.DesignerCategory("code"), _
 Xml.Serialization.XmlType(AnonymousType:=True), _
 Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class MonitoringQualLMEData

	''' <summary>
	''' Declared as xs:integer but held as a string, so a four-digit year string passes through
	''' unchanged.
	''' </summary>
	Private qualificationDataYearField As String
	Private operatingHoursField As String
	Private sO2TonsField As String
	Private nOxTonsField As String

	Public Sub New()
		MyBase.New()
	End Sub

	<Xml.Serialization.XmlElement(DataType:="integer")> _
	Public Property QualificationDataYear() As String
		Get
			Return Me.qualificationDataYearField
		End Get
		Set(ByVal value As String)
			Me.qualificationDataYearField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property OperatingHours() As String
		Get
			Return Me.operatingHoursField
		End Get
		Set(ByVal value As String)
			Me.operatingHoursField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property SO2Tons() As String
		Get
			Return Me.sO2TonsField
		End Get
		Set(ByVal value As String)
			Me.sO2TonsField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property NOxTons() As String
		Get
			Return Me.nOxTonsField
		End Get
		Set(ByVal value As String)
			Me.nOxTonsField = value
		End Set
	End Property

End Class
