''' <summary>
''' Holds one calibration standard record as an XML-serializable data object: two code enums, plus a
''' begin date and hour and an end date and hour, all four stored as text. XmlSerializer maps each
''' public property to a child element of an unqualified root element. A string property left as
''' Nothing is left out of the output because these elements are not nillable. The class has no
''' logic and never parses its date or hour text, so any range checks belong to callers. It is
''' marked Obsolete, so any new reference to it is flagged as deprecated.
''' </summary>
<Serializable(), _
 Obsolete("Deprecated in MP v1.1"), _
 CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
 DebuggerStepThrough(), _
 ComponentModel.DesignerCategory("code"), _
 Xml.Serialization.XmlType(AnonymousType:=True), _
 Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class CalibrationStandardData

	''' <summary>
	''' Enum-typed values cannot be omitted, so an unset code is written as the enum's zero value
	''' rather than being left out.
	''' </summary>
	Private calibrationStandardCodeField As CalibrationStandardCodeType
	Private calibrationSourceCodeField As CalibrationSourceCodeType
	Private beginDateField As String
	Private beginHourField As String
	Private endDateField As String
	Private endHourField As String

	Public Sub New()
		MyBase.New()
	End Sub

	Public Property CalibrationStandardCode() As CalibrationStandardCodeType
		Get
			Return Me.calibrationStandardCodeField
		End Get
		Set(ByVal value As CalibrationStandardCodeType)
			Me.calibrationStandardCodeField = value
		End Set
	End Property

	Public Property CalibrationSourceCode() As CalibrationSourceCodeType
		Get
			Return Me.calibrationSourceCodeField
		End Get
		Set(ByVal value As CalibrationSourceCodeType)
			Me.calibrationSourceCodeField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property BeginDate() As String
		Get
			Return Me.beginDateField
		End Get
		Set(ByVal value As String)
			Me.beginDateField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property BeginHour() As String
		Get
			Return Me.beginHourField
		End Get
		Set(ByVal value As String)
			Me.beginHourField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property EndDate() As String
		Get
			Return Me.endDateField
		End Get
		Set(ByVal value As String)
			Me.endDateField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property EndHour() As String
		Get
			Return Me.endHourField
		End Get
		Set(ByVal value As String)
			Me.endHourField = value
		End Set
	End Property

End Class
