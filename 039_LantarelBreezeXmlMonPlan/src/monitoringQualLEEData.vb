''' <summary>
''' Holds one qualification test record as an XML-serializable object. It stores the test date, a
''' parameter code, a test type, and the figures that relate potential annual mass emissions to an
''' applicable emission standard and its units. Each public property maps to a child element of an
''' unqualified root. The date and the three enum codes are value types and are written on every
''' serialization. The three numeric figures are strings and are omitted when Nothing. No
''' calculation happens here: PercentageOfEmissionStandard is stored as supplied, not derived from
''' the other two figures.
''' </summary>
<Serializable(), _
 CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 ComponentModel.DesignerCategory("code"), _
 Xml.Serialization.XmlType(AnonymousType:=True), _
 Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class MonitoringQualLEEData

	''' <summary>
	''' Written as xs:date, so the time of day is lost on a round trip; an unset date serializes as
	''' DateTime.MinValue's date.
	''' </summary>
	Private qualificationTestDateField As DateTime
	Private parameterCodeField As MATSLEEParameterCodeType
	Private qualificationTestTypeField As QualTestCodeType
	Private potentialAnnualMassEmissionsField As String
	Private applicableEmissionStandardField As String
	Private unitsofStandardField As QualLEEUnitsOfMeasureCodeType
	Private percentageOfEmissionStandardField As String

	Public Sub New()
		MyBase.New()
	End Sub

	<Xml.Serialization.XmlElement(DataType:="date")> _
	Public Property QualificationTestDate() As DateTime
		Get
			Return Me.qualificationTestDateField
		End Get
		Set(ByVal value As DateTime)
			Me.qualificationTestDateField = value
		End Set
	End Property

	Public Property ParameterCode() As MATSLEEParameterCodeType
		Get
			Return Me.parameterCodeField
		End Get
		Set(ByVal value As MATSLEEParameterCodeType)
			Me.parameterCodeField = value
		End Set
	End Property

	Public Property QualificationTestType() As QualTestCodeType
		Get
			Return Me.qualificationTestTypeField
		End Get
		Set(ByVal value As QualTestCodeType)
			Me.qualificationTestTypeField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property PotentialAnnualMassEmissions() As String
		Get
			Return Me.potentialAnnualMassEmissionsField
		End Get
		Set(ByVal value As String)
			Me.potentialAnnualMassEmissionsField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property ApplicableEmissionStandard() As String
		Get
			Return Me.applicableEmissionStandardField
		End Get
		Set(ByVal value As String)
			Me.applicableEmissionStandardField = value
		End Set
	End Property

	Public Property UnitsofStandard() As QualLEEUnitsOfMeasureCodeType
		Get
			Return Me.unitsofStandardField
		End Get
		Set(ByVal value As QualLEEUnitsOfMeasureCodeType)
			Me.unitsofStandardField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property PercentageOfEmissionStandard() As String
		Get
			Return Me.percentageOfEmissionStandardField
		End Get
		Set(ByVal value As String)
			Me.percentageOfEmissionStandardField = value
		End Set
	End Property

End Class
