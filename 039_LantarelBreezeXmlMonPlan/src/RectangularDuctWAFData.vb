''' <summary>
''' Carries one WAF record for a rectangular duct as an XML-serializable data object. The record
''' holds a determination date, a begin and end period, a method code, the WAF value itself, and
''' test counts and duct dimensions. Each public property maps to a child element of an unqualified
''' root. Counts and dimensions are kept as strings and pass through as text. Only the begin date,
''' method code and value are typed, so those three elements are written on every serialization even
''' when never set. There is no logic here, so keeping begin and end consistent is left to callers.
''' </summary>
<Serializable(), _
 CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 ComponentModel.DesignerCategory("code"), _
 Xml.Serialization.XmlType(AnonymousType:=True), _
 Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class RectangularDuctWAFData

	Private wAFDeterminationDateField As String
	''' <summary>
	''' Serialized with the xs:date type, so only the calendar date is written and any time of day
	''' is dropped on a round trip; if never set it goes out as DateTime.MinValue's date instead of
	''' being omitted.
	''' </summary>
	Private wAFBeginDateField As DateTime
	Private wAFBeginHourField As String
	Private wAFMethodCodeField As WAFMethodCodeType
	''' <summary>
	''' A Decimal cannot be Nothing, so a record whose value was never assigned still writes 0 for
	''' WAFValue.
	''' </summary>
	Private wAFValueField As Decimal
	Private numberOfTestRunsField As String
	Private numberOfTraversePointsWAFField As String
	Private numberOfTestPortsField As String
	Private numberOfTraversePointsRefField As String
	Private ductWidthField As String
	Private ductDepthField As String
	''' <summary>
	''' Unlike WAFBeginDate, the end date is plain text with no format check, and a Nothing value
	''' drops the element from the output.
	''' </summary>
	Private wAFEndDateField As String
	Private wAFEndHourField As String

	Public Sub New()
		MyBase.New()
	End Sub

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property WAFDeterminationDate() As String
		Get
			Return Me.wAFDeterminationDateField
		End Get
		Set(ByVal value As String)
			Me.wAFDeterminationDateField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(DataType:="date")> _
	Public Property WAFBeginDate() As DateTime
		Get
			Return Me.wAFBeginDateField
		End Get
		Set(ByVal value As DateTime)
			Me.wAFBeginDateField = value
		End Set
	End Property

	''' <summary>
	''' Declared as xs:integer in the XML but held as a string, so the hour text is stored exactly
	''' as read and this class does no numeric conversion.
	''' </summary>
	<Xml.Serialization.XmlElement(DataType:="integer")> _
	Public Property WAFBeginHour() As String
		Get
			Return Me.wAFBeginHourField
		End Get
		Set(ByVal value As String)
			Me.wAFBeginHourField = value
		End Set
	End Property

	Public Property WAFMethodCode() As WAFMethodCodeType
		Get
			Return Me.wAFMethodCodeField
		End Get
		Set(ByVal value As WAFMethodCodeType)
			Me.wAFMethodCodeField = value
		End Set
	End Property

	Public Property WAFValue() As Decimal
		Get
			Return Me.wAFValueField
		End Get
		Set(ByVal value As Decimal)
			Me.wAFValueField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property NumberOfTestRuns() As String
		Get
			Return Me.numberOfTestRunsField
		End Get
		Set(ByVal value As String)
			Me.numberOfTestRunsField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property NumberOfTraversePointsWAF() As String
		Get
			Return Me.numberOfTraversePointsWAFField
		End Get
		Set(ByVal value As String)
			Me.numberOfTraversePointsWAFField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property NumberOfTestPorts() As String
		Get
			Return Me.numberOfTestPortsField
		End Get
		Set(ByVal value As String)
			Me.numberOfTestPortsField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property NumberOfTraversePointsRef() As String
		Get
			Return Me.numberOfTraversePointsRefField
		End Get
		Set(ByVal value As String)
			Me.numberOfTraversePointsRefField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property DuctWidth() As String
		Get
			Return Me.ductWidthField
		End Get
		Set(ByVal value As String)
			Me.ductWidthField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property DuctDepth() As String
		Get
			Return Me.ductDepthField
		End Get
		Set(ByVal value As String)
			Me.ductDepthField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property WAFEndDate() As String
		Get
			Return Me.wAFEndDateField
		End Get
		Set(ByVal value As String)
			Me.wAFEndDateField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property WAFEndHour() As String
		Get
			Return Me.wAFEndHourField
		End Get
		Set(ByVal value As String)
			Me.wAFEndHourField = value
		End Set
	End Property

End Class
