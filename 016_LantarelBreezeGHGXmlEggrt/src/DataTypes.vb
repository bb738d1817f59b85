Imports System.Xml.Serialization

''' <summary>
''' Maps the Tier1FuelDetails XML element to an object. XmlRoot lets XmlSerializer read or write it
''' as the document element as well as nested inside a parent, and IsNullable False means a null
''' root is not written as an xsi:nil element. XmlSerializer writes members inherited from
''' TierFuelNameDateDetailsDataType before the two declared here.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.Xml.Serialization.XmlRootAttribute("Tier1FuelDetails", Namespace:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class Tier1FuelDetailsDataType
    Inherits TierFuelNameDateDetailsDataType

    ''' <summary>
    ''' Holds the optional emissions totals block. While it is Nothing, XmlSerializer writes no
    ''' EmissionsDetailsNode element at all rather than an empty one.
    ''' </summary>
    Private emissionsDetailsNodeField As EmissionsDetailsNodeDataType

    ''' <summary>
    ''' Typed as Object because the equation-inputs element can be any one of three types. Only
    ''' instances of the three types listed on Item can be written; XmlSerializer throws when it
    ''' meets any other runtime type here.
    ''' </summary>
    Private itemField As Object

    Public Property EmissionsDetailsNode() As EmissionsDetailsNodeDataType
        Get
            Return Me.emissionsDetailsNodeField
        End Get
        Set(ByVal value As EmissionsDetailsNodeDataType)
            Me.emissionsDetailsNodeField = value
        End Set
    End Property

    ''' <summary>
    ''' The three XmlElement attributes form a choice keyed by type. On write, the runtime type of
    ''' Item picks the element name; for example, an EquationC1C8InputsType instance comes out as an
    ''' EquationC1C8Inputs element. On read, the element name found picks the type that is created.
    ''' Code reading Item must test it with TypeOf before casting, and Nothing means no equation
    ''' element is written.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("EquationC1aC8aInputs", GetType(EquationC1aC8aInputsType)), _
     System.Xml.Serialization.XmlElementAttribute("EquationC1C8Inputs", GetType(EquationC1C8InputsType)), _
     System.Xml.Serialization.XmlElementAttribute("EquationC1bC8bInputs", GetType(EquationC1bC8bInputsType))> _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As Object)
            Me.itemField = value
        End Set
    End Property


End Class
'<xs:complexType name="EmissionsDetailsNodeDataType">
'		<xs:sequence>
'			<xs:element name="TotalCO2CombustionEmissions" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="CalculatedDetailsDataType">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="TotalCH4CombustionEmissions" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="CalculatedDetailsDataType">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="TotalN2OCombustionEmissions" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="CalculatedDetailsDataType">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="CH4EmissionsCO2Equivalent" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="CalculatedDetailsDataType">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="N2OEmissionsCO2Equivalent" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="CalculatedDetailsDataType">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'		</xs:sequence>
'	</xs:complexType>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class EmissionsDetailsNodeDataType

    ''' <summary>
    ''' Each of the five fields holds one optional total as its own wrapper object. The class has no
    ''' constructor, so all five start as Nothing and a new instance serializes with no child
    ''' elements. The property order below matches the schema sequence in the comment above the
    ''' class.
    ''' </summary>
    Private totalCO2CombustionEmissionsField As EmissionsDetailsNodeDataTypeTotalCO2CombustionEmissions

    Private totalCH4CombustionEmissionsField As EmissionsDetailsNodeDataTypeTotalCH4CombustionEmissions

    Private totalN2OCombustionEmissionsField As EmissionsDetailsNodeDataTypeTotalN2OCombustionEmissions

    Private cH4EmissionsCO2EquivalentField As EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent

    Private n2OEmissionsCO2EquivalentField As EmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent

    ''' <summary>
    ''' Setting this to Nothing removes the TotalCO2CombustionEmissions element from the output.
    ''' Setting an instance writes it, with its massUOM attribute present or absent according to
    ''' that instance's massUOMSpecified.
    ''' </summary>
    Public Property TotalCO2CombustionEmissions() As EmissionsDetailsNodeDataTypeTotalCO2CombustionEmissions
        Get
            Return Me.totalCO2CombustionEmissionsField
        End Get
        Set(ByVal value As EmissionsDetailsNodeDataTypeTotalCO2CombustionEmissions)
            Me.totalCO2CombustionEmissionsField = value
        End Set
    End Property

    ''' <summary>
    ''' Behaves like TotalCO2CombustionEmissions: a non-Nothing value is written as an element, and
    ''' Nothing drops it.
    ''' </summary>
    Public Property TotalCH4CombustionEmissions() As EmissionsDetailsNodeDataTypeTotalCH4CombustionEmissions
        Get
            Return Me.totalCH4CombustionEmissionsField
        End Get
        Set(ByVal value As EmissionsDetailsNodeDataTypeTotalCH4CombustionEmissions)
            Me.totalCH4CombustionEmissionsField = value
        End Set
    End Property

    ''' <summary>
    ''' Same presence rule as the other totals. Nothing here only omits this one element and does
    ''' not affect its neighbours.
    ''' </summary>
    Public Property TotalN2OCombustionEmissions() As EmissionsDetailsNodeDataTypeTotalN2OCombustionEmissions
        Get
            Return Me.totalN2OCombustionEmissionsField
        End Get
        Set(ByVal value As EmissionsDetailsNodeDataTypeTotalN2OCombustionEmissions)
            Me.totalN2OCombustionEmissionsField = value
        End Set
    End Property

    ''' <summary>
    ''' Carries the CH4 value already expressed as CO2 equivalent. No conversion from
    ''' TotalCH4CombustionEmissions happens in this class; both values are stored and serialized
    ''' independently.
    ''' </summary>
    Public Property CH4EmissionsCO2Equivalent() As EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent
        Get
            Return Me.cH4EmissionsCO2EquivalentField
        End Get
        Set(ByVal value As EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent)
            Me.cH4EmissionsCO2EquivalentField = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of TotalN2OCombustionEmissions in the same way. Whatever the caller assigns is
    ''' what gets serialized.
    ''' </summary>
    Public Property N2OEmissionsCO2Equivalent() As EmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent
        Get
            Return Me.n2OEmissionsCO2EquivalentField
        End Get
        Set(ByVal value As EmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent)
            Me.n2OEmissionsCO2EquivalentField = value
        End Set
    End Property


End Class
'<xs:complexType name="CO2EmissionsGeneratedUsingSorbentInjectionDetailsDataType">
'		<xs:sequence>
'			<xs:element name="TotalAmountOfSorbentUsed" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="xs:decimal">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="SorbentMolecularWeight" type="xs:string" minOccurs="0"/>
'			<xs:element name="SorbentRatio" type="xs:string" minOccurs="0"/>
'		</xs:sequence>
'	</xs:complexType>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class CO2EmissionsGeneratedUsingSorbentInjectionDetailsDataType

    ''' <summary>
    ''' Holds a decimal amount with a unit attribute. When left as Nothing, XmlSerializer writes no
    ''' TotalAmountOfSorbentUsed element.
    ''' </summary>
    Private totalAmountOfSorbentUsedField As CO2EmissionsGeneratedUsingSorbentInjectionDetailsDataTypeTotalAmountOfSorbentUsed
    ''' <summary>
    ''' Stored as String, so any text can be assigned without a conversion error.
    ''' SorbentMolecularWeightSpecified decides whether the text actually reaches the XML.
    ''' </summary>
    Private sorbentMolecularWeightField As String
    ''' <summary>
    ''' Also kept as text. Its output is filtered by SorbentRatioSpecified in the same way as the
    ''' molecular weight.
    ''' </summary>
    Private sorbentRatioField As String

    Public Property TotalAmountOfSorbentUsed() As CO2EmissionsGeneratedUsingSorbentInjectionDetailsDataTypeTotalAmountOfSorbentUsed
        Get
            Return Me.totalAmountOfSorbentUsedField
        End Get
        Set(ByVal value As CO2EmissionsGeneratedUsingSorbentInjectionDetailsDataTypeTotalAmountOfSorbentUsed)
            Me.totalAmountOfSorbentUsedField = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the raw text even when that text will not be serialized. Callers can therefore see
    ''' values that the XML output leaves out.
    ''' </summary>
    Public Property SorbentMolecularWeight() As String
        Get
            Return Me.sorbentMolecularWeightField
        End Get
        Set(ByVal value As String)
            Me.sorbentMolecularWeightField = value
        End Set
    End Property
    ''' <summary>
    ''' XmlSerializer calls this getter before writing SorbentMolecularWeight and writes the element
    ''' only when it returns True. XmlIgnore keeps the flag itself out of the XML. The setter
    ''' discards its argument, so the flag is always recomputed from the current text.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property SorbentMolecularWeightSpecified() As Boolean
        Get
            ' Nothing and "" both count as absent, so an empty value drops the element instead of
            ' writing an empty one.
            If String.IsNullOrEmpty(Me.sorbentMolecularWeightField) Then Return False
            ' IsNumeric makes the final call. "12.5" yields True and the element is written; "n/a"
            ' yields False, and the text is left out of the XML while staying in the field.
            Return IsNumeric(Me.sorbentMolecularWeightField)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Same storage approach as SorbentMolecularWeight. The plain text is kept here, and whether it
    ''' is serialized is decided separately.
    ''' </summary>
    Public Property SorbentRatio() As String
        Get
            Return Me.sorbentRatioField
        End Get
        Set(ByVal value As String)
            Me.sorbentRatioField = value
        End Set
    End Property
    ''' <summary>
    ''' Applies the same rule as SorbentMolecularWeightSpecified to SorbentRatio. The empty setter
    ''' means a True or False that the serializer assigns while reading XML has no effect; only the
    ''' stored text matters.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property SorbentRatioSpecified() As Boolean
        Get
            ' Returning False for null or empty text keeps an empty SorbentRatio element out of
            ' the output.
            If String.IsNullOrEmpty(Me.sorbentRatioField) Then Return False
            ' For example, "0.75" is numeric and is written, while "1:2" is not numeric and is
            ' silently skipped.
            Return IsNumeric(Me.sorbentRatioField)
        End Get
        Set(ByVal value As Boolean)

        End Set

    End Property

End Class
''' <summary>
''' Groups an indicator enum with a highest rated heat input capacity. With no constructor, the
''' indicator starts at the enum's default value and the capacity starts as Nothing.
''' </summary>
<System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class SmallUnitAggregationDetailsDataType

    ''' <summary>
    ''' An enum field cannot be Nothing, so the blank member stands in for "not set".
    ''' UseIvtIndicatorSpecified turns that into omission from the XML.
    ''' </summary>
    Private useIvtIndicatorField As IndicatorDataType

    ''' <summary>
    ''' Capacity element that carries a heatUOM attribute. Nothing omits the element.
    ''' </summary>
    Private highestMaxRatedheatInputCapacityField As SmallUnitAggregationDetailsDataTypeHighestMaxRatedheatInputCapacity

    Public Property UseIvtIndicator() As IndicatorDataType
        Get
            Return Me.useIvtIndicatorField
        End Get
        Set(ByVal value As IndicatorDataType)
            Me.useIvtIndicatorField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer writes UseIvtIndicator only when this getter returns True. EditorBrowsable
    ''' Never hides the flag from IntelliSense, but it must stay Public because the serializer only
    ''' uses public members. Values the serializer assigns to it while reading are discarded.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property UseIvtIndicatorSpecified() As Boolean
        Get
            ' For example, the field set to blank gives False and no UseIvtIndicator element; any
            ' other member gives True and the element is written.
            Return (Me.useIvtIndicatorField <> IndicatorDataType.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Nothing here leaves out the whole capacity element, including its heatUOM attribute.
    ''' </summary>
    Public Property HighestMaxRatedheatInputCapacity() As SmallUnitAggregationDetailsDataTypeHighestMaxRatedheatInputCapacity
        Get
            Return Me.highestMaxRatedheatInputCapacityField
        End Get
        Set(ByVal value As SmallUnitAggregationDetailsDataTypeHighestMaxRatedheatInputCapacity)
            Me.highestMaxRatedheatInputCapacityField = value
        End Set
    End Property


End Class
''' <summary>
''' Anonymous schema type for the HighestMaxRatedheatInputCapacity element. It adds a heatUOM XML
''' attribute to whatever MeasurementDetailsDataType serializes.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class SmallUnitAggregationDetailsDataTypeHighestMaxRatedheatInputCapacity
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Enum backing field for the unit. The blank member marks it as unset.
    ''' </summary>
    Private heatUOMField As heatUOM

    ''' <summary>
    ''' XmlAttribute writes the unit as an attribute on the capacity element rather than as a child
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property heatUOM() As heatUOM
        Get
            Return Me.heatUOMField
        End Get
        Set(ByVal value As heatUOM)
            Me.heatUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Controls whether the heatUOM attribute is written. Leaving the field at blank omits it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property heatUOMSpecified() As Boolean
        Get
            ' The result depends only on the field value; the empty setter ignores anything
            ' assigned to this property.
            Return (Me.heatUOMField <> heatUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

End Class

'<xs:complexType name="OperatingHoursDetailsDataType">
'		<xs:sequence>
'			<xs:element name="OperatingHoursCO2ConcentrationSubstituted" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="xs:string"/>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="OperatingHoursStackGasFlowRateSubstituted" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="xs:string"/>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="OperatingHoursStackGasMoistureContentSubstituted" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="xs:string"/>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'		</xs:sequence>
'	</xs:complexType>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class OperatingHoursDetailsDataType

    ''' <summary>
    ''' Each of the three fields is a wrapper whose Value becomes the element's text.
    ''' </summary>
    Private operatingHoursCO2ConcentrationSubstitutedField As OperatingHoursDetailsDataTypeOperatingHoursCO2ConcentrationSubstituted

    Private operatingHoursStackGasFlowRateSubstitutedField As OperatingHoursDetailsDataTypeOperatingHoursStackGasFlowRateSubstituted

    Private operatingHoursStackGasMoistureContentSubstitutedField As OperatingHoursDetailsDataTypeOperatingHoursStackGasMoistureContentSubstituted

    ''' <summary>
    ''' Pre-creates all three wrappers, so a new instance never holds Nothing in them. Because
    ''' XmlSerializer skips an element only for a null reference, the CO2 concentration and flow
    ''' rate elements are written even when their Value was never set. When reading, the serializer
    ''' runs this constructor first, so elements absent from the input leave empty wrappers in place
    ''' rather than Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.operatingHoursCO2ConcentrationSubstitutedField = New OperatingHoursDetailsDataTypeOperatingHoursCO2ConcentrationSubstituted()
        Me.operatingHoursStackGasFlowRateSubstitutedField = New OperatingHoursDetailsDataTypeOperatingHoursStackGasFlowRateSubstituted()
        Me.operatingHoursStackGasMoistureContentSubstitutedField = New OperatingHoursDetailsDataTypeOperatingHoursStackGasMoistureContentSubstituted()
    End Sub

    ''' <summary>
    ''' Assigning Nothing here is the only way to stop the CO2 concentration element from being
    ''' written, because it has no Specified flag.
    ''' </summary>
    Public Property OperatingHoursCO2ConcentrationSubstituted() As OperatingHoursDetailsDataTypeOperatingHoursCO2ConcentrationSubstituted
        Get
            Return Me.operatingHoursCO2ConcentrationSubstitutedField
        End Get
        Set(ByVal value As OperatingHoursDetailsDataTypeOperatingHoursCO2ConcentrationSubstituted)
            Me.operatingHoursCO2ConcentrationSubstitutedField = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule as the CO2 concentration wrapper: it is present whenever the reference is
    ''' non-Nothing.
    ''' </summary>
    Public Property OperatingHoursStackGasFlowRateSubstituted() As OperatingHoursDetailsDataTypeOperatingHoursStackGasFlowRateSubstituted
        Get
            Return Me.operatingHoursStackGasFlowRateSubstitutedField
        End Get
        Set(ByVal value As OperatingHoursDetailsDataTypeOperatingHoursStackGasFlowRateSubstituted)
            Me.operatingHoursStackGasFlowRateSubstitutedField = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike its two siblings, this element is filtered by
    ''' OperatingHoursStackGasMoistureContentSubstitutedSpecified.
    ''' </summary>
    Public Property OperatingHoursStackGasMoistureContentSubstituted() As OperatingHoursDetailsDataTypeOperatingHoursStackGasMoistureContentSubstituted
        Get
            Return Me.operatingHoursStackGasMoistureContentSubstitutedField
        End Get
        Set(ByVal value As OperatingHoursDetailsDataTypeOperatingHoursStackGasMoistureContentSubstituted)
            Me.operatingHoursStackGasMoistureContentSubstitutedField = value
        End Set
    End Property

    ''' <summary>
    ''' Only the moisture content element has a Specified flag. It is therefore omitted when its
    ''' text is empty, while the other two are still written from the wrappers the constructor
    ''' created.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property OperatingHoursStackGasMoistureContentSubstitutedSpecified() As Boolean
        Get
            ' Checks for a caller-assigned Nothing first, so that reading Value below cannot raise
            ' a NullReferenceException.
            If Me.operatingHoursStackGasMoistureContentSubstitutedField Is Nothing Then Return False
            ' For example, Value of Nothing or "" returns False and no element is written; Value
            ' "3" returns True.
            Return Not String.IsNullOrEmpty(Me.operatingHoursStackGasMoistureContentSubstitutedField.Value)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class
''' <summary>
''' Wrapper whose only job is to carry the CO2 concentration text.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class OperatingHoursDetailsDataTypeOperatingHoursCO2ConcentrationSubstituted

    Private valueField As String

    ''' <summary>
    ''' XmlText puts the string directly inside the element as its content. For example, Value "12"
    ''' produces an OperatingHoursCO2ConcentrationSubstituted element containing 12.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

End Class
''' <summary>
''' Text wrapper for the stack gas flow rate element. It is written whenever its parent holds an
''' instance, whatever the Value.
''' </summary>
<System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class OperatingHoursDetailsDataTypeOperatingHoursStackGasFlowRateSubstituted

    Private valueField As String

    ''' <summary>
    ''' The string becomes the element content. A Value of Nothing still leaves the enclosing
    ''' element in the output.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

End Class
''' <summary>
''' Text wrapper for the moisture content element. Its parent omits it whenever Value is null or
''' empty.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class OperatingHoursDetailsDataTypeOperatingHoursStackGasMoistureContentSubstituted

    Private valueField As String

    ''' <summary>
    ''' Element text is mapped straight to this string. No format check is made on it.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

End Class
'<xs:complexType name="AppendixDGMethodDetailsDataType">
'		<xs:sequence>
'			<xs:element name="OperatingHoursFuelFlowRate" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="xs:integer"/>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="OperatingHoursHHVSubstituted" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="xs:integer"/>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'		</xs:sequence>
'	</xs:complexType>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class AppendixDGMethodDetailsDataType

    ''' <summary>
    ''' The fuel flow rate hours wrapper. The constructor creates it so that it is never Nothing by
    ''' default.
    ''' </summary>
    Private operatingHoursFuelFlowRateField As AppendixDGMethodDetailsDataTypeOperatingHoursFuelFlowRate

    ''' <summary>
    ''' The HHV substitution hours wrapper, also created up front by the constructor.
    ''' </summary>
    Private operatingHoursHHVSubstitutedField As AppendixDGMethodDetailsDataTypeOperatingHoursHHVSubstituted

    ''' <summary>
    ''' Creating both wrappers means both elements are written for a new instance. This class has no
    ''' Specified flags, so the only way to omit an element is to assign Nothing to it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.operatingHoursFuelFlowRateField = New AppendixDGMethodDetailsDataTypeOperatingHoursFuelFlowRate()
        Me.operatingHoursHHVSubstitutedField = New AppendixDGMethodDetailsDataTypeOperatingHoursHHVSubstituted()
    End Sub

    ''' <summary>
    ''' Returns the live wrapper, so callers can set its Value directly without assigning a new
    ''' object.
    ''' </summary>
    Public Property OperatingHoursFuelFlowRate() As AppendixDGMethodDetailsDataTypeOperatingHoursFuelFlowRate
        Get
            Return Me.operatingHoursFuelFlowRateField
        End Get
        Set(ByVal value As AppendixDGMethodDetailsDataTypeOperatingHoursFuelFlowRate)
            Me.operatingHoursFuelFlowRateField = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as OperatingHoursFuelFlowRate; assigning Nothing here removes the element.
    ''' </summary>
    Public Property OperatingHoursHHVSubstituted() As AppendixDGMethodDetailsDataTypeOperatingHoursHHVSubstituted
        Get
            Return Me.operatingHoursHHVSubstitutedField
        End Get
        Set(ByVal value As AppendixDGMethodDetailsDataTypeOperatingHoursHHVSubstituted)
            Me.operatingHoursHHVSubstitutedField = value
        End Set
    End Property


End Class
''' <summary>
''' Integer-typed text wrapper for the fuel flow rate hours.
''' </summary>
<System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class AppendixDGMethodDetailsDataTypeOperatingHoursFuelFlowRate

    Private valueField As String

    ''' <summary>
    ''' DataType integer ties the text to the schema's xs:integer type while the property stays a
    ''' String. xs:integer has no fixed size, so no .NET integer range limits the stored text.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="integer")> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

End Class
''' <summary>
''' Integer-typed text wrapper for the HHV substitution hours.
''' </summary>
<System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class AppendixDGMethodDetailsDataTypeOperatingHoursHHVSubstituted

    Private valueField As String

    ''' <summary>
    ''' Same mapping as the fuel flow rate: xs:integer content is held as a String, with no numeric
    ''' parsing in this class.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="integer")> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

End Class
''' <summary>
''' Anonymous type for the sorbent CO2 quantity element. It adds a massUOM XML attribute to the
''' content serialized by CalculatedDetailsDataType.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class UnitsCDetailsDataTypeSorbentCO2EmissionsQuantity
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Unit enum. The blank member means that no unit is written.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' Serialized as an XML attribute on this element, not as a child element.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' The XmlSerializer presence flag for massUOM. The empty setter makes the result depend only
    ''' on the field.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' For example, blank returns False and the massUOM attribute is left out; any other
            ' member returns True and it is written.
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

End Class
''' <summary>
''' Anonymous type for the combined fossil-fuel CO2 element. It has the same shape as the sorbent
''' quantity: calculated content plus an optional mass unit attribute.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitsCDetailsDataTypeCO2EmissionsAllFossilFuelsCombined
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Unit for this total. It starts at the enum's default value, since the class has no
    ''' constructor.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' Attribute mapping for the unit of the fossil-fuel total.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Omits the massUOM attribute only while the field equals blank.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class
''' <summary>
''' Anonymous type for the combined biomass CO2 element. Its structure matches the fossil-fuel
''' version.
''' </summary>
<System.SerializableAttribute(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class UnitsCDetailsDataTypeCO2EmissionsAllBiomassFuelsCombined
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Unit for the biomass total. It is kept separate from the fossil-fuel unit, so the two totals
    ''' can carry different units.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' Written as the massUOM attribute of the biomass element.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Presence of the biomass unit attribute follows the blank check below.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

''' <summary>
''' Element for the total sorbent amount: a decimal as text content plus an optional mass unit
''' attribute. It is a plain class with no calculated base.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Class CO2EmissionsGeneratedUsingSorbentInjectionDetailsDataTypeTotalAmountOfSorbentUsed

    ''' <summary>
    ''' Unit field. The blank member keeps the attribute out of the XML.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' Decimal is a value type that defaults to 0 and has no Specified flag. Whenever this object
    ''' is non-Nothing, a number is written; an instance whose Value was never set serializes as 0.
    ''' </summary>
    Private valueField As Decimal

    ''' <summary>
    ''' Unit attribute placed on the TotalAmountOfSorbentUsed element.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' The presence flag for massUOM. XmlIgnore keeps it out of the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' For example, blank returns False and there is no unit attribute; any other member
            ' returns True.
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' XmlText writes the decimal as element content using culture-invariant formatting. For
    ''' example, 12.5 becomes "12.5" even on a machine whose culture uses a comma.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As Decimal
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Decimal)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps the fuel type so that an enum can be written as element text.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class TierFuelDetailsDataTypeFuelType

    ''' <summary>
    ''' Enum value from SPCFuelList. Because it is a value type, the element always carries some
    ''' member whenever this wrapper exists.
    ''' </summary>
    Private valueField As SPCFuelList

    ''' <summary>
    ''' XmlText writes the enum member's XML name as the element text. On read, text that matches no
    ''' member makes deserialization throw.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As SPCFuelList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As SPCFuelList)
            Me.valueField = value
        End Set
    End Property

End Class
''' <summary>
''' Free-text wrapper for a fuel name that is not covered by the enum list.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class TierFuelDetailsDataTypeOtherFuelName

    ''' <summary>
    ''' Plain string, with no length or content check in this class.
    ''' </summary>
    Private valueField As String

    ''' <summary>
    ''' The element's text maps straight to this string when reading and writing.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

End Class
''' <summary>
''' Wraps an OtherBlendFuelList value as element text.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class TierFuelDetailsDataTypeOtherBlendFuelType

    ''' <summary>
    ''' Enum field. The wrapper's presence, not a blank check, decides whether the element is
    ''' written.
    ''' </summary>
    Private valueField As OtherBlendFuelList

    ''' <summary>
    ''' Writes the member's XML name as text. Unknown text on read throws during deserialization.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As OtherBlendFuelList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As OtherBlendFuelList)
            Me.valueField = value
        End Set
    End Property

End Class

''' <summary>
''' Free-text wrapper for a blend fuel name.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class TierFuelDetailsDataTypeBlendFuelName

    ''' <summary>
    ''' Holds the name exactly as given or as read.
    ''' </summary>
    Private valueField As String

    ''' <summary>
    ''' Maps the element content to this string without any transformation.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

'<xs:complexType name="EmissionsDetailsNodeDataType">
'		<xs:sequence>
'			<xs:element name="TotalCO2CombustionEmissions" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="CalculatedDetailsDataType">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="TotalCH4CombustionEmissions" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="CalculatedDetailsDataType">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="TotalN2OCombustionEmissions" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="CalculatedDetailsDataType">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="CH4EmissionsCO2Equivalent" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="CalculatedDetailsDataType">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'			<xs:element name="N2OEmissionsCO2Equivalent" minOccurs="0">
'				<xs:complexType>
'					<xs:simpleContent>
'						<xs:extension base="CalculatedDetailsDataType">
'							<xs:attribute name="massUOM" type="massUOM"/>
'						</xs:extension>
'					</xs:simpleContent>
'				</xs:complexType>
'			</xs:element>
'		</xs:sequence>
'	</xs:complexType>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class EmissionsDetailsNodeDataTypeTotalCO2CombustionEmissions
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Unit for the total CO2 value. It is written as an attribute only when it is not blank.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' XmlAttribute places the unit on the TotalCO2CombustionEmissions element itself.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer checks this before writing massUOM. The setter discards values, so reading XML
    ''' cannot change the result.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' For example, blank gives False and no attribute; any other unit gives True.
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

End Class
''' <summary>
''' Anonymous type for the CH4 total. It adds the massUOM attribute to the calculated content.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class EmissionsDetailsNodeDataTypeTotalCH4CombustionEmissions
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' The CH4 unit is stored separately from the CO2 unit, so each total can carry its own unit.
    ''' </summary>
    Private massUOMField As massUOM

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Omits the CH4 unit attribute while the field is blank.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class
''' <summary>
''' Anonymous type for the N2O total. It is structured like the CO2 and CH4 totals.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class EmissionsDetailsNodeDataTypeTotalN2OCombustionEmissions
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Unit for the N2O total.
    ''' </summary>
    Private massUOMField As massUOM

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' The presence flag for the N2O unit attribute. It is derived only from the blank check.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

End Class
''' <summary>
''' Anonymous type for the CH4 CO2-equivalent value within EmissionsDetailsNodeDataType.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Unit for the CO2-equivalent figure.
    ''' </summary>
    Private massUOMField As massUOM

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves the massUOM attribute out of this element when the field is blank.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

End Class
''' <summary>
''' Anonymous type for the N2O CO2-equivalent value within EmissionsDetailsNodeDataType.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class EmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Unit for this CO2-equivalent figure.
    ''' </summary>
    Private massUOMField As massUOM

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' The presence flag for the massUOM attribute of the N2O CO2-equivalent element.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

End Class
''' <summary>
''' Shaped like EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent, but as its own type. It is
''' not interchangeable with the property types of EmissionsDetailsNodeDataType.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Part75EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Unit field. The blank member marks it as unset.
    ''' </summary>
    Private massUOMField As massUOM

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' EditorBrowsable Never hides this flag from IntelliSense. It stays Public because
    ''' XmlSerializer needs public access to use it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' For example, blank returns False and the massUOM attribute is dropped from the
            ' output.
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

End Class
''' <summary>
''' The N2O counterpart of the CH4 type above. It is likewise a separate type from the one used in
''' EmissionsDetailsNodeDataType.
''' </summary>
<System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class Part75EmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Unit field. It is written only when it holds a member other than blank.
    ''' </summary>
    Private massUOMField As massUOM

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the editor but read by XmlSerializer. Assignments to it are ignored, so the
    ''' result reflects only the stored unit.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' For example, any unit other than blank returns True, and the massUOM attribute is
            ' written on this element.
            Return (Me.massUOMField <> massUOM.blank)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

End Class
